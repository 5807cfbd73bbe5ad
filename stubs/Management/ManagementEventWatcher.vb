' Stand-in for System.Management's WMI event watcher, a Windows host service that Mono does not
' implement. A folder stands for a removable drive's root: creating a folder under the watched
' directory announces it as an arriving drive, deleting it as a removed drive. The watched
' directory is USBBACKUP_DRIVES, or "drives" under the temp folder when that is not set.
Imports System.IO

Namespace System.Management

    Public Class WqlEventQuery
        Public Sub New(ByVal queryText As String)
        End Sub
    End Class

    Public Class ManagementBaseObject
        Private ReadOnly _values As New Dictionary(Of String, Object)

        Public Sub New(ByVal className As String)
            ClassPath = New ManagementPath With {.ClassName = className}
        End Sub

        Public ReadOnly Property ClassPath As ManagementPath

        Default Public Property Item(ByVal name As String) As Object
            Get
                Return _values(name)
            End Get
            Set(ByVal value As Object)
                _values(name) = value
            End Set
        End Property
    End Class

    Public Class ManagementPath
        Public Property ClassName As String
    End Class

    Public Class EventArrivedEventArgs
        Inherits EventArgs

        Public Sub New(ByVal newEvent As ManagementBaseObject)
            Me.NewEvent = newEvent
        End Sub

        Public ReadOnly Property NewEvent As ManagementBaseObject
    End Class

    Public Delegate Sub EventArrivedEventHandler(ByVal sender As Object, ByVal e As EventArrivedEventArgs)

    Public Class ManagementEventWatcher
        Private _folderWatcher As FileSystemWatcher

        Public Property Query As WqlEventQuery
        Public Event EventArrived As EventArrivedEventHandler

        Public Shared ReadOnly Property DrivesFolder As String
            Get
                Dim folder = Environment.GetEnvironmentVariable("USBBACKUP_DRIVES")
                If String.IsNullOrEmpty(folder) Then folder = Path.Combine(Path.GetTempPath(), "drives")
                Return folder
            End Get
        End Property

        Public Sub Start()
            Directory.CreateDirectory(DrivesFolder)
            _folderWatcher = New FileSystemWatcher(DrivesFolder)
            AddHandler _folderWatcher.Created, Sub(s, e) Announce("__InstanceCreationEvent", e.FullPath)
            AddHandler _folderWatcher.Deleted, Sub(s, e) Announce("__InstanceDeletionEvent", e.FullPath)
            _folderWatcher.EnableRaisingEvents = True
        End Sub

        Public Sub [Stop]()
            If _folderWatcher IsNot Nothing Then _folderWatcher.Dispose()
        End Sub

        ''' <summary>Raises a WMI-shaped event whose TargetInstance is a removable logical disk (DriveType 2).</summary>
        Private Sub Announce(ByVal className As String, ByVal root As String)
            Dim disk As New ManagementBaseObject("Win32_LogicalDisk")
            disk("DeviceID") = root
            disk("DriveType") = "2"
            Dim instanceEvent As New ManagementBaseObject(className)
            instanceEvent("TargetInstance") = disk
            RaiseEvent EventArrived(Me, New EventArrivedEventArgs(instanceEvent))
        End Sub
    End Class

End Namespace
