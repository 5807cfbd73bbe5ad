/*
 * Tests the helpers around a backup: choosing files by rules and checking those rules, cleaning up
 * target and drive paths, mapping a path onto a volume, the daily schedule, and the command line
 * of Program.Main. Main is not public, so the tests call it by reflection. Tests that need files
 * create a temporary folder and delete it in finally.
 */
using System.Reflection;

public sealed class PortableRulesTests
{
    [Fact]
    public void ScanPicksOneFilePerRuleByLongestPrefixAndNameDate()
    {
        var folder = Directory.CreateTempSubdirectory("usbrules");
        try
        {
            void Write(string name, DateTime written)
            {
                File.WriteAllText(Path.Combine(folder.FullName, name), name);
                File.SetLastWriteTime(Path.Combine(folder.FullName, name), written);
            }
            Write("ABPDATA_20240301.bak", new(2024, 3, 1));
            Write("abp_2024-01-02 08-00-00.BAK", new(2020, 1, 1));
            Write("ABP_nodate.bak", new(2025, 1, 1));
            Write("ZC_240105_101010.bak", new(2020, 1, 1));
            Write("ZC_20240101.bak", new(2020, 1, 1));
            Write("SMT_MES_x.bak", new(2023, 5, 6, 7, 8, 0));
            FileRule[] rules = [new("ABPDATA_", ".bak"), new("ABP_", ".bak"), new("ZC_", ".bak"), new("SMT_MES_", ".bak"), new("A1_", ".tar.gz")];

            var matches = FileSelection.Scan(folder, rules);
            Assert.Equal("ABPDATA_20240301.bak", matches[0]!.File.Name);
            // Matching ignores case. The date in the name, 2024-01-02 08:00, wins over
            // ABP_nodate.bak even though that file's write time, 2025, is later.
            Assert.Equal(("abp_2024-01-02 08-00-00.BAK", new DateTime(2024, 1, 2, 8, 0, 0), true), (matches[1]!.File.Name, matches[1]!.Date, matches[1]!.FromName));
            // The ZC_ match is dated 2024-01-05 10:10:10, read from the six-digit form
            // 240105_101010, so that file is chosen over ZC_20240101.
            Assert.Equal(new DateTime(2024, 1, 5, 10, 10, 10), matches[2]!.Date);
            // SMT_MES_x has no date in its name, so it is dated by its write time.
            Assert.False(matches[3]!.FromName);
            // No .tar.gz file exists for A1_, so that slot is null.
            Assert.Null(matches[4]);
            var error = Assert.Throws<IOException>(() => FileSelection.RequireAll(rules, matches));
            Assert.Contains("A1_….tar.gz", error.Message);

            // For the rule with no match, the row shows placeholder text in both columns. A match
            // dated by write time shows that time as yyyy-MM-dd HH:mm followed by a marker.
            var row = new RuleRow(rules[4], () => { });
            row.Show(matches[4], true);
            Assert.Equal(("未找到匹配文件", "—"), (row.Name, row.Date));
            row.Show(matches[3], true);
            Assert.Equal("2023-05-06 07:08  修改", row.Date);
        }
        finally { folder.Delete(true); }
    }

    [Fact]
    public void ValidateRefusesEmptyDuplicateAndPathRules()
    {
        Assert.Throws<ArgumentException>(() => FileSelection.Validate([]));
        Assert.Throws<ArgumentException>(() => FileSelection.Validate([new(" ", ".bak")]));
        Assert.Throws<ArgumentException>(() => FileSelection.Validate([new("a/b", ".bak")]));
        // Duplicate rules are found even when they differ only in case.
        Assert.Throws<ArgumentException>(() => FileSelection.Validate([new("ZC_", ".bak"), new("zc_", ".BAK")]));
        // A with BC and AB with C both spell ABC, yet they are accepted as different rules.
        FileSelection.Validate([new("A", "BC"), new("AB", "C")]);
        FileSelection.Validate(FileRule.Defaults());
    }

