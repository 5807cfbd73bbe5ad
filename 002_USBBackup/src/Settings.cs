/*
 * Holds the saved backup settings and routes the command line into one of three paths: the Windows
 * service, installing or removing that service, or a run that opens the window or works from the
 * console. A machine-wide mutex lets only one process past startup, and settings.json beside the
 * executable is read before branching. Console runs call Execute, which takes a second job mutex,
 * opens the bound volume, runs the backup and then ejects. Save checks the volume and disks before
 * it replaces the settings file.
 */
using System.IO;
using System.Text;
using System.Text.Json;
using System.Text.Json.Serialization;
using System.Text.Encodings.Web;

record Settings(
    string SourceFolder,
    string DriveLetter,
    string VolumeId,
    int FileCount = 6,
    int RetentionDays = 3,
    string? TargetFolder = null,
    FileRule[]? Rules = null,
    bool AutoRun = false,
    string? OnlineTime = null,
    string? StorageId = null)
{
    /// <summary>
    /// With no TargetFolder, the default is the drive root of DriveLetter followed by "UsbBackup",
    /// and either path then goes through Backup.TargetFolder.
    /// </summary>
    public string Target() => Backup.TargetFolder(TargetFolder ?? UsbDevice.DriveRoot(DriveLetter) + "UsbBackup");
}

static class Program
{
    [System.Runtime.InteropServices.DllImport("kernel32.dll")]
    private static extern bool AttachConsole(uint processId);
    [STAThread]
    static int Main(string[] args)
    {
        string mode = args.Length == 0 ? "" : args[0].ToLowerInvariant();
        if (args.Length == 1 && mode == "--service") { System.ServiceProcess.ServiceBase.Run(new BackupService()); return 0; }
        if (args.Length == 1 && (mode == "--install-service" || mode == "--remove-service")) return BackupService.Configure(mode == "--install-service");
        // The empty mode, --setup and --watch open the window; any other mode attaches to the
        // parent process's console (uint.MaxValue is ATTACH_PARENT_PROCESS) and sets UTF-8 output
        // so the Chinese messages print.
        bool gui = mode is "" or "--setup" or "--watch";
        if (!gui && AttachConsole(uint.MaxValue)) Console.OutputEncoding = Encoding.UTF8;
        // An unknown mode or more than one argument prints the usage text and returns 2, while
        // --help returns 0; for example "--run x" exits with 2.
        if (mode == "--help" || args.Length > 1 || mode is not ("" or "--setup" or "--watch" or "--run" or "--preview" or "--eject"))
        {
            Console.WriteLine("""
UsbBackup           打开界面，按已保存的启动选项执行
UsbBackup --setup   只打开设置界面
UsbBackup --run     按已保存设置执行一次备份并弹出
UsbBackup --watch   等待插盘，成功后退出
UsbBackup --preview 预览备份和清理，不修改 U 盘、不弹出
UsbBackup --eject   只安全弹出已绑定的 U 盘
""");
            return mode == "--help" ? 0 : 2;
        }
        try
        {
            // A second process finds the named mutex already created and exits with 1 without a
            // message.
            using var work = new Mutex(false, "Global\\UsbBackup_10756F55", out bool singleInstance);
            if (!singleInstance) return 1;
            Settings? settings = null;
            try
            {
                // A file containing JSON null also throws here. In window modes the error is shown
                // and settings stays null, so the window opens for fresh setup. In console modes
                // the error reaches the outer catch.
                if (File.Exists(Config)) settings = JsonSerializer.Deserialize<Settings>(File.ReadAllText(Config)) ?? throw new IOException("配置文件为空。");
            }
            catch (Exception ex) when (gui) { System.Windows.MessageBox.Show("读取设置失败，请重新设置。\n" + ex.Message, "U 盘备份"); }
            if (gui) return new System.Windows.Application().Run(new MainWindow(settings, mode));
            // Console runs other than --preview are refused while the service is installed.
            if (mode != "--preview" && BackupService.Installed) throw new IOException("服务模式已启用，请先在界面中停用服务。");
            if (settings is null) throw new IOException("尚未设置，请先双击 UsbBackup.exe。");
            Execute(settings, mode, Log);
            return 0;
        }
        catch (Exception ex)
        {
            // The message warns that the stick was not confirmed as ejected.
            Log("操作失败：" + ex.Message + " 未确认安全弹出，请勿直接拔盘。");
            if (gui) System.Windows.MessageBox.Show(ex.Message, "U 盘备份", System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Warning);
            return 1;
        }
    }
    /// <summary>
    /// The settings and the log file both sit in the executable's folder, with no trailing
    /// separator.
    /// </summary>
    private static readonly string Home = Path.TrimEndingDirectorySeparator(AppContext.BaseDirectory);
    internal static readonly string Config = Path.Combine(Home, "settings.json");
    internal static readonly string LogPath = Path.Combine(Home, "UsbBackup.log");

