internal static partial class Backup
{
    /// <summary>
    /// Batch folder names use this fixed-width format and are parsed back with it, so ordinal name
    /// order matches time order.
    /// </summary>
    private const string Stamp = "yyyy-MM-dd_HHmmss_fff";
    private const string Marker = ".usbbackup.json";

    //路径规范化
    public static string TargetFolder(string input)
    {
        string target = input.Trim().Trim('"').Replace('/', '\\');
        // Quotes and outer spaces are stripped first, so " "f:/Data/Bk" " passes and becomes
        // F:\Data\Bk.
        if (target.Length < 3 || !char.IsAsciiLetter(target[0]) || target[1..3] != @":\")
            throw new ArgumentException(@"请填写 U 盘上的完整目标路径，例如 F:\UsbBackup。");

        string[] folders = target[3..].Split('\\', StringSplitOptions.RemoveEmptyEntries);
        // A segment ending in a dot or space also rules out . and ..; a bare drive root falls back
        // to the UsbBackup folder.
        if (folders.Any(part => part.EndsWith('.') || part.EndsWith(' ')
            || part.IndexOfAny(Path.GetInvalidFileNameChars()) >= 0))
            throw new ArgumentException("目标路径不能包含 .、..、无效字符或末尾空格。");

        char drive = char.ToUpperInvariant(target[0]);
        return $@"{drive}:\{(folders.Length == 0 ? "UsbBackup" : string.Join('\\', folders))}";
    }

    public static string OnVolume(string volume, string target)
    {
        string path = volume;
        // Each existing segment on the volume must be a real folder, not a link or file; missing
        // segments are allowed and are left for later creation.
        string[] parts = TargetFolder(target)[3..].Split('\\');
        foreach (string part in parts)
        {
            path = Path.Combine(path, part);
            try
            {
                if ((File.GetAttributes(path) & (FileAttributes.Directory | FileAttributes.ReparsePoint))
                    != FileAttributes.Directory)
                    throw new IOException("目标目录中的路径不能是链接、挂载点或普通文件。");
            }
            catch (FileNotFoundException) { }
            catch (DirectoryNotFoundException) { }
        }
        return path;
    }
}
