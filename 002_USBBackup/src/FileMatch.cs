/*
 * Holds one matched file, its chosen date, and whether the filename supplied that date.
 */
using System.IO;

internal sealed record FileMatch(FileInfo File, DateTime Date, bool FromName);
