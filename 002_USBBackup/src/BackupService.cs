/*
 * The Windows service that "--service" runs once "--install-service" has registered it; an
 * elevated copy of the executable installs or removes it with sc.exe. The service reads
 * settings.json once, then polls every two seconds. In safe-eject mode it backs up and ejects the
 * bound stick once per insertion, like the window's watch mode. In scheduled mode (OnlineTime) it
 * keeps the stick disabled and brings it online once a day for a "--scheduled" run, which checks
 * the stored StorageId and does not eject. Both wait until the window has been idle for the
 * installation delay. The window reads the service's progress, delay and status from files beside
 * the executable; the service writes its own log there.
 */
using System.Diagnostics;
using System.ServiceProcess;
using System.Text.Json;

internal sealed class BackupService : ServiceBase
{
    internal sealed record Progress(string Message, double Fraction, string Transfer);

    private const string Name = "UsbBackup";
    /// <summary>Seconds the service waits after the window's last activity, as the window's own countdown does.</summary>
    private const int Delay = 10;
    private static readonly string Home = Path.GetDirectoryName(Program.Config)!;
    internal static readonly string ServiceLog = Path.Combine(Home, "UsbBackupService.log");
    private static readonly string DelayFile = Path.Combine(Home, "service.delay");
    private static readonly string ProgressFile = Path.Combine(Home, "service.progress.json");

    private readonly ManualResetEvent stopping = new(false);
    private Thread? worker;
    private Progress current = new("", -1, "");

    public BackupService()
    {
        ServiceName = Name;
        CanStop = true;
        CanShutdown = true;
    }

    public static bool Installed => ServiceController.GetServices().Any(s => s.ServiceName.Equals(Name, StringComparison.OrdinalIgnoreCase));

    /// <summary>Installs and starts the service, or stops it (the running job ends first) and removes it; 0 on success.</summary>
    public static int Configure(bool install)
    {
        try
        {
            if (install)
            {
                Sc("create", Name, "binPath=", $"\"{Environment.ProcessPath}\" --service", "start=", "auto", "DisplayName=", "U 盘备份");
                Sc("start", Name);
                Write("服务已安装并启动。");
            }
            else
            {
                using (var service = new ServiceController(Name))
                    if (service.Status != ServiceControllerStatus.Stopped)
                    {
                        service.Stop();
                        service.WaitForStatus(ServiceControllerStatus.Stopped, TimeSpan.FromHours(1));
                    }
                Sc("delete", Name);
                Write("服务已移除。");
            }
            return 0;
        }
        catch (Exception ex)
        {
            Write("服务设置失败：" + ex.Message);
            return 1;
        }
    }

    private static void Sc(params string[] arguments)
    {
        var start = new ProcessStartInfo("sc.exe") { UseShellExecute = false, CreateNoWindow = true };
        foreach (var argument in arguments) start.ArgumentList.Add(argument);
        using var process = Process.Start(start)!;
        process.WaitForExit();
        if (process.ExitCode != 0) throw new IOException($"sc {arguments[0]} 失败（{process.ExitCode}）。");
    }

    /// <summary>
    /// Seconds left before the service may start a backup. A reset restarts the full delay; the
    /// delay file's write time marks the window's last activity.
    /// </summary>
    public static int InstallationDelay(bool reset)
    {
        // A reset that collides with another one (the window's timer and its clicks) is already done.
        if (reset)
            try { File.WriteAllText(DelayFile, ""); } catch (IOException) { }
        var age = DateTime.UtcNow - File.GetLastWriteTimeUtc(DelayFile);
        return Math.Max(0, (int)Math.Ceiling(Delay - age.TotalSeconds));
    }

    /// <summary>The running job's progress, or null when the service runs none.</summary>
    public static Progress? ReadProgress()
    {
        try { return JsonSerializer.Deserialize<Progress>(File.ReadAllText(ProgressFile)); }
        catch (IOException) { return null; }
    }

    public static string StatusText()
    {
        using var service = new ServiceController(Name);
        if (service.Status != ServiceControllerStatus.Running) return $"服务未运行（{service.Status}）。";
        var settings = JsonSerializer.Deserialize<Settings>(File.ReadAllText(Program.Config));
        return settings?.OnlineTime is { } time
            ? $"服务模式运行中：每日 {time} 联机备份 {settings.DriveLetter}: 盘。"
            : $"服务模式运行中：插入 {settings?.DriveLetter}: 盘后自动备份并安全弹出。";
    }

