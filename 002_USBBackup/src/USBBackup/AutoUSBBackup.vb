' Keeps 20 backup slots and one target row in step between the Windows registry and the rTips
' grid. ResetGrid must run first to build 21 rows, because LoadSettings writes to rows 0–20 by
' index. LoadSettings writes registry defaults on first run, reads each slot into parallel
' ArrayLists, copies them into the grid, and sets the form's window state once. BuildFolderList
' builds _folderPaths from user folders and from drive paths found by ScanUsbDevices, then pads it
' to 20 entries for ShowFolders. LayoutTextBoxes and PositionButtons place controls relative to
' the grid.
Imports System.Security.Principal

Namespace USBBackup
Partial Public Class AutoUSBBackup
    Inherits Form

    ''' <summary>
    ''' Restored to the form by LoadSettings only on its first call, and only when auto-start is
    ''' off.
    ''' </summary>
    Private SavedWidth As Integer
    Private SavedHeight As Integer
    ''' <summary>
    ''' Used by ResetGrid to rebuild the grid's columns and DataSource when the current table is
    ''' missing or has the wrong name.
    ''' </summary>
    Private _gridBuilder As UsbGridBuilder
    ''' <summary>
    ''' This list and the two below it are parallel, indexed by slot 0–19, and refilled together by
    ''' LoadSettings.
    ''' </summary>
    Private _enabledValues As ArrayList
    Private _rowPaths As ArrayList
    Private _rowSizes As ArrayList

    Private _backupEnabled As Boolean
    Private _runOnStartup As Boolean
    Private _autoStartEnabled As Boolean
    Private _firstRun As Boolean
    Private _targetPath As String

    ''' <summary>
    ''' Filled by BuildFolderList and padded to at least 20 entries, so ShowFolders writes the whole
    ''' slot range.
    ''' </summary>
    Private _folderPaths As ArrayList
    ''' <summary>
    ''' Holds the strings built by AddDeviceId, and is emptied when any step of ScanUsbDevices
    ''' throws.
    ''' </summary>
    Private _deviceIds As ArrayList

    Private _lastRunDates As ArrayList
    ''' <summary>
    ''' Lets the window-state setup at the end of LoadSettings run only once, even though
    ''' LoadSettings can be called again.
    ''' </summary>
    Private _initialized As Boolean
    ''' <summary>
    ''' Set by LoadSettings when one of rows 5–7 is enabled and its path contains a given substring.
    ''' </summary>
    Private _hasFlaggedSlot As Boolean

    Private Sub LayoutTextBoxes()
        For Each myctrls As Control In Controls
            ' Picks each RichTextBox whose name has a marker string as its third-from-last
            ' character; the last two characters give its stacking position.
            If TypeOf (myctrls) Is RichTextBox And myctrls.Name.Substring(myctrls.Name.Length - 3, 1) = StringTable.bz(769364102) Then
                ' The two-character suffix is converted implicitly to Integer, so a name ending in
                ' "07" gives index 7.
                Dim index As Integer = myctrls.Name.Substring(myctrls.Name.Length - 2)
                myctrls.Height = cbStartWindows.Height - 1
                myctrls.Location = ComputeBoxLocation(index, myctrls.Name)
                myctrls.BackColor = GridTheme.CellColors(10)
                myctrls.Font = GridTheme.CellFonts(0)
                myctrls.Width = rTips.Width
            End If
        Next
        ' The report panel takes half the right panel's height and sits at the top of the right
        ' panel, aligned with its label.
        pnlReport.Height = pnlRight.Height / 2
        pnlReport.Width = cbStartWindows.Width
        pnlReport.Left = lblReport.Left
        pnlReport.Top = pnlRight.Top
    End Sub

    Private Function ComputeBoxLocation(ByVal index As Integer, ByVal boxName As String) As Point
        Dim boxX As Integer = rTips.Left
        ' Each box sits half a check-box height below the previous one. For example, a height of
        ' 20 and index 4 gives grid bottom + 2 + 40.
        Dim boxY As Double = rTips.Bottom + 2 + (cbStartWindows.Height * index / 2)
        Return New Point(boxX, boxY)
    End Function

    Private Sub PositionButtons()
        ' Add sits flush right under the nav list, and Remove sits directly to its left but stays
        ' hidden here.
        btnItemAdd.Top = pnlCtrlNavList.Bottom
        btnItemAdd.Left = pnlCtrlNavList.Right - btnItemAdd.Width
        btnItemAdd.Show()

        btnItemRemove.Top = pnlCtrlNavList.Bottom
        btnItemRemove.Left = pnlCtrlNavList.Right - btnItemRemove.Width - btnItemAdd.Width
        btnItemRemove.Hide()
    End Sub

    Private Sub ResetGrid()
        ' The grid is rebuilt when it has no table or the table has another name, so dt is always
        ' a usable table below.
        Dim dt As DataTable = rTips.DataSource

        If dt Is Nothing Then
            rTips.Columns.Clear()
            _gridBuilder.BuildUsbGrid()
            dt = rTips.DataSource
        ElseIf Not dt.TableName = StringTable.bz(769364968) Then
            rTips.Columns.Clear()
            _gridBuilder.BuildUsbGrid()
            dt = rTips.DataSource
        End If

        dt.Rows.Clear()

        For ii As Integer = 0 To 20
            Dim newRow As DataRow
            newRow = dt.NewRow
            ' Rows 0–19 are numbered slots 1–20 and start disabled (0). Row 20 is the target row,
            ' marked -1, the same value LoadSettings uses when backup is on.
            If ii < 20 Then
                newRow.Item(StringTable.bz(769364981)) = ii + 1
                newRow.Item(StringTable.bz(769364865)) = 0
                newRow.Item(StringTable.bz(769364877)) = StringTable.bz(769364896)
            Else
                newRow.Item(StringTable.bz(769364981)) = StringTable.bz(769364102)
                newRow.Item(StringTable.bz(769364865)) = -1
                newRow.Item(StringTable.bz(769364877)) = StringTable.bz(769364910)
            End If
            newRow.Item(StringTable.bz(769364918)) = String.Empty
            ' Rows 0–7 and row 20 each get their own label, while rows 8–19 share one label.
            If ii = 0 Then
                newRow.Item(StringTable.bz(769364807)) = StringTable.bz(769364820)
            ElseIf ii = 1 Then
                newRow.Item(StringTable.bz(769364807)) = StringTable.bz(769364836)
            ElseIf ii = 2 Then
                newRow.Item(StringTable.bz(769364807)) = StringTable.bz(769364855)
            ElseIf ii = 3 Then
                newRow.Item(StringTable.bz(769364807)) = StringTable.bz(769364743)
            ElseIf ii = 4 Then
                newRow.Item(StringTable.bz(769364807)) = StringTable.bz(769364752)
            ElseIf ii = 5 Then
                newRow.Item(StringTable.bz(769364807)) = StringTable.bz(769364770)
            ElseIf ii = 6 Then
                newRow.Item(StringTable.bz(769364807)) = StringTable.bz(769364781)
            ElseIf ii = 7 Then
                newRow.Item(StringTable.bz(769364807)) = StringTable.bz(769364796)
            ElseIf ii = 20 Then
                newRow.Item(StringTable.bz(769364807)) = StringTable.bz(769364687)
            Else
                newRow.Item(StringTable.bz(769364807)) = StringTable.bz(769364701)
            End If
            newRow.Item(StringTable.bz(769364718)) = StringTable.bz(769364910)
            newRow.Item(StringTable.bz(769364611)) = False
            newRow.Item(StringTable.bz(769364630)) = StringTable.bz(769364910)
            newRow.Item(StringTable.bz(769364655)) = StringTable.bz(769364910)
            newRow.Item(StringTable.bz(769364550)) = StringTable.bz(769364567)
            dt.Rows.Add(newRow)
        Next

        ' Rows 0–7 are shaded and their path cells are read-only. These match the leading entries
        ' of BuildFolderList: five fixed folders plus up to three drive paths.
        For ii As Integer = 0 To 7
            rTips.Rows(ii).DefaultCellStyle.BackColor = GridTheme.CellColors(8)
            rTips.Rows(ii).Cells(StringTable.bz(769364918)).ReadOnly = True
            rTips.Rows(ii).Cells(StringTable.bz(769364550)).Value = StringTable.bz(769364910)
        Next
        ' In the target row, the size and enabled cells are locked; LoadSettings drives its
        ' enabled value from _backupEnabled.
        rTips.Rows(20).DefaultCellStyle.BackColor = GridTheme.CellColors(14)
        rTips.Rows(20).Cells(StringTable.bz(769364550)).Value = StringTable.bz(769364910)
        rTips.Rows(20).Cells(StringTable.bz(769364877)).ReadOnly = True
        rTips.Rows(20).Cells(StringTable.bz(769364865)).ReadOnly = True

        rTips.ClearSelection()
        rTips.ReadOnly = False
        rTips.AllowUserToAddRows = False
        rTips.ScrollBars = ScrollBars.None

    End Sub

    Private Sub LoadSettings()

        ' A missing value marks a first run. Defaults are written before anything is read, so the
        ' reads below find values for the global key and all 20 slot subkeys.
        If My.Computer.Registry.GetValue(StringTable.bz(769364575), StringTable.bz(769364489), Nothing) Is Nothing Then
            _firstRun = True

            My.Computer.Registry.CurrentUser.CreateSubKey(StringTable.bz(769364504)).Close()
            My.Computer.Registry.SetValue(StringTable.bz(769366635), StringTable.bz(769364529), StringTable.bz(769364543))
            My.Computer.Registry.SetValue(StringTable.bz(769366635), StringTable.bz(769365422), StringTable.bz(769364910))
            My.Computer.Registry.SetValue(StringTable.bz(769366635), StringTable.bz(769365432), True)
            My.Computer.Registry.SetValue(StringTable.bz(769366635), StringTable.bz(769365321), False)
            My.Computer.Registry.SetValue(StringTable.bz(769366635), StringTable.bz(769365339), False)
            My.Computer.Registry.SetValue(StringTable.bz(769366635), StringTable.bz(769366550), False)
            ' Each slot i gets a subkey named by appending i. It starts disabled, with the default
            ' path, a blank last-run value, a True flag and size 10.
            For i As Integer = 0 To 19
                My.Computer.Registry.CurrentUser.CreateSubKey(StringTable.bz(769365354) & i).Close()

                My.Computer.Registry.SetValue(StringTable.bz(769365248) & i, StringTable.bz(769365292), False)

                If i < 20 Then
                    My.Computer.Registry.SetValue(StringTable.bz(769365248) & i, StringTable.bz(769364489), StringTable.bz(769365306))
                Else
                    My.Computer.Registry.SetValue(StringTable.bz(769365248) & i, StringTable.bz(769364489), CStr(i))
                End If

                My.Computer.Registry.SetValue(StringTable.bz(769365248) & i, StringTable.bz(769365188), StringTable.bz(769364910))
                My.Computer.Registry.SetValue(StringTable.bz(769365248) & i, StringTable.bz(769365207), True)
                My.Computer.Registry.SetValue(StringTable.bz(769365248) & i, StringTable.bz(769364877), 10)

            Next
        End If

        ' Creates a fixed directory when it does not exist, on every call and not only on a first
        ' run.
        If Not My.Computer.FileSystem.DirectoryExists(StringTable.bz(769365216)) Then
            My.Computer.FileSystem.CreateDirectory(StringTable.bz(769365216))
        End If

        'Load global settings

        _enabledValues.Clear()
        _rowPaths.Clear()
        _lastRunDates.Clear()
        _rowSizes.Clear()
        ' Registry.GetValue returns Nothing for a missing value, so each list still gets exactly
        ' 20 entries and the indexing below stays valid.
        For i As Integer = 0 To 19
            _enabledValues.Add(My.Computer.Registry.GetValue(StringTable.bz(769365248) & i, StringTable.bz(769365292), Nothing))
            _rowPaths.Add(My.Computer.Registry.GetValue(StringTable.bz(769365248) & i, StringTable.bz(769364489), Nothing))
            _lastRunDates.Add(My.Computer.Registry.GetValue(StringTable.bz(769365248) & i, StringTable.bz(769365188), Nothing))
            _rowSizes.Add(My.Computer.Registry.GetValue(StringTable.bz(769365248) & i, StringTable.bz(769364877), Nothing))
        Next

        _targetPath = My.Computer.Registry.GetValue(StringTable.bz(769366635), StringTable.bz(769364529), Nothing)
        ' The implicit conversion turns a missing (Nothing) value into False for these Boolean
        ' fields.
        _backupEnabled = My.Computer.Registry.GetValue(StringTable.bz(769366635), StringTable.bz(769365432), Nothing)
        _runOnStartup = My.Computer.Registry.GetValue(StringTable.bz(769366635), StringTable.bz(769365321), Nothing)
        _autoStartEnabled = My.Computer.Registry.GetValue(StringTable.bz(769366635), StringTable.bz(769365339), Nothing)

        'Check registry run key
        If My.Computer.Registry.GetValue(StringTable.bz(769365236), Application.ProductName, Nothing) Is Nothing Then
            ' The stored startup flag read above is overridden: only the presence of a run-key
            ' value named after Application.ProductName decides it.
            _runOnStartup = False
        Else
            _runOnStartup = True
        End If

        ' Called both before and after the grid is filled.
        ValidateBackupPaths()

        ' The target row's enabled cell mirrors _backupEnabled with the same -1/0 values ResetGrid
        ' uses.
        If _backupEnabled Then
            cbStartWindows.Text = StringTable.bz(769365182)
            rTips.Rows(20).Cells(StringTable.bz(769364865)).Value = -1
        Else
            cbStartWindows.Text = StringTable.bz(769365083)
            rTips.Rows(20).Cells(StringTable.bz(769364865)).Value = 0
        End If

        If _runOnStartup Then
            btnUninstall.Text = StringTable.bz(769365109)
        Else
            btnUninstall.Text = StringTable.bz(769365015)
        End If

        _hasFlaggedSlot = False
        ' Copies each slot into its grid row. Last-run values pass through FormatDate, so
        ' non-dates appear unchanged.
        For i As Integer = 0 To 19
            rTips.Rows(i).Cells(StringTable.bz(769364865)).Value = _enabledValues(i)
            rTips.Rows(i).Cells(StringTable.bz(769364918)).Value = _rowPaths(i)
            rTips.Rows(i).Cells(StringTable.bz(769364718)).Value = FormatDate(_lastRunDates(i))
            rTips.Rows(i).Cells(StringTable.bz(769364877)).Value = _rowSizes(i)
            ' Only rows 5, 6 and 7 are checked. For example, if row 6 is enabled and its path
            ' contains the marker, _hasFlaggedSlot becomes True.
            If i > 4 And i < 8 Then
                If _rowPaths(i).ToString().Contains(StringTable.bz(769365046)) And _enabledValues(i) = True Then
                    _hasFlaggedSlot = True
                End If
            End If
        Next

        rTips.Rows(20).Cells(StringTable.bz(769364918)).Value = _targetPath
        rTips.Rows(20).Cells(StringTable.bz(769364718)).Value = FormatDate(My.Computer.Registry.GetValue(StringTable.bz(769366635), StringTable.bz(769365422), Nothing))

        ' Rows 8–19 are reset to the base color each time. A row turns red when it is disabled and
        ' its path lacks a given prefix, so a disabled row 10 with any other path is highlighted.
        For i As Integer = 8 To 19
            rTips.Rows(i).Cells(StringTable.bz(769364865)).Style.BackColor = GridTheme.CellColors(0)
            If rTips.Rows(i).Cells(StringTable.bz(769364865)).Value = False And Not rTips.Rows(i).Cells(StringTable.bz(769364918)).Value.ToString.StartsWith(StringTable.bz(769365966)) Then
                rTips.Rows(i).Cells(StringTable.bz(769364865)).Style.BackColor = Color.Red
            ElseIf rTips.Rows(i).Cells(StringTable.bz(769364865)).Value = True Then
            End If
        Next

        rTips.ClearSelection()
        rTips.ReadOnly = False
        rTips.AllowUserToAddRows = False
        rTips.ScrollBars = ScrollBars.None

        ValidateBackupPaths()

        ' Runs on the first call only: the form starts minimized when auto-start is enabled,
        ' otherwise it opens at SavedWidth by SavedHeight.
        If Not _initialized Then
            _initialized = True
            If _autoStartEnabled Then
                Me.WindowState = FormWindowState.Minimized
                btnMinimize.Text = StringTable.bz(769365972)
            Else
                Me.WindowState = FormWindowState.Normal
                Me.Width = SavedWidth
                Me.Height = SavedHeight
                btnMinimize.Text = StringTable.bz(769366001)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Returns the input unchanged when it is not a date, so blank or Nothing last-run values pass
    ''' straight through.
    ''' </summary>
    Private Function FormatDate(ByVal value As String) As String
        If IsDate(value) Then
            Dim lastDate = CType(value, Date)
            ' Shows only the time when DateDiff reports under one day and the weekday matches
            ' today's. A value from 23:00 yesterday read at 08:00 has a different weekday, so it
            ' shows as a date.
            If DateDiff(DateInterval.Day, lastDate, Now, vbSunday, FirstWeekOfYear.Jan1) < 1 And Now.DayOfWeek = lastDate.DayOfWeek Then
                Return lastDate.ToLongTimeString()
            Else
                Return lastDate.ToShortDateString()
            End If
        End If
        Return value
    End Function

    ''' <summary>
    ''' Each of the five fixed entries falls back to the default-path string when the folder is
    ''' missing or the lookup throws. This keeps positions fixed: Documents, Pictures, Music, Music
    ''' plus a suffix, and Desktop.
    ''' </summary>
    Private Sub BuildFolderList()
        _folderPaths.Clear()
        Try
            If My.Computer.FileSystem.DirectoryExists(My.Computer.FileSystem.SpecialDirectories.MyDocuments) Then
                _folderPaths.Add(My.Computer.FileSystem.SpecialDirectories.MyDocuments)
            Else
                _folderPaths.Add(StringTable.bz(769365306))
            End If
        Catch ex As Exception
            _folderPaths.Add(StringTable.bz(769365306))
        End Try

        Try
            If My.Computer.FileSystem.DirectoryExists(My.Computer.FileSystem.SpecialDirectories.MyPictures) Then
                _folderPaths.Add(My.Computer.FileSystem.SpecialDirectories.MyPictures)
            Else
                _folderPaths.Add(StringTable.bz(769365306))
            End If
        Catch ex As Exception
            _folderPaths.Add(StringTable.bz(769365306))
        End Try

        Try
            If My.Computer.FileSystem.DirectoryExists(My.Computer.FileSystem.SpecialDirectories.MyMusic) Then
                _folderPaths.Add(My.Computer.FileSystem.SpecialDirectories.MyMusic)
            Else
                _folderPaths.Add(StringTable.bz(769365306))
            End If
        Catch ex As Exception
            _folderPaths.Add(StringTable.bz(769365306))
        End Try

        Try
            If My.Computer.FileSystem.DirectoryExists(My.Computer.FileSystem.SpecialDirectories.MyMusic) Then
                ' This entry appends a suffix to the Music path, but only the Music folder itself
                ' is checked for existence.
                _folderPaths.Add(My.Computer.FileSystem.SpecialDirectories.MyMusic & StringTable.bz(769365907))
            Else
                _folderPaths.Add(StringTable.bz(769365306))
            End If
        Catch ex As Exception
            _folderPaths.Add(StringTable.bz(769365306))
        End Try

        Try
            If My.Computer.FileSystem.DirectoryExists(My.Computer.FileSystem.SpecialDirectories.Desktop) Then
                _folderPaths.Add(My.Computer.FileSystem.SpecialDirectories.Desktop)
            Else
                _folderPaths.Add(StringTable.bz(769365306))
            End If
        Catch ex As Exception
            _folderPaths.Add(StringTable.bz(769365306))
        End Try

        'Build a list of unique retrieved pathnames

        ScanUsbDevices()
        ' Each device string is reduced with Path.GetDirectoryName before duplicates are removed.
        Dim drivePaths = New ArrayList
        If Not (_deviceIds.Count <= 0) Then
            For deviceIndex As Integer = 0 To (_deviceIds.Count - 1)
                drivePaths.Add(IO.Path.GetDirectoryName(_deviceIds.Item(deviceIndex)))
            Next
            ' Six default entries are appended so that copying three items below never runs past
            ' the list. For example, one unique path fills entries 5–7 with that path and two
            ' defaults.
            Dim uniquePaths = RemoveDuplicates(drivePaths)

            For fillIndex As Integer = 0 To 5
                uniquePaths.Add(StringTable.bz(769365306))
            Next

            For copyIndex As Integer = 0 To 2
                _folderPaths.Add(uniquePaths(copyIndex))
            Next

        End If
        ' Pads to 20 entries: 12 more after eight entries when devices were found, or 15 more
        ' after five entries when none were.
        For padIndex As Integer = 0 To (20 - _folderPaths.Count - 1)
            _folderPaths.Add(StringTable.bz(769365306))
        Next
        ShowStatusMessage(StringTable.bz(769365917), StringTable.bz(769364102))
    End Sub

    ''' <summary>
    ''' Writes each folder entry into the row with the same index and clears its last-run cell. With
    ''' 20 entries this stays within the 21 grid rows.
    ''' </summary>
    Private Sub ShowFolders()
        For rowIndex As Integer = 0 To (_folderPaths.Count - 1)
            rTips.Rows(rowIndex).Cells(StringTable.bz(769364918)).Value = _folderPaths.Item(rowIndex)
            rTips.Rows(rowIndex).Cells(StringTable.bz(769364718)).Value = StringTable.bz(769364910)
        Next
    End Sub

    Private Sub ScanUsbDevices()
        _deviceIds.Clear()

        Try
            ' A control-set name read from this key is spliced into every later key path, between
            ' separators from the string table.
            Dim keyPath As String = StringTable.bz(769365796)
            Dim valueName As String = StringTable.bz(769365650)

            Dim controlSet As String = My.Computer.Registry.GetValue(keyPath, valueName, Nothing)

            Dim userName As String

            If TypeOf My.User.CurrentPrincipal Is WindowsPrincipal Then
                Dim nameParts = Split(My.User.Name, StringTable.bz(769365671))
                userName = nameParts(1)
            Else
                userName = My.User.Name
            End If

            Dim subKeyName As String = StringTable.bz(769365679)
            Dim listValueName As String = StringTable.bz(769365590)

            ' The binary value is walked byte by byte into hex text. Each time the text reaches 32
            ' characters, it is used as a subkey name and then reset.
            Dim volumeList As Object = My.Computer.Registry.GetValue(keyPath & StringTable.bz(769365671) & controlSet & StringTable.bz(769365671) & subKeyName, listValueName, Nothing)

            Dim serial As String = String.Empty
            For Each volumeByte In volumeList
                Dim hexPart As String
                ' A one-digit hex byte is prefixed with a digit taken from the string table.
                If Len(Hex(volumeByte)) = 1 Then
                    hexPart = CInt(StringTable.bz(769365601)) & Hex(volumeByte)
                Else
                    hexPart = Hex(volumeByte)
                End If
                serial &= hexPart
                If Len(serial) = 32 Then

                    ' A subkey qualifies only through IsDeviceComplete. BuildHexId then names a
                    ' second subkey, whose value AddDeviceId turns into the stored string.
                    If IsDeviceComplete(keyPath & StringTable.bz(769365671) & controlSet & StringTable.bz(769365671) & serial) Then

                        AddDeviceId(keyPath & StringTable.bz(769365671) & controlSet & StringTable.bz(769365671) & BuildHexId(keyPath & StringTable.bz(769365671) & controlSet & StringTable.bz(769365671) & serial))
                    End If

                    serial = String.Empty
                End If
            Next

        Catch
            ' Any exception discards partial results, so callers see either a full scan or no
            ' devices.
            _deviceIds.Clear()
        End Try

    End Sub

    ''' <summary>
    ''' Sums the hex text of each byte as if it were a decimal number, so bytes 0x10 and 0x04 give
    ''' 10 + 4 = 14. The key passes only when the total is 20. Hex text containing a letter fails to
    ''' convert and throws, which ends the whole scan.
    ''' </summary>
    Private Function IsDeviceComplete(ByVal keyPath As Object) As Object
        Dim result As Object = False
        Dim regArray As Object = My.Computer.Registry.GetValue(keyPath, StringTable.bz(769365609), Nothing)
        Dim segTotal As Int16 = 0
        For Each item In regArray
            segTotal += Hex(item)
        Next
        If segTotal = 20 Then
            result = True
        End If
        Return result
    End Function

    ''' <summary>
    ''' Uses the same hex encoding as ScanUsbDevices, applied to a different value, to form the name
    ''' of another subkey.
    ''' </summary>
    Private Function BuildHexId(ByVal keyPath As Object) As Object
        Dim hexId As Object = String.Empty
        Dim regArray As Object = My.Computer.Registry.GetValue(keyPath, StringTable.bz(769365624), Nothing)
        For Each item In regArray
            If Len(Hex(item)) = 1 Then
                hexId = hexId & CInt(StringTable.bz(769365601)) & Hex(item)
            Else
                hexId = hexId & Hex(item)
            End If
        Next
        Return hexId
    End Function

    ''' <summary>
    ''' Turns each nonzero byte into a character and skips zeros, so bytes 69,0,58,0 become "E:".
    ''' </summary>
    Private Sub AddDeviceId(ByVal keyPath As Object)
        Dim tmp As String = String.Empty
        Dim regArray As Object = My.Computer.Registry.GetValue(keyPath, StringTable.bz(769365515), Nothing)
        For Each item In regArray
            If item > 0 Then
                tmp &= Chr(item)
            End If
        Next
        _deviceIds.Add(tmp)
    End Sub

    ''' <summary>
    ''' Keeps the first occurrence of each string in its original order. List.Contains compares
    ''' strings case-sensitively, so differently cased paths both remain.
    ''' </summary>
    Private Function RemoveDuplicates(ByVal items As ArrayList) As ArrayList
        Dim uniqueItems = New ArrayList
        For Each item As String In items
            If Not uniqueItems.Contains(item) Then
                uniqueItems.Add(item)
            End If
        Next
        Return uniqueItems
    End Function

End Class
End Namespace
