/*
 * Picks the source files and holds each open for shared reading until the run ends, so no other
 * process can write to them in the meantime. Then expires old batch folders, and stops early if
 * the newest same-day batch for this source hashes equal on both sides. Otherwise WriteBatch
 * copies into a temporary folder, verifies each copy by reading it back, writes the manifest last
 * and renames the folder into place. ReadManifest decides both reuse and deletion, and one Meter
 * reports both passes of each phase.
 */
using System.Security.Cryptography;

internal static partial class Backup
{
    private sealed record Manifest(string Batch, string Source, Dictionary<string, string> Hashes);

    public static void Run(string source, string target, int count, int days, DateTime now,
        bool preview, Action<string> log, FileRule[]? rules = null, Action<FileMatch[]>? report = null,
        Action<double, string>? progress = null)
    {
        if (count is < 1 or > 1000 || days is < 1 or > 36500)
            throw new ArgumentException("FileCount 应为 1～1000，RetentionDays 应为 1～36500。");

        DirectoryInfo directory = new(source);
        FileInfo[] files;
        // Without rules, only top-level non-link files count, newest write time first, with ties
        // broken by case-insensitive name.
        if (rules is null)
            files = directory.EnumerateFiles().Where(
                file => !file.Attributes.HasFlag(FileAttributes.ReparsePoint))
                .OrderByDescending(file => file.LastWriteTimeUtc).ThenBy(
                    file => file.Name, StringComparer.OrdinalIgnoreCase).Take(count).ToArray();
        else
        {
            FileMatch[] matches = FileSelection.Scan(directory, rules);
            report?.Invoke(matches);
            files = FileSelection.RequireAll(rules, matches);
        }
        // Throwing before the scan means old batches are never pruned when nothing new can be
        // backed up.
        if (files.Length == 0)
            throw new IOException("源目录没有可备份的文件，未执行清理。");
        // A source file with this name would collide with the manifest written into the same batch
        // folder.
        if (files.Any(file => file.Name.Equals(Marker, StringComparison.OrdinalIgnoreCase)))
            throw new IOException("源文件名与备份清单 .usbbackup.json 冲突。");

        string batch = now.ToString(Stamp, System.Globalization.CultureInfo.InvariantCulture);
        DirectoryInfo backups = new(target);
        if (backups.Exists && IsLink(backups))
            throw new IOException("目标备份目录是链接，拒绝操作。");
        // Cutoff is the oldest kept day: with days=1 only today's batches are kept, and with
        // days=7 today and the six days before.
        DateTime cutoff = now.Date.AddDays(1 - days);
        List<DirectoryInfo> sameDay = [];
        List<FileStream> streams = [];
        try
        {
            foreach (FileInfo file in files)
            {
                // The entries in streams stay index-aligned with files, which Identical and
                // WriteBatch rely on.
                streams.Add(File.Open(file.FullName, FileMode.Open, FileAccess.Read, FileShare.Read));
                log($"选中：{file.Name}（{file.Length:N0} 字节）");
            }
            if (backups.Exists)
                foreach (DirectoryInfo existing in backups.GetDirectories())
                {
                    // Only non-link subfolders whose names parse exactly under Stamp are treated
                    // as batches, so .partial- folders and anything else are left alone.
                    if (!IsLink(existing) &&
                        DateTime.TryParseExact(existing.Name, Stamp,
                            System.Globalization.CultureInfo.InvariantCulture,
                            System.Globalization.DateTimeStyles.None, out DateTime createdAt))
                    {
                        if (createdAt.Date < cutoff)
                            RemoveBatch(existing, directory.FullName, preview, log);
                        else if (createdAt.Date == now.Date) sameDay.Add(existing);
                    }
                }

            // Doubled because every byte is read twice, either source then USB copy or copy then
            // read-back; 100 MiB of sources makes the meter run to 200 MiB.
            long total = streams.Sum(stream => stream.Length) * 2;
            // Takes the newest same-day batch, by stamp order, that has a valid manifest for this
            // source.
            DirectoryInfo? today = sameDay.OrderByDescending(d => d.Name, StringComparer.Ordinal)
                .FirstOrDefault(d => ReadManifest(d, directory.FullName, log) is not null);
            // On a match, the return still runs the finally block, but other same-day batches are
            // kept.
            if (today is not null && Identical(today, directory.FullName, files, streams, new Meter(total, progress), log))
            {
                log($"今天已备份最新的 {files.Length} 个文件，校验一致，跳过复制：{today.Name}");
                return;
            }

            if (!preview)
            {
                if (Directory.Exists(Path.Combine(target, batch)))
                    throw new IOException("备份批次重名，请稍后重试。");
                backups.Create();
                // Checked again after Create because the folder may not have existed at the first
                // check.
                if (IsLink(backups)) throw new IOException("备份目录不能是链接。");
                WriteBatch(target, batch, directory.FullName, files, streams, log, new Meter(total, progress));
            }
        }
        finally
        {
            foreach (FileStream stream in streams) stream.Dispose();
        }

        // The list was built before writing, so the new batch is never in it; in preview,
        // RemoveBatch only logs.
        foreach (DirectoryInfo old in sameDay) RemoveBatch(old, directory.FullName, preview, log);
        log(preview
            ? $"预览：将备份 {files.Length} 个文件到 {batch}，成功后弹出。"
            : $"备份完成：{batch}，共 {files.Length} 个文件。");
    }


