/*
 * Edits backup settings (source folder, USB target, retention days, file-name rules, run mode) and
 * starts backups through Program.Execute. A backup can start at once, after a ten-second idle
 * countdown, when the bound drive appears during watch mode, or through a background service
 * installed by an elevated copy of this executable. Rule rows sit in an observable collection
 * bound to the grid, and editing a rule or the source path clears the match results. The flags
 * busy, choosing, quitting and serviceInstalled gate the timers and handlers, and SetBusy
 * recomputes which controls are enabled. Closing the window hides it to a tray icon unless Quit
 * has set quitting first.
 */
using System.Collections.ObjectModel;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.ServiceProcess;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;
using System.Windows.Navigation;
using System.Windows.Threading;
using Microsoft.Win32;

namespace UsbBackup;

public partial class MainWindow : Window
{
    /// <summary>
    /// Display indexes these rows by position, so their order must match the rule array passed to
    /// the scan.
    /// </summary>
    private readonly ObservableCollection<RuleRow> rows = new();
    /// <summary>
    /// Polls for the bound drive while watch mode is on; while it runs, the service button stays
    /// disabled and the countdown stops itself.
    /// </summary>
    private readonly DispatcherTimer timer = new() { Interval = TimeSpan.FromSeconds(2) };
    /// <summary>
    /// Ticks every 200 ms only to refresh the label; the idle stopwatch, not the tick count,
    /// measures the ten seconds.
    /// </summary>
    private readonly DispatcherTimer countdown = new() { Interval = TimeSpan.FromMilliseconds(200) };
    private readonly Stopwatch idle = new();
    /// <summary>
    /// Last loaded or saved settings; SettingsUnchanged compares the form against it and CheckDrive
    /// runs it as the job.
    /// </summary>
    private Settings? saved;
    private bool busy;
    /// <summary>
    /// Set once the bound volume has been processed, so a drive left plugged in is not backed up
    /// again; cleared when the mounted volume no longer matches.
    /// </summary>
    private bool handled;
    private bool serviceInstalled;
    /// <summary>
    /// True while a folder dialog or a save runs, which holds the countdown at ten seconds.
    /// </summary>
    private bool choosing;
    private bool quitting;
    private System.Windows.Forms.NotifyIcon? tray;

