/*
 * Binds one editable rule to a grid row and shows its scan result.
 */
using System.ComponentModel;

internal sealed class RuleRow : INotifyPropertyChanged
{
    /// <summary>
    /// Called on every Prefix or Suffix edit; those setters raise no PropertyChanged.
    /// </summary>
    private readonly Action changed;
    private string prefix, suffix;
    public RuleRow(FileRule rule, Action changed)
    {
        this.changed = changed;
        prefix = rule.Prefix; suffix = rule.Suffix; Name = "—"; Date = "—";
    }
    public string Prefix { get => prefix; set { prefix = value; changed(); } }
    public string Suffix { get => suffix; set { suffix = value; changed(); } }
    public string Name { get; private set; }
    public string Date { get; private set; }
    public event PropertyChangedEventHandler? PropertyChanged;
    public void Show(FileMatch? match, bool scanned)
    {
        // Shows a dash before any scan, and a not-found message after one.
        Name = match?.File.Name ?? (scanned ? "未找到匹配文件" : "—");
        // The trailing tag tells whether the date came from the filename or from the modification
        // time.
        Date = match is null ? "—" : $"{match.Date:yyyy-MM-dd HH:mm}  {(match.FromName ? "名称" : "修改")}";
        PropertyChanged?.Invoke(this, new(nameof(Name)));
        PropertyChanged?.Invoke(this, new(nameof(Date)));
    }
}