    [Fact]
    public void TargetFolderAndDriveRootAreNormalisedOrRefused()
    {
        // Spaces and quotes are trimmed, forward and doubled slashes become single backslashes,
        // and the drive letter is upper-cased. A bare drive root gets the UsbBackup folder, both
        // here and through Settings.Target.
        Assert.Equal(@"F:\Data\Bk", Backup.TargetFolder(" \"f:/Data//Bk\" "));
        Assert.Equal(@"E:\UsbBackup", Backup.TargetFolder(@"e:\"));
        Assert.Equal(@"E:\UsbBackup", new Settings(@"C:\src", " e: ", "v").Target());
        // These are refused: no drive, a digit as the drive, a .. segment, and a segment that ends
        // in a dot or a space.
        foreach (var bad in new[] { "Data", "1:\\x", @"F:\a\..", @"F:\a.", @"F:\a \b" })
            Assert.Throws<ArgumentException>(() => Backup.TargetFolder(bad));
        Assert.Equal(@"E:\", UsbDevice.DriveRoot(@" e:\ "));
        Assert.Throws<ArgumentException>(() => UsbDevice.DriveRoot("EF"));
    }

    [Fact]
    public void OnVolumeMapsTheTargetAndRefusesAFileOnThePath()
    {
        var volume = Directory.CreateTempSubdirectory("usbvolume").FullName;
        try
        {
            // The drive is dropped and the rest of the path is placed under the volume folder.
            Assert.Equal(Path.Combine(volume, "a", "b"), Backup.OnVolume(volume, @"F:\a\b"));
            // A file named a blocks the folder a that the path needs.
            File.WriteAllText(Path.Combine(volume, "a"), "");
            Assert.Throws<IOException>(() => Backup.OnVolume(volume, @"F:\a\b"));
        }
        finally { Directory.Delete(volume, true); }
    }

    [Fact]
    public void DailyScheduleParsesTheClockAndGivesTheNextRun()
    {
        var schedule = DailySchedule.Parse(" 3:05 ");
        Assert.Equal(new DateTime(2026, 12, 24, 3, 5, 0), schedule.Next(new(2026, 12, 24, 1, 0, 0)));
        // At exactly 03:05 the next run is tomorrow's, because Next wants a time strictly after
        // now.
        Assert.Equal(new DateTime(2026, 12, 25, 3, 5, 0), schedule.Next(new(2026, 12, 24, 3, 5, 0)));
        Assert.Equal(TimeSpan.FromHours(23.5), DailySchedule.Parse("23:30").Time);
        foreach (var bad in new[] { "24:00", "03:60", "3pm", "" })
            Assert.Throws<FormatException>(() => DailySchedule.Parse(bad));
    }

    /// <summary>
    /// Sends Console.Out to a buffer while Main runs, restores it in finally, and keeps the text in
    /// Usage for the assertions.
    /// </summary>
    private static int RunMain(params string[] args)
    {
        var output = new StringWriter();
        var console = Console.Out;
        Console.SetOut(output);
        try { return (int)typeof(Program).GetMethod("Main", BindingFlags.NonPublic | BindingFlags.Static)!.Invoke(null, [args])!; }
        finally { Console.SetOut(console); Usage = output.ToString(); }
    }

    private static string Usage = "";

    [Fact]
    public void HelpPrintsUsageAndABadCommandExitsWithTwo()
    {
        // Options are matched without regard to case. An extra argument makes Main print the usage
        // and exit with 2, and --backup also exits with 2.
        Assert.Equal(0, RunMain("--HELP"));
        Assert.Contains("UsbBackup --preview", Usage);
        Assert.Equal(2, RunMain("--run", "x"));
        Assert.Contains("UsbBackup --eject", Usage);
        Assert.Equal(2, RunMain("--backup"));
    }

    [Fact]
    public void SourceMustBeAnExistingFullPath()
    {
        var folder = Directory.CreateTempSubdirectory("usbsource").FullName;
        try
        {
            // Surrounding spaces, quotes and the trailing separator are removed. A relative or
            // missing path throws IOException.
            Assert.Equal(folder, Program.Source($" \"{folder}{Path.DirectorySeparatorChar}\" "));
            Assert.Throws<IOException>(() => Program.Source("source"));
            Assert.Throws<IOException>(() => Program.Source(Path.Combine(folder, "missing")));
        }
        finally { Directory.Delete(folder); }
    }
}