    internal MainWindow(Settings? settings, string mode)
    {
        InitializeComponent();
        saved = settings;
        SourcePath.Text = settings?.SourceFolder ?? "E:\\day\\BaiduSyncdisk";
        TargetPath.Text = settings?.Target() ?? string.Empty;
        Days.Text = (settings?.RetentionDays ?? 3).ToString();
        AutoRun.IsChecked = settings?.AutoRun ?? true;
        Clock.Text = settings?.OnlineTime ?? "03:00";
        // Scheduled mode has no flag of its own; a saved OnlineTime implies it.
        Scheduled.IsChecked = settings?.OnlineTime is not null;
        // Run and auto-run are disallowed in scheduled mode, so toggling the radio must recompute
        // control states.
        Scheduled.Checked += (_, _) => SetBusy(false);
        Scheduled.Unchecked += (_, _) => SetBusy(false);
        Closed += (_, _) => countdown.Stop();
        // handledEventsToo is true so that clicks and text edits reset the idle time even when a
        // control has already handled the event.
        AddHandler(System.Windows.Controls.Primitives.ButtonBase.ClickEvent, new RoutedEventHandler((_, _) => ResetIdle()), true);
        AddHandler(System.Windows.Controls.Primitives.TextBoxBase.TextChangedEvent, new System.Windows.Controls.TextChangedEventHandler((_, _) => ResetIdle()), true);
        PreviewMouseDown += (_, _) => ResetIdle();
        PreviewKeyDown += (_, _) => ResetIdle();
        foreach (var rule in settings?.Rules ?? FileRule.Defaults())
            rows.Add(new RuleRow(rule, ClearResults));
        RulesGrid.ItemsSource = rows;
        timer.Tick += CheckDrive;
        countdown.Tick += CountdownTick;
        var serviceStatus = new DispatcherTimer { Interval = TimeSpan.FromSeconds(1) };
        serviceStatus.Tick += (_, _) =>
        {
            // Polls the service's progress each second, but only while it is installed and no
            // local job runs.
            if (!busy && serviceInstalled)
                RefreshService();
        };
        serviceStatus.Start();
        Closed += (_, _) => serviceStatus.Stop();
        // Cancels the close and hides to the tray; the tray icon and its menu are built on the
        // first close and reused afterwards.
        Closing += (_, e) =>
        {
            if (quitting)
                return;
            e.Cancel = true;
            if (tray is null)
            {
                var menu = new System.Windows.Forms.ContextMenuStrip();
                menu.Items.Add("显示主窗口", null, (_, _) => RestoreWindow());
                // Exit is refused while busy; the window is restored first so the message has an
                // owner on screen.
                menu.Items.Add("退出界面", null, (_, _) => { if (!busy) Quit(); else { RestoreWindow(); System.Windows.MessageBox.Show(this, "正在执行任务，请完成后再退出。"); } });
                // ExtractAssociatedIcon can return null, hence the fallback to the stock
                // application icon.
                var icon = System.Drawing.Icon.ExtractAssociatedIcon(Environment.ProcessPath!);
                tray = new System.Windows.Forms.NotifyIcon { Icon = icon ?? System.Drawing.SystemIcons.Application, Text = "U 盘备份 · 双击显示窗口", ContextMenuStrip = menu };
                tray.DoubleClick += (_, _) => RestoreWindow();
                Closed += (_, _) => { tray.Dispose(); menu.Dispose(); icon?.Dispose(); };
            }
            tray.Visible = true;
            Hide();
        };
        // Startup order: an installed service wins, then a scheduled plan that has not started,
        // then "--watch", then the auto countdown for an empty mode with AutoRun; watch and
        // countdown both need saved rules.
        Loaded += async (_, _) =>
        {
            RefreshService();
            if (serviceInstalled)
                return;
            if (saved?.OnlineTime is not null)
                ShowStatus("定时离线尚未启动，请点击“启用服务模式”。");
            else if (saved?.Rules is not null && mode == "--watch")
                StartWatching();
            else if (saved?.Rules is not null && mode == "" && saved.AutoRun)
            {
                ShowStatus("修改设置或点击按钮将重新计时，点击“备份并弹出”可立即开始。");
                countdown.Start();
                ResetIdle();
            }
            else if (Directory.Exists(SourcePath.Text))
                await RefreshPreview();
            else
                ShowStatus("请选择源文件夹，点击“刷新预览”即可核对文件，无需插入 U 盘。");
        };
    }

    /// <summary>
    /// With the service installed, this refreshes the service's start delay via
    /// InstallationDelay(true) instead of the local stopwatch; otherwise it only restarts the
    /// stopwatch while the countdown runs.
    /// </summary>
    private void ResetIdle()
    {
        if (serviceInstalled)
        {
            if (BackupService.InstallationDelay(true) > 0)
                Transfer.Text = "10 秒后自动备份";
            return;
        }
        if (!countdown.IsEnabled)
            return;
        idle.Restart();
        if (!busy)
            Transfer.Text = "10 秒后自动备份";
    }

    private async void CountdownTick(object? sender, EventArgs e)
    {
        // These conditions end the countdown permanently for this window.
        if (serviceInstalled || timer.IsEnabled || quitting)
        {
            countdown.Stop();
            return;
        }
        // Temporary blockers keep restarting the stopwatch, so the full ten seconds count only
        // after they clear.
        if (busy || choosing || Scheduled.IsChecked == true || AutoRun.IsChecked != true)
        {
            idle.Restart();
            Transfer.Text = "";
            return;
        }
        // Example: elapsed 3.7 s truncates to 3, so the label shows 7; the run starts once the
        // truncated value reaches 10.
        var remaining = 10 - (int)idle.Elapsed.TotalSeconds;
        if (remaining > 0)
        {
            Transfer.Text = $"{remaining} 秒后自动备份";
            return;
        }
        // Stopped before running so the automatic backup fires once.
        countdown.Stop();
        Transfer.Text = "";
        if (BackupService.Installed)
            RefreshService();
        else
        {
            // Reuses the saved settings when the form matches them; otherwise it validates and
            // saves, and null (failure) leaves the countdown stopped.
            var ready = SettingsUnchanged() ? saved : SaveForm();
            if (ready is not null)
                await Execute(ready, exitWhenDone: true);
        }
    }