    // 写入并共同校验整个批次
    private static void WriteBatch(string target, string batch, string source,
        FileInfo[] files, List<FileStream> streams, Action<string> log, Meter meter)
    {
        // Its name never parses as a stamp, so Run's scan skips it.
        string temporary = Path.Combine(target, $".partial-{Guid.NewGuid():N}");
        Directory.CreateDirectory(temporary);
        List<string> created = [];
        Dictionary<string, string> hashes = [];
        try
        {
            byte[] buffer = new byte[1 << 20];
            for (int index = 0; index < files.Length; index++)
            {
                FileInfo file = files[index];
                log($"复制并校验 [{index + 1}/{files.Length}]：{file.Name}");
                string destination = Path.Combine(temporary, file.Name);
                // Identical may already have read this stream to its end.
                streams[index].Position = 0;
                meter.Add("复制", 0);
                using IncrementalHash hash = IncrementalHash.CreateHash(HashAlgorithmName.SHA256);
                // The path is recorded only after CreateNew succeeds, so the cleanup deletes only
                // files this call created.
                using (FileStream output = CreateNew(destination, created))
                {
                    int read;
                    while ((read = streams[index].Read(buffer)) != 0)
                    {
                        hash.AppendData(buffer, 0, read);
                        output.Write(buffer, 0, read);
                        meter.Add("复制", read);
                    }
                    output.Flush(flushToDisk: true);
                }
                // The hash comes from the bytes streamed out of the source and is checked against
                // a separate read of the written copy.
                string original = Convert.ToHexString(hash.GetHashAndReset());
                using (FileStream verify = File.OpenRead(destination))
                    if (Digest(verify, meter, "回读校验", buffer) != original)
                        throw new IOException("校验失败：" + file.Name);
                File.SetLastWriteTimeUtc(destination, file.LastWriteTimeUtc);
                hashes.Add(file.Name, original);
            }

            // Written only after every file is verified, so a manifest marks a complete batch.
            using (FileStream manifest = CreateNew(Path.Combine(temporary, Marker), created))
            {
                System.Text.Json.JsonSerializer.Serialize(
                    manifest, new Manifest(batch, source, hashes));
                manifest.Flush(flushToDisk: true);
            }
            // The final name appears only through this rename, once everything is on disk.
            Directory.Move(temporary, Path.Combine(target, batch));
        }
        catch
        {
            try
            {
                foreach (string path in created) File.Delete(path);
                Directory.Delete(temporary);
            }
            catch (Exception cleanup) { log($"临时目录未清理：{temporary}（{cleanup.Message}）"); }
            throw;
        }
    }

    //读取、进度与相同性
    private static FileStream CreateNew(string path, List<string> created)
    {
        FileStream stream = File.Open(path, FileMode.CreateNew, FileAccess.Write, FileShare.None);
        created.Add(path);
        return stream;
    }

    private static bool IsLink(FileSystemInfo entry)
        => (entry.Attributes & FileAttributes.ReparsePoint) != 0;

    private static string Digest(string path)
    {
        using FileStream stream = File.OpenRead(path);
        return Convert.ToHexString(System.Security.Cryptography.SHA256.HashData(stream));
    }

    /// <summary>
    /// Hashes from the stream's current position to its end and reports each chunk under the given
    /// stage.
    /// </summary>
    private static string Digest(Stream stream, Meter meter, string stage, byte[] buffer)
    {
        using IncrementalHash hash = IncrementalHash.CreateHash(HashAlgorithmName.SHA256);
        meter.Add(stage, 0);
        int read;
        while ((read = stream.Read(buffer)) > 0)
        {
            hash.AppendData(buffer, 0, read);
            meter.Add(stage, read);
        }
        return Convert.ToHexString(hash.GetHashAndReset());
    }

