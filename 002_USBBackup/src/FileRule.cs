/// <summary>
/// A prefix and suffix pair that a filename must carry; Defaults gives the starting set, in which
/// some prefixes begin with others.
/// </summary>
internal sealed record FileRule(string Prefix, string Suffix)
{
    public static FileRule[] Defaults()
    {
        return [
            new("ZC_", ".bak"), new("PSP_EMS_", ".bak"), new("SMT_MES_", ".bak"),
            new("ABPDATA_", ".bak"), new("ABP_", ".bak"), new("redash_db_", ".tar.gz")
        ];
    }
}