    private void ShowStatus(string message, string color = "Muted")
    {
        Status.Text = message;
        Status.ToolTip = message;
        // color is a resource key; Muted, Alert and Good are defined in the window resources.
        Status.Foreground = (Brush)FindResource(color);
    }

    private void SetBusy(bool value)
    {
        busy = value;
        ServiceButton.IsEnabled = !busy && !timer.IsEnabled;
        // RunButton is assigned here and again below; only the later value, which also excludes
        // scheduled mode, takes effect.
        Editor.IsEnabled = RunButton.IsEnabled = SaveButton.IsEnabled = ServiceButton.IsEnabled && !serviceInstalled;
        var allowRun = Scheduled.IsChecked != true;
        AutoRun.IsEnabled = allowRun;
        RunButton.IsEnabled = Editor.IsEnabled && allowRun;
        WatchButton.IsEnabled = !busy && !serviceInstalled && allowRun;
        Progress.IsIndeterminate = busy;
        // Each call, busy or not, wipes the transfer text and progress value.
        Transfer.Text = "";
        Progress.Value = 0;
        Progress.Visibility = busy ? Visibility.Visible : Visibility.Hidden;
    }

    private void ChooseSource(object sender, RoutedEventArgs e) => Choose(SourcePath, "选择源文件夹");
    private void ChooseTarget(object sender, RoutedEventArgs e) => Choose(TargetPath, "选择 U 盘目标文件夹");
    private void Choose(TextBox field, string title)
    {
        choosing = true;
        try
        {
            var dialog = new OpenFolderDialog { Title = title };
            if (Directory.Exists(field.Text))
                dialog.InitialDirectory = field.Text;
            if (dialog.ShowDialog(this) == true)
                field.Text = field == TargetPath ? Backup.TargetFolder(dialog.FolderName) : dialog.FolderName;
        }
        catch (Exception ex)
        {
            ShowStatus(ex.Message, "Alert");
        }
        finally
        {
            choosing = false;
            // Idle restarts from when the dialog closes, not from when it opened.
            ResetIdle();
        }
    }
    private void InvalidatePreview(object sender, TextChangedEventArgs e) => ClearResults();
    private void ClearResults()
    {
        foreach (var row in rows)
            row.Show(null, false);
        // The check keeps rows added in the constructor from showing the "rules changed" status.
        if (IsLoaded)
            ShowStatus("文件规则或源目录已更改，请刷新预览。");
    }
    private void AddRule(object sender, RoutedEventArgs e)
    {
        rows.Add(new RuleRow(new FileRule(string.Empty, string.Empty), ClearResults));
        RulesGrid.ScrollIntoView(rows[^1]);
        ClearResults();
    }
    private void RemoveRule(object sender, RoutedEventArgs e)
    {
        // At least one rule must remain.
        if (rows.Count == 1)
            ShowStatus("请至少保留一条规则。", "Alert");
        else
        {
            // The delete button's DataContext is the RuleRow of its own grid line.
            rows.Remove((RuleRow)((Button)sender).DataContext);
            ClearResults();
        }
    }
    private FileRule[] ReadRules()
    {
        // Prefix and suffix are trimmed here, while SettingsUnchanged compares untrimmed values,
        // so added spaces still count as a change.
        var result = rows.Select(r => new FileRule(r.Prefix.Trim(), r.Suffix.Trim())).ToArray();
        FileSelection.Validate(result);
        return result;
    }
    private void Display(FileMatch[] matches)
    {
        // matches follows rule order; a null entry means that rule found no file. Example: 3 rules
        // with 2 matches shows "2 / 3" in Alert colour.
        for (var i = 0; i < matches.Length; i++)
            rows[i].Show(matches[i], true);
        var complete = matches.Count(m => m is not null);
        if (complete < matches.Length)
            ShowStatus($"匹配 {complete} / {matches.Length} 组。请补齐缺失文件，或移除不需要的规则后再备份。", "Alert");
        else
            ShowStatus($"已匹配全部 {complete} 组文件。备份时会再次检查最新日期。", "Good");
    }
    private async void Preview(object sender, RoutedEventArgs e) => await RefreshPreview();
    private async Task RefreshPreview()
    {
        SetBusy(true);
        try
        {
            // Results are cleared first, so stale matches are not left visible if reading the
            // rules or scanning throws.
            ClearResults();
            ShowStatus("正在检查文件名和日期…");
            var rules = ReadRules();
            var source = Program.Source(SourcePath.Text);
            // The scan runs on a worker thread to keep the UI responsive.
            var matches = await Task.Run(() => FileSelection.Scan(new DirectoryInfo(source), rules));
            Display(matches);
        }
        catch (Exception ex) { ShowStatus(ex.Message, "Alert"); }
        finally { SetBusy(false); }
    }
    /// <summary>
    /// Validates everything, opens the volume at the target root for its id, and returns null with
    /// the message shown on any failure. A different drive than the bound one is accepted only with
    /// allowRebind and a Yes answer.
    /// </summary>
    private Settings? SaveForm(bool allowRebind = false)
    {
        try
        {
            var rules = ReadRules();
            var source = Program.Source(SourcePath.Text);
            var target = Backup.TargetFolder(TargetPath.Text);
            // Days must parse as an integer in 1..36500; for example "0" or "abc" both throw here.
            if (!int.TryParse(Days.Text, out var days) || days is < 1 or > 36500)
                throw new ArgumentException("保留天数应为 1 到 36500 的整数。");
            // The first three characters form the drive root, such as "F:\", which UsbDevice.Open
            // receives.
            var letter = target[..3];
            var disk = UsbDevice.Open(letter);
            if (saved is not null && !string.Equals(disk.Volume, saved.VolumeId, StringComparison.OrdinalIgnoreCase))
            {
                if (!allowRebind)
                    throw new IOException("当前 U 盘与已绑定的不同。如需更换，请先点击“保存设置”。");
                if (MessageBox.Show(this, $"目标设备已改变，确认重新绑定到 {letter} 吗？", "重新绑定 U 盘", MessageBoxButton.YesNo, MessageBoxImage.Warning, MessageBoxResult.No) != MessageBoxResult.Yes)
                    return null;
            }
            var settings = new Settings(source, target[0].ToString(), disk.Volume, rules.Length, days, target, rules, AutoRun.IsChecked == true);
            if (Scheduled.IsChecked == true)
            {
                // Parse only validates the clock text and throws on a bad time; the storage id is
                // stored only for schedules.
                DailySchedule.Parse(Clock.Text);
                settings = settings with { OnlineTime = Clock.Text, StorageId = disk.StorageId() };
            }
            Program.Save(settings);
            saved = settings;
            TargetPath.Text = target;
            ShowStatus(settings.OnlineTime is null ? $"已保存 {rules.Length} 条规则，目标：{target}。本次只保存设置。" :
                       $"已保存每日 {settings.OnlineTime} 联机计划。请点击“启用服务模式”开始执行。", "Good");
            return settings;
        }
        catch (Exception ex)
        {
            ShowStatus(ex.Message, "Alert");
            return null;
        }
    }
    private void Save(object sender, RoutedEventArgs e)
    {
        // Marks choosing so the countdown pauses while the rebind confirmation may be open.
        choosing = true;
        try { SaveForm(allowRebind: true); }
        finally { choosing = false; ResetIdle(); }
    }
    private async void RunNow(object sender, RoutedEventArgs e)
    {
        // Stops the countdown so a manual run and an automatic run cannot both start.
        countdown.Stop();
        Transfer.Text = "";
        if (SaveForm() is { } settings)
            await Execute(settings, exitWhenDone: true);
    }
    private async Task Execute(Settings settings, bool exitWhenDone)
    {
        SetBusy(true);
        var ejected = false;
        try
        {
            ClearResults();
            ShowStatus("正在核对 U 盘和文件规则…");
            // Progress callbacks use Dispatcher.Invoke, which blocks the worker until the UI has
            // updated.
            await Task.Run(() => Program.Execute(settings, "--run",
                message =>
                {
                    Program.Log(message);
                    Dispatcher.Invoke(() => ShowStatus(message));
                },
                matches => Dispatcher.Invoke(() => Display(matches)),
                (fraction, text) => Dispatcher.Invoke(() =>
                {
                    Progress.IsIndeterminate = false;
                    // The fraction is 0..1 and the bar runs 0..100, so 0.42 becomes 42.
                    Progress.Value = fraction * 100;
                    Transfer.Text = text;
                })));
            // Reached only when Program.Execute returns without throwing, which this window treats
            // as copied, verified and ejected.
            ejected = true;
            ShowStatus($"已校验 {settings.Rules.Length} 个文件。{settings.DriveLetter}: 已安全弹出，程序即将退出。", "Good");
        }
        catch (Exception ex)
        {
            var warning = ex.Message + " 未确认安全弹出，请勿直接拔盘。";
            Program.Log(warning);
            ShowStatus(warning, "Alert");
        }
        finally
        {
            SetBusy(false);
        }
        // Runs after SetBusy(false), so quitting or restoring sees the controls reset.
        if (ejected && exitWhenDone)
            Quit();
        else if (!ejected && !IsVisible)
            RestoreWindow();
    }