    private static bool Identical(DirectoryInfo dir, string source, FileInfo[] files, List<FileStream> streams,
        Meter meter, Action<string> log)
    {
        Manifest? manifest = ReadManifest(dir, source, log);
        // The manifest must list exactly the selected names before any hashing starts.
        if (manifest is null || manifest.Hashes.Count != files.Length ||
            files.Any(source => !manifest.Hashes.ContainsKey(source.Name))) return false;
        byte[] buffer = new byte[1 << 20];
        for (int index = 0; index < files.Length; index++)
        {
            string name = files[index].Name;
            FileInfo backup = new(Path.Combine(dir.FullName, name));
            // A missing, linked or differently sized copy fails without being read.
            if (!backup.Exists || IsLink(backup) || backup.Length != streams[index].Length) return false;
            log($"核对今日备份 [{index + 1}/{files.Length}]：{name}");
            string expected = manifest.Hashes[name];
            // Both sides must match the manifest hash, so a changed source or a damaged copy
            // forces a fresh batch.
            if (Digest(streams[index], meter, "核对源文件", buffer) != expected) return false;
            using FileStream stream = backup.OpenRead();
            if (Digest(stream, meter, "核对 U 盘", buffer) != expected) return false;
        }
        return true;
    }

    private sealed class Meter(long total, Action<double, string>? display)
    {
        private long done, last;
        private readonly System.Diagnostics.Stopwatch clock = System.Diagnostics.Stopwatch.StartNew();
        private double elapsed;
        private string phase = "";

        public void Add(string stage, int bytes)
        {
            if (display is null) return;
            double now = clock.Elapsed.TotalSeconds;
            // A new stage restarts the speed window but keeps done, so the fraction spans all
            // stages.
            if (stage != phase) { phase = stage; last = done; elapsed = now; }
            done += bytes;
            double window = now - elapsed;
            // Throttles updates to about two per second, except for zero-byte calls and the final
            // chunk.
            if (bytes != 0 && window < .5 && done < total) return;
            double fraction = total == 0 ? 1 : done / (double)total;
            string speed = window < .05 ? "测速中"
                : $"{(done - last) / window / 1048576:N1} MiB/s";
            // Uses the average rate since the meter started: 50 MiB done of 200 after 10 s gives
            // 150×10/50 = 30 s, shown as 00:00:30.
            double remaining = done == 0 ? 0 : (total - done) * now / done;
            string eta = fraction >= 1 ? "完成"
                : now < .5 || done == 0 ? "正在估算"
                : $"预计还需 {(int)(remaining / 3600):00}:{(int)(remaining / 60) % 60:00}:{(int)remaining % 60:00}";
            display(fraction, $"{stage}  {fraction:P1}   ·   {speed}   ·   {eta}");
            last = done;
            elapsed = now;
        }
    }

    private static Manifest? ReadManifest(DirectoryInfo dir, string source, Action<string> log)
    {
        FileInfo marker = new(Path.Combine(dir.FullName, Marker));
        if (!marker.Exists || IsLink(marker) || marker.Length > 2_000_000) return null;
        Manifest? manifest;
        // Only malformed JSON is caught; read errors propagate.
        try { manifest = System.Text.Json.JsonSerializer.Deserialize<Manifest>(File.ReadAllText(marker.FullName)); }
        catch (System.Text.Json.JsonException) { log("保留清单损坏的目录：" + dir.Name); return null; }
        // The manifest must name its own folder and the same source path, compared
        // case-insensitively, or the batch is neither reused nor deleted.
        return manifest?.Batch != dir.Name || manifest.Hashes is null ||
            !string.Equals(source, manifest.Source, StringComparison.OrdinalIgnoreCase) ? null : manifest;
    }

    private static void RemoveBatch(DirectoryInfo dir, string source, bool preview, Action<string> log)
    {
        Manifest? manifest = ReadManifest(dir, source, log);
        if (manifest is null) return;
        FileInfo marker = new(Path.Combine(dir.FullName, Marker));
        FileSystemInfo[] entries = dir.GetFileSystemInfos().Where(f => f.Name != Marker).ToArray();
        // Counts must agree, and every entry must be a non-link file listed with a matching hash;
        // any extra, missing or altered file keeps the whole batch.
        if (entries.Length != manifest.Hashes.Count || entries.Any(f =>
            f is not FileInfo || IsLink(f) || !manifest.Hashes.TryGetValue(f.Name, out string? expected) ||
            Digest(f.FullName) != expected))
        {
            log("目录内容有变动，已保留：" + dir.Name);
            return;
        }
        // Preview still runs the full check, so its log names only batches that would really be
        // removed.
        if (preview) { log("预览：将清理 " + dir.Name); return; }
        // Deletes files first, then the manifest, then the folder, which a non-recursive Delete
        // removes only once it is empty.
        foreach (FileSystemInfo entry in entries) entry.Delete();
        marker.Delete();
        dir.Delete();
        log("已清理：" + dir.Name);
    }
}