    protected override void OnStart(string[] args)
    {
        worker = new Thread(Watch) { IsBackground = true };
        worker.Start();
    }

    protected override void OnStop()
    {
        // The running job is finished before the service stops.
        stopping.Set();
        while (worker is not null && !worker.Join(5000)) RequestAdditionalTime(10000);
    }

    protected override void OnShutdown() => OnStop();

    private void Watch()
    {
        Settings? settings = null;
        DateTime? next = null;
        bool handled = false;
        string? failure = null;
        while (!stopping.WaitOne(TimeSpan.FromSeconds(2)))
        {
            try
            {
                settings ??= JsonSerializer.Deserialize<Settings>(File.ReadAllText(Program.Config)) ?? throw new IOException("配置文件为空。");
                string root = UsbDevice.DriveRoot(settings.DriveLetter);
                if (settings.OnlineTime is null)
                {
                    // As in watch mode, an unplugged or different stick re-arms handled.
                    if (!string.Equals(UsbDevice.MountedVolume(root), settings.VolumeId, StringComparison.OrdinalIgnoreCase))
                        handled = false;
                    else if (!handled && InstallationDelay(false) == 0)
                    {
                        handled = true;
                        Run(settings, "--run");
                    }
                }
                else if (next is null)
                {
                    UsbDevice.SetDisabled(settings.StorageId!, true);
                    next = DailySchedule.Parse(settings.OnlineTime).Next(DateTime.Now);
                    Write($"U 盘已离线，下次联机：{next:yyyy-MM-dd HH:mm}");
                }
                else if (DateTime.Now >= next && InstallationDelay(false) == 0)
                {
                    next = DailySchedule.Parse(settings.OnlineTime).Next(DateTime.Now);
                    RunOnline(settings, root);
                    Write($"下次联机：{next:yyyy-MM-dd HH:mm}");
                }
                failure = null;
            }
            catch (Exception ex)
            {
                // A lasting failure is logged once, not on every poll.
                if (ex.Message != failure) Write("服务任务失败：" + ex.Message);
                failure = ex.Message;
            }
        }
        // A removed service leaves a scheduled stick usable.
        if (settings?.OnlineTime is not null && settings.StorageId is not null)
            try { UsbDevice.SetDisabled(settings.StorageId, false); } catch (Exception ex) { Write(ex.Message); }
    }

    private void RunOnline(Settings settings, string root)
    {
        UsbDevice.SetDisabled(settings.StorageId!, false);
        try
        {
            // Windows mounts the enabled stick within a few seconds; a minute is allowed.
            for (int wait = 0; !string.Equals(UsbDevice.MountedVolume(root), settings.VolumeId, StringComparison.OrdinalIgnoreCase); wait++)
                if (wait == 60 || stopping.WaitOne(1000)) throw new IOException(root + " 联机后未就绪，本次未备份。");
            Run(settings, "--scheduled");
        }
        finally { UsbDevice.SetDisabled(settings.StorageId!, true); }
    }

    private void Run(Settings settings, string mode)
    {
        try
        {
            Report(new("正在核对 U 盘和文件规则…", -1, ""));
            Program.Execute(settings, mode, message => { Write(message); Report(current with { Message = message }); },
                null, (fraction, text) => Report(current with { Fraction = fraction, Transfer = text }));
        }
        finally { File.Delete(ProgressFile); }
    }

    /// <summary>Replaces the progress file in one move, so the window never reads half of it.</summary>
    private void Report(Progress progress)
    {
        current = progress;
        File.WriteAllText(ProgressFile + ".tmp", JsonSerializer.Serialize(progress));
        File.Move(ProgressFile + ".tmp", ProgressFile, true);
    }

    private static void Write(string message)
    {
        try { File.AppendAllText(ServiceLog, $"[{DateTime.Now:yyyy-MM-dd HH:mm:ss}] {message}{Environment.NewLine}"); }
        catch (Exception ex) { Console.Error.WriteLine("无法写入日志：" + ex.Message); }
    }
}