    private void RefreshService()
    {
        serviceInstalled = BackupService.Installed;
        ServiceButton.Content = serviceInstalled ? "停用服务模式" : "启用服务模式";
        SetBusy(false);
        if (!serviceInstalled)
            return;
        try
        {
            // Service progress takes priority over the delay text; a negative fraction makes the
            // bar indeterminate, and the clamp keeps the value in 0..100.
            if (BackupService.ReadProgress() is { } progress)
            {
                ShowStatus(progress.Message);
                Progress.Visibility = Visibility.Visible;
                Progress.IsIndeterminate = progress.Fraction < 0;
                Progress.Value = Math.Clamp(progress.Fraction, 0, 1) * 100;
                Transfer.Text = progress.Transfer;
            }
            else if (BackupService.InstallationDelay(false) is > 0 and var seconds)
            {
                ShowStatus("服务已启用，操作窗口将重新计时。");
                Transfer.Text = $"{seconds} 秒后自动备份";
            }
            else
                ShowStatus(BackupService.StatusText());
        }
        catch (Exception ex)
        {
            ShowStatus(ex.Message, "Alert");
        }
    }

    /// <summary>
    /// Needs saved rules; compares raw field text and compares OnlineTime to the clock text only
    /// when scheduled. Rules are compared by FileRule equality in row order.
    /// </summary>
    private bool SettingsUnchanged() =>
        saved?.Rules is not null && SourcePath.Text == saved.SourceFolder &&
        TargetPath.Text == saved.Target() && Days.Text == saved.RetentionDays.ToString() &&
        AutoRun.IsChecked == saved.AutoRun && saved.OnlineTime == (Scheduled.IsChecked == true ? Clock.Text : null) &&
        rows.Select(r => new FileRule(r.Prefix, r.Suffix)).SequenceEqual(saved.Rules);

