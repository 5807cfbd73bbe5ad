''' <summary>
''' Holds shared, process-wide state in Shared fields that any code can read or overwrite without an
''' instance. The only shown reader is UsbGridBuilder, which uses slots of CellColors (21 slots, 0
''' to 20) and CellFonts (16 slots, 0 to 15). These slots start empty, so they must be filled before
''' the grid is built for its styling to take effect.
''' </summary>
Public Class GridTheme

    ''--------------- Global Variables --------------------
    Public Shared BackupSourcePath As String
    Public Shared BackupTargetPath As String
    Public Shared LastBackupTime As DateTime
    Public Shared SelectedItem As Object
    Public Shared StatusMessage As String
    Public Shared RetryCount As Int32
    Public Shared ProcessedCount As Int32
    Public Shared TotalCount As Int32
    Public Shared ErrorCount As Int32
    Public Shared FileCount As Int32
    Public Shared MaxRetries As Int32
    Public Shared CurrentTag As Object
    Public Shared PendingValue As Object
    Public Shared SelectedIndex As Int32
    Public Shared SourceFiles As System.Collections.ArrayList
    Public Shared LogEntries As New ArrayList
    Public Shared TargetFiles As ArrayList
    Public Shared Progress As Int32
    Public Shared IsRunning As Boolean
    Public Shared CellFonts(15) As System.Drawing.Font
    Public Shared CellColors(20) As System.Drawing.Color
    Public Shared SkippedFiles As New ArrayList
    Public Shared FailedFiles As New ArrayList

End Class
