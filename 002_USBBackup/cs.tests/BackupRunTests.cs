/*
 * Runs Backup.Run end to end in a temporary home folder that holds a source folder and a usb
 * folder used as the volume, onto which Backup.OnVolume maps F:\UsbBackup. Each test starts with
 * three sources, f1 to f3, written one, two and three hours before a fixed clock, so f1 is the
 * newest. Results are read back from the names of the batch folders and from the collected log
 * lines. A batch folder is named from its run time, so a run at 10:00:00.000 gives
 * 2026-12-24_100000_000.
 */
using System.Text.Json;

public sealed class BackupRunTests : IDisposable
{
    private static readonly DateTime Now = new(2026, 12, 24, 10, 0, 0);
    private readonly string home = Directory.CreateTempSubdirectory("usbbackup").FullName;
    private readonly List<string> log = [];
    private string Source => Path.Combine(home, "source");
    private string Target => Backup.OnVolume(Path.Combine(home, "usb"), @"F:\UsbBackup");

    public BackupRunTests()
    {
        Directory.CreateDirectory(Source);
        for (int i = 1; i <= 3; i++) Write("f" + i + ".bak", "data " + i, Now.AddHours(-i));
    }

    public void Dispose() => Directory.Delete(home, true);

    private void Write(string name, string text, DateTime written)
    {
        File.WriteAllText(Path.Combine(Source, name), text);
        File.SetLastWriteTime(Path.Combine(Source, name), written);
    }

    /// <summary>
    /// Every run asks for 2 files and appends its messages to the shared log list. days defaults to
    /// 3, the span that the retention test relies on.
    /// </summary>
    private void Run(DateTime now, int days = 3, bool preview = false, FileRule[]? rules = null, Action<double, string>? progress = null)
        => Backup.Run(Source, Target, 2, days, now, preview, log.Add, rules, null, progress);

    /// <summary>
    /// Returns the sorted names of the top-level folders under the target, or an empty array before
    /// the first run has created it.
    /// </summary>
    private string[] Batches() => Directory.Exists(Target) ? Directory.GetDirectories(Target).Select(Path.GetFileName).Order().ToArray()! : [];

    [Fact]
    public void RunCopiesTheNewestFilesIntoAVerifiedBatchWithManifest()
    {
        var fractions = new List<double>();
        Run(Now, progress: (fraction, _) => fractions.Add(fraction));
        string batch = Path.Combine(Target, "2026-12-24_100000_000");
        Assert.Equal(["2026-12-24_100000_000"], Batches());
        // Only f1 and f2, the two newest of the three sources, are copied.
        Assert.Equal(["f1.bak", "f2.bak"], Directory.GetFiles(batch, "*.bak").Select(Path.GetFileName).Order());
        Assert.Equal("data 1", File.ReadAllText(Path.Combine(batch, "f1.bak")));
        // The copy keeps the source file's write time.
        Assert.Equal(Now.AddHours(-1), File.GetLastWriteTime(Path.Combine(batch, "f1.bak")));
        using var manifest = JsonDocument.Parse(File.ReadAllText(Path.Combine(batch, ".usbbackup.json")));
        Assert.Equal(Path.GetFullPath(Source), manifest.RootElement.GetProperty("Source").GetString());
        // The manifest holds one hash entry for each copied file.
        Assert.Equal(2, manifest.RootElement.GetProperty("Hashes").EnumerateObject().Count());
        Assert.Equal(1, fractions[^1]);
        Assert.StartsWith("备份完成", log[^1]);
    }

    [Fact]
    public void SameDayRunSkipsIdenticalBatchAndReplacesItWhenTheSourceChanged()
    {
        Run(Now);
        Run(Now.AddMinutes(1));
        Assert.Single(Batches());
        // The run at 10:01 finds the same two sources already in the day's batch and copies
        // nothing.
        Assert.Contains(log, line => line.Contains("跳过复制"));

        Write("f1.bak", "data X", Now.AddHours(-1));
        // Once f1's content changes, the run at 10:02 replaces the day's batch, so the only batch
        // has the new name and the new text.
        Run(Now.AddMinutes(2));
        Assert.Equal(["2026-12-24_100200_000"], Batches());
        Assert.Equal("data X", File.ReadAllText(Path.Combine(Target, Batches()[0], "f1.bak")));
    }

    [Fact]
    public void DamagedCopyForcesANewBatchAndTheAlteredOneIsKept()
    {
        Run(Now);
        // Changing a copied file inside the batch makes the next run write a second batch instead
        // of removing the changed one.
        File.WriteAllText(Path.Combine(Target, Batches()[0], "f1.bak"), "data 9");
        Run(Now.AddMinutes(1));
        Assert.Equal(2, Batches().Length);
        Assert.Contains(log, line => line.StartsWith("目录内容有变动"));
    }

    [Fact]
    public void RetentionRemovesOnlyExpiredIntactBatchesAndPreviewChangesNothing()
    {
        Run(Now.AddDays(-4));
        Run(Now.AddDays(-3));
        Run(Now.AddDays(-2));
        // An extra file goes into the oldest batch, the one from the 20th, and keep-me is a folder
        // that no run created.
        File.WriteAllText(Path.Combine(Target, Batches()[0], "extra.txt"), "x");
        Directory.CreateDirectory(Path.Combine(Target, "keep-me"));

        Run(Now, preview: true);
        Assert.Equal(4, Batches().Length);
        Assert.Contains(log, line => line == "预览：将清理 2026-12-21_100000_000");

        Run(Now);
        // With days 3 on the 24th, the batch from the 21st, three days old, is removed and the one
        // from the 22nd, two days old, stays. The changed batch from the 20th and the keep-me
        // folder are also kept.
        Assert.Equal(["2026-12-20_100000_000", "2026-12-22_100000_000", "2026-12-24_100000_000", "keep-me"], Batches());
    }

    [Fact]
    public void RunRefusesBadInputWithoutTouchingTheTarget()
    {
        // Every run below fails, and the last assertion shows that none of them added a batch or
        // removed this nine-day-old one.
        Run(Now.AddDays(-9));
        Assert.Throws<ArgumentException>(() => Backup.Run(Source, Target, 0, 3, Now, false, log.Add));
        Assert.Throws<ArgumentException>(() => Run(Now, days: 0));
        // No file matches g, and the error names that rule as prefix, ellipsis, extension.
        var missing = Assert.Throws<IOException>(() => Run(Now, rules: [new("f", ".bak"), new("g", ".bak")]));
        Assert.Contains("g….bak", missing.Message);
        File.WriteAllText(Path.Combine(Source, ".usbbackup.json"), "{}");
        Assert.Throws<IOException>(() => Backup.Run(Source, Target, 5, 3, Now, false, log.Add));
        foreach (var file in Directory.GetFiles(Source)) File.Delete(file);
        Assert.Throws<IOException>(() => Run(Now));
        Assert.Equal(["2026-12-15_100000_000"], Batches());
    }
}