    /// <summary>UI and command line share the same source and disk safety rules as automatic execution.</summary>
    internal static string Source(string input)
    {
        // Surrounding spaces and quotes are stripped, so a pasted "D:\Data\" becomes D:\Data. A
        // relative path such as Data is rejected.
        string folder = input.Trim().Trim('"');
        if (!Path.IsPathFullyQualified(folder) || !Directory.Exists(folder)) throw new IOException("请填写已存在的本地文件夹完整路径。");
        return Path.TrimEndingDirectorySeparator(Path.GetFullPath(folder));
    }

    /// <summary>Write settings.tmp first, then replace the settings file with it.</summary>
    internal static void Save(Settings settings)
    {
        // These checks run before anything is written, so a failure leaves the old settings file
        // as it was.
        var volume = UsbDevice.Open(UsbDevice.DriveRoot(settings.DriveLetter), settings.VolumeId);
        volume.CheckSeparateDisk(Home);
        volume.CheckSeparateDisk(settings.SourceFolder);
        _ = Backup.OnVolume(volume.Volume, settings.Target());
        string temp = Config + ".tmp", text = JsonSerializer.Serialize(settings, new JsonSerializerOptions { WriteIndented = true, Encoder = JavaScriptEncoder.UnsafeRelaxedJsonEscaping });
        File.WriteAllText(temp, text);
        File.Move(temp, Config, true);
        Log($"已设置：{settings.SourceFolder} → {settings.Target()}，按 {settings.Rules.Length} 个前缀备份。");
    }

    /// <summary>Run one backup or eject job. The job mutex is disposed on every exit path.</summary>
    internal static void Execute(Settings settings, string mode, Action<string> log, Action<FileMatch[]>? report = null, Action<double, string>? progress = null)
    {
        // createdNew is false when another job's mutex exists, and that job's run is then refused.
        using var job = new Mutex(true, "Global\\UsbBackupJob_10756F55", out bool singleJob);
        if (!singleJob) throw new IOException("已有其他备份任务正在执行。");
        if (string.IsNullOrWhiteSpace(settings.VolumeId)) throw new IOException("请先绑定 U 盘。");
        string root = UsbDevice.DriveRoot(settings.DriveLetter);
        var volume = UsbDevice.Open(root, settings.VolumeId);
        volume.CheckSeparateDisk(Home);
        // When OnlineTime is set, only preview and scheduled runs may go on, because they never
        // eject.
        if (settings.OnlineTime is not null && mode is not "--preview" and not "--scheduled")
            throw new IOException("定时离线模式请通过服务执行，不能安全弹出后再自动联机。");
        // Scheduled runs also compare the stored device identity, not only the volume id.
        if (mode == "--scheduled" && volume.StorageId() != settings.StorageId)
            throw new IOException("U 盘设备标识变化，已取消备份。");
        if (mode != "--eject")
        {
            string source = Source(settings.SourceFolder), target = settings.Target();
            // The target must lie under the bound drive root, for example E:\UsbBackup under E:\.
            if (!target.StartsWith(root, StringComparison.OrdinalIgnoreCase)) throw new IOException("目标路径与绑定盘符不一致，请重新设置。");
            volume.CheckSeparateDisk(source);
            log($"{(mode == "--preview" ? "预览" : "备份")}：{source} → {target}");
            Backup.Run(source, Backup.OnVolume(volume.Volume, target), settings.FileCount, settings.RetentionDays, DateTime.Now, mode == "--preview", log, settings.Rules, report, progress);
            // Preview and scheduled runs stop before ejecting, while --eject skips the backup and
            // only ejects.
            if (mode == "--preview" || mode == "--scheduled") return;
        }
        log("正在请求 Windows 安全弹出 " + root + " …");
        volume.Eject();
        log(root + " 已安全弹出，可以拔出 U 盘。");
    }

    internal static void Log(string message)
    {
        string line = $"[{DateTime.Now:yyyy-MM-dd HH:mm:ss}] {message}";
        Console.WriteLine(line);
        // A failed log write goes to standard error instead of throwing, so calling Log from a
        // catch block cannot replace the original error.
        try { File.AppendAllText(LogPath, line + Environment.NewLine); }
        catch (Exception ex) { Console.Error.WriteLine("无法写入日志：" + ex.Message); }
    }
}
