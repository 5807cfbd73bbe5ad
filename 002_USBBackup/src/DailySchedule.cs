/*
 * The daily time, written as HH:mm, at which the service brings a scheduled stick online for its
 * backup. Parse checks the text that the window saves as OnlineTime; Next gives the next run.
 */
using System.Globalization;

internal sealed record DailySchedule(TimeSpan Time)
{
    public static DailySchedule Parse(string text) =>
        TimeSpan.TryParseExact(text.Trim(), [@"h\:mm", @"hh\:mm"], CultureInfo.InvariantCulture, out var time) && time < TimeSpan.FromDays(1)
            ? new(time)
            : throw new FormatException("联机时间请填写 00:00 到 23:59，例如 03:00。");

    /// <summary>The first run strictly after now: today's time if it is still ahead, else tomorrow's.</summary>
    public DateTime Next(DateTime now) => now.Date + Time > now ? now.Date + Time : now.Date.AddDays(1) + Time;
}
