/*
 * Picks the best file for each rule in one folder, matching prefix and suffix without regard to
 * case. Scan validates the rules, walks the folder once, gives each file to at most one rule, and
 * keeps each rule's winner by Compare. RequireAll then demands a match for every rule.
 */
using System.Globalization;
using System.IO;
using System.Linq;
using System.Text.RegularExpressions;

internal static class FileSelection
{
    private static readonly Regex Timestamp = new(@"(?<![0-9])(?:[0-9]{4}-[0-9]{2}-[0-9]{2}(?: [0-9]{2}-[0-9]{2}-[0-9]{2})?|[0-9]{8}(?:_[0-9]{6})?|[0-9]{6}_[0-9]{6})(?![0-9])", RegexOptions.CultureInvariant);

    public static void Validate(FileRule[] rules)
    {
        var n = rules.Length;
        if (n < 1 || n > 1000) throw new ArgumentException("请设置 1 到 1000 条前缀规则。");
        var seen = new HashSet<string>(StringComparer.OrdinalIgnoreCase);
        foreach (var rule in rules)
        {
            var blank = rule is null || string.IsNullOrWhiteSpace(rule.Prefix) || rule.Suffix is null;
            if (blank || (rule!.Prefix + rule.Suffix).IndexOfAny(Path.GetInvalidFileNameChars()) >= 0)
                throw new ArgumentException("前缀不能为空，前后缀请直接填写文字，不要加路径或通配符。");

            // The NUL separator keeps pairs like A+BC and AB+C distinct.
            if (!seen.Add(rule.Prefix + '\0' + rule.Suffix))
                throw new ArgumentException("文件规则重复：" + rule.Prefix + "…" + rule.Suffix);
        }
    }

    public static FileMatch?[] Scan(DirectoryInfo directory, FileRule[] rules)
    {
        Validate(rules);
        var results = new FileMatch?[rules.Length];
        // Rules are tried longest prefix first, then longest suffix, so ABPDATA_x.bak goes to
        // ABPDATA_ rather than ABP_.
        var order = Enumerable.Range(0, rules.Length)
            .OrderByDescending(i => rules[i].Prefix.Length)
            .ThenByDescending(i => rules[i].Suffix.Length)
            .ToArray();

        foreach (var file in directory.EnumerateFiles())
        {
            if (file.Attributes.HasFlag(FileAttributes.ReparsePoint)) continue;

            foreach (var i in order)
            {
                var rule = rules[i];
                if (!file.Name.StartsWith(rule.Prefix, StringComparison.OrdinalIgnoreCase) ||
                    !file.Name.EndsWith(rule.Suffix, StringComparison.OrdinalIgnoreCase)) continue;

                // Only the text after the prefix is searched, so digits inside the prefix cannot
                // be read as a date.
                var named = ParseName(file.Name[rule.Prefix.Length..]);
                // If the name has no timestamp, or it fails to parse, the local last-write time is
                // used.
                var match = new FileMatch(file, named ?? file.LastWriteTime, named.HasValue);
                var current = results[i];
                if (current is null || Compare(match, current) > 0) results[i] = match;
                // Stops at the first matching rule, so each file counts toward one rule only.
                break;
            }
        }

        return results;
    }

    static DateTime? ParseName(string text)
    {
        var match = Timestamp.Match(text);
        if (!match.Success) return null;

        var stamp = match.Value;
        // Only the six-digit date-with-time form has 13 characters; adding the century lets it
        // parse as yyyyMMdd_HHmmss.
        if (stamp.Length == 13) stamp = "20" + stamp;
        return DateTime.TryParseExact(stamp, new[] { "yyyy-MM-dd HH-mm-ss", "yyyy-MM-dd", "yyyyMMdd_HHmmss", "yyyyMMdd" },
            CultureInfo.InvariantCulture, DateTimeStyles.None, out var value) ? value : null;
    }

    static int Compare(FileMatch a, FileMatch b)
    {
        // false sorts before true, so any name-derived date beats any modification date. Later
        // ties fall to UTC write time and then the name, so the pick does not depend on
        // enumeration order.
        var result = a.FromName.CompareTo(b.FromName);
        if (result == 0) result = a.Date.CompareTo(b.Date);
        if (result == 0) result = a.File.LastWriteTimeUtc.CompareTo(b.File.LastWriteTimeUtc);
        return result == 0 ? StringComparer.OrdinalIgnoreCase.Compare(a.File.Name, b.File.Name) : result;
    }

    public static FileInfo[] RequireAll(FileRule[] rules, FileMatch?[] results)
    {
        // Every empty rule is listed at once, in rule order.
        var missing = rules.Where((_, i) => results[i] is null).Select(r => r.Prefix + "…" + r.Suffix).ToArray();
        if (missing.Length != 0)
            throw new IOException("未找到：" + string.Join("、", missing) + "。未清理或复制，请检查源目录和规则。");
        return results.Select(m => m!.File).ToArray();
    }
}