    private async void ToggleService(object sender, RoutedEventArgs e)
    {
        var remove = serviceInstalled;
        // While removing, a pool-thread timer calls InstallationDelay(true) every 500 ms until the
        // outer finally disposes it, covering the prompt and the elevated removal.
        var pause = remove
            ? new System.Threading.Timer(_ => BackupService.InstallationDelay(true), null, 0, 500)
            : null;
        try
        {
            if (remove && MessageBox.Show(this, "停止并移除开机服务？当前备份会先执行完毕。", "停用服务模式", MessageBoxButton.YesNo, MessageBoxImage.Question) != MessageBoxResult.Yes)
                return;
            // Installing requires the form to match saved settings; if saving fails, nothing is
            // installed.
            if (!remove && !SettingsUnchanged() && SaveForm() is null)
                return;
            SetBusy(true);
            ShowStatus(remove ? "正在等待任务结束并移除服务…" : "正在启用服务模式…");
            try
            {
                // Relaunches this executable elevated through the shell "runas" verb; if the
                // elevation prompt is declined, Process.Start throws, and the catch below shows
                // the message.
                var start = new ProcessStartInfo(Environment.ProcessPath!, remove ? "--remove-service" : "--install-service")
                {
                    UseShellExecute = true,
                    Verb = "runas"
                };
                using var process = Process.Start(start)!;
                await process.WaitForExitAsync();
                if (!remove && process.ExitCode == 0)
                    BackupService.InstallationDelay(true);
                ShowStatus(process.ExitCode == 0 ? (remove ? "服务已移除。" : "服务已启用。") : "服务设置未完成。");
            }
            catch (Exception ex) { ShowStatus(ex.Message, "Alert"); }
            finally { RefreshService(); }
        }
        finally
        {
            pause?.Dispose();
        }
    }
    private void ToggleWatch(object sender, RoutedEventArgs e)
    {
        if (timer.IsEnabled)
        {
            timer.Stop();
            SetBusy(false);
            WatchButton.Content = "开启插盘自动备份";
            ShowStatus("已停止等待插盘。");
        }
        else if (SettingsUnchanged() || SaveForm() is not null)
            StartWatching();
    }
    private void StartWatching()
    {
        // Cleared so a bound drive that is already plugged in is handled on the first tick.
        handled = false;
        WatchButton.Content = "停止插盘自动备份";
        ShowStatus($"等待 {saved!.DriveLetter}: 盘。备份并安全弹出后，程序会自动退出。");
        timer.Start();
        SetBusy(false);
    }
    private async void CheckDrive(object? sender, EventArgs e)
    {
        if (busy || saved is null) return;
        var root = saved.Target()[..3];
        // The mounted volume id must match the bound id case-insensitively; any mismatch,
        // including an unplugged drive, re-arms handled.
        if (!string.Equals(UsbDevice.MountedVolume(root), saved.VolumeId, StringComparison.OrdinalIgnoreCase))
            handled = false;
        else if (!handled && new DriveInfo(root).IsReady)
        {
            // Set before awaiting, so a failed run is not retried until the drive is unplugged and
            // reinserted.
            handled = true;
            await Execute(saved, exitWhenDone: true);
        }
    }
    private void RestoreWindow()
    {
        Show();
        WindowState = WindowState.Normal;
        Activate();
        if (tray is not null)
            tray.Visible = false;
    }

    private void Quit()
    {
        // quitting lets Closing proceed; BeginInvoke defers Close until the current handler has
        // returned.
        quitting = true;
        timer.Stop();
        Dispatcher.BeginInvoke((System.Action)Close);
    }

    private void OpenSite(object sender, RequestNavigateEventArgs e)
    {
        try
        {
            Process.Start(new ProcessStartInfo(e.Uri.AbsoluteUri) { UseShellExecute = true });
            e.Handled = true;
        }
        catch (Exception ex)
        {
            ShowStatus(ex.Message, "Alert");
        }
    }

    private void OpenLog(object sender, RoutedEventArgs e)
    {
        try
        {
            // The service writes its own log, so the file depends on the mode.
            var path = serviceInstalled ? BackupService.ServiceLog : Program.LogPath;
            if (!File.Exists(path))
            {
                ShowStatus("暂时没有运行日志。");
                return;
            }
            // ArgumentList passes the path as one argument even if it contains spaces.
            Process.Start(new ProcessStartInfo("notepad.exe") { ArgumentList = { path } });
        }
        catch (Exception ex)
        {
            ShowStatus(ex.Message, "Alert");
        }
    }
}
