' Builds the status grid on the AutoUSBBackup form. It creates an empty ten-column DataTable,
' binds it to dgvAutoBackup, and styles each column's header and body from the shared GridTheme
' colour and font slots. It then sizes the grid to a fixed 21-row height and the summed column
' widths, and centres it on the form. The order matters: the table must be bound before any column
' is looked up by name, because the grid columns come from the table's columns.
Imports System.Management
Imports System.Drawing.Imaging
Imports System.Data.SqlClient
Imports System.Runtime.InteropServices

Public Class UsbGridBuilder
    ''' <summary>
    ''' Works only through side effects on the form's default instance. Each call binds a fresh
    ''' empty table and recomputes size and position. The width total starts from zero because it is
    ''' a local, so a repeat call does not accumulate widths.
    ''' </summary>
    Public Sub BuildUsbGrid()

        ''dgvAutoBackup - External USB
        ''************************

        Dim leftOffset, topOffset, gridDynamicWidth As Integer
        Dim column As DataGridViewColumn

        ' Fixes the visible height at 21 rows: 40 header pixels plus 20 × 21 row pixels gives 460.
        Dim presetRowCount As Integer = 21
        Dim tblAutoBackup_Status As DataTable

        tblAutoBackup_Status = New DataTable
        tblAutoBackup_Status.TableName = "Job_Status"

        ' These titles become the DataTable column names. Every later .Columns("...") lookup must
        ' use exactly these strings.
        Dim gridHeaderTitle As New ArrayList
        gridHeaderTitle.Add("LG")
        gridHeaderTitle.Add("Job Id")
        gridHeaderTitle.Add("Country")
        gridHeaderTitle.Add("Department")
        gridHeaderTitle.Add("System Id")
        gridHeaderTitle.Add("Project")
        gridHeaderTitle.Add("Time")
        gridHeaderTitle.Add("USB Size")
        gridHeaderTitle.Add("Copied size")
        gridHeaderTitle.Add("Free Space")
        ' Only Job Id and Project are String columns; the other eight columns hold Int32.
        tblAutoBackup_Status.Columns.Add(gridHeaderTitle.Item(0), Type.GetType("System.Int32"))
        tblAutoBackup_Status.Columns.Add(gridHeaderTitle.Item(1), Type.GetType("System.String"))
        tblAutoBackup_Status.Columns.Add(gridHeaderTitle.Item(2), Type.GetType("System.Int32"))
        tblAutoBackup_Status.Columns.Add(gridHeaderTitle.Item(3), Type.GetType("System.Int32"))
        tblAutoBackup_Status.Columns.Add(gridHeaderTitle.Item(4), Type.GetType("System.Int32"))
        tblAutoBackup_Status.Columns.Add(gridHeaderTitle.Item(5), Type.GetType("System.String"))
        tblAutoBackup_Status.Columns.Add(gridHeaderTitle.Item(6), Type.GetType("System.Int32"))
        tblAutoBackup_Status.Columns.Add(gridHeaderTitle.Item(7), Type.GetType("System.Int32"))
        tblAutoBackup_Status.Columns.Add(gridHeaderTitle.Item(8), Type.GetType("System.Int32"))
        tblAutoBackup_Status.Columns.Add(gridHeaderTitle.Item(9), Type.GetType("System.Int32"))


        ' Binding first makes the grid generate one column per DataTable column, named after it
        ' and kept in table order. Moving the styling lookups above this line would leave them
        ' with no columns to find.
        My.Forms.AutoUSBBackup.dgvAutoBackup.DataSource = tblAutoBackup_Status
        With My.Forms.AutoUSBBackup.dgvAutoBackup

            ' Clearing Anchor and Dock stops layout from resizing or moving the grid, so the
            ' explicit Width, Height, Left and Top set at the end are the ones that apply.
            .Anchor = AnchorStyles.None
            .Dock = DockStyle.None

            ' With header visual styles on, the header BackColor and ForeColor set below would be
            ' ignored.
            .EnableHeadersVisualStyles = False

            ' Background uses colour slot 10, selection uses slots 3 (back) and 5 (text), and grid
            ' lines use slot 4.
            .BackgroundColor = GridTheme.CellColors(10)
            .DefaultCellStyle.SelectionBackColor = GridTheme.CellColors(3)
            .DefaultCellStyle.SelectionForeColor = GridTheme.CellColors(5)
            .GridColor = GridTheme.CellColors(4)

            ''Remaining Properties

            .ColumnHeadersBorderStyle = DataGridViewHeaderBorderStyle.Single
            ' Locks the header at 40 pixels so the height calculation below stays true.
            .ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.DisableResizing
            .RowHeadersVisible = False
            .ScrollBars = ScrollBars.Vertical

            .ColumnHeadersHeight = 40
            .RowTemplate.Height = 20
            .DefaultCellStyle.WrapMode = DataGridViewTriState.True
            ' Multiplication binds first: 40 + 20 × 21 = 460. Any rows beyond 21 are reached only
            ' through the vertical scroll bar.
            .Height = ((.ColumnHeadersHeight + .RowTemplate.Height * presetRowCount))

            .SelectionMode = DataGridViewSelectionMode.CellSelect
            .AllowUserToResizeColumns = False
            .AllowUserToResizeRows = False
            .ColumnHeadersVisible = True
            .MultiSelect = False
            ' Cells enter edit mode as soon as they are selected. Only columns not marked ReadOnly
            ' below can be typed into: Job Id, Country and USB Size.
            .EditMode = DataGridViewEditMode.EditOnEnter


            '''----- HeaderText -----'''
            ''- LG
            .Columns("LG").HeaderText = "  LG"
            ' These widths are summed later into the grid width: 20+45+520+60+70+45+60+60+60+20 =
            ' 960.
            .Columns("LG").Width = 20
            .Columns("LG").HeaderCell.Style.BackColor = GridTheme.CellColors(2)
            .Columns("LG").HeaderCell.Style.ForeColor = GridTheme.CellColors(5)
            ' Every header uses font slot 1, and slot 2 as its back colour.
            .Columns("LG").HeaderCell.Style.Font = GridTheme.CellFonts(1)
            .Columns("LG").HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
            ' NotSortable means a header click never reorders the rows.
            .Columns("LG").SortMode = DataGridViewColumnSortMode.NotSortable

            '''----- HeaderText -----'''
            ''- AutoBackup Job Id
            .Columns("Job Id").HeaderText = "AutoBackup Job Id"
            .Columns("Job Id").Width = 45
            .Columns("Job Id").HeaderCell.Style.BackColor = GridTheme.CellColors(2)
            .Columns("Job Id").HeaderCell.Style.ForeColor = GridTheme.CellColors(5)
            .Columns("Job Id").HeaderCell.Style.Font = GridTheme.CellFonts(1)
            .Columns("Job Id").HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
            .Columns("Job Id").SortMode = DataGridViewColumnSortMode.NotSortable

            ''- Country
            .Columns("Country").HeaderText = "Country"
            ' Country is the widest column, taking 520 of the 960 pixels.
            .Columns("Country").Width = 520
            .Columns("Country").HeaderCell.Style.BackColor = GridTheme.CellColors(2)
            .Columns("Country").HeaderCell.Style.ForeColor = GridTheme.CellColors(5)
            .Columns("Country").HeaderCell.Style.Font = GridTheme.CellFonts(1)
            .Columns("Country").HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
            .Columns("Country").SortMode = DataGridViewColumnSortMode.NotSortable

            ''- Department
            .Columns("Department").HeaderText = "Department"
            .Columns("Department").Width = 60
            .Columns("Department").HeaderCell.Style.BackColor = GridTheme.CellColors(2)
            .Columns("Department").HeaderCell.Style.ForeColor = GridTheme.CellColors(5)
            .Columns("Department").HeaderCell.Style.Font = GridTheme.CellFonts(1)
            .Columns("Department").HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
            .Columns("Department").SortMode = DataGridViewColumnSortMode.NotSortable

            ''- System Id
            .Columns("System Id").HeaderText = "System Id"
            .Columns("System Id").Width = 70
            .Columns("System Id").HeaderCell.Style.BackColor = GridTheme.CellColors(2)
            .Columns("System Id").HeaderCell.Style.ForeColor = GridTheme.CellColors(5)
            .Columns("System Id").HeaderCell.Style.Font = GridTheme.CellFonts(1)
            .Columns("System Id").HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
            .Columns("System Id").SortMode = DataGridViewColumnSortMode.NotSortable

            ''- Project
            .Columns("Project").HeaderText = "Project"
            .Columns("Project").Width = 45
            .Columns("Project").HeaderCell.Style.BackColor = GridTheme.CellColors(2)
            .Columns("Project").HeaderCell.Style.ForeColor = GridTheme.CellColors(5)
            .Columns("Project").HeaderCell.Style.Font = GridTheme.CellFonts(1)
            .Columns("Project").HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
            .Columns("Project").SortMode = DataGridViewColumnSortMode.NotSortable

            ''- Time
            .Columns("Time").HeaderText = "Time"
            .Columns("Time").Width = 60
            .Columns("Time").HeaderCell.Style.BackColor = GridTheme.CellColors(2)
            .Columns("Time").HeaderCell.Style.ForeColor = GridTheme.CellColors(5)
            .Columns("Time").HeaderCell.Style.Font = GridTheme.CellFonts(1)
            .Columns("Time").HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
            .Columns("Time").SortMode = DataGridViewColumnSortMode.NotSortable

            ''- Free Space
            .Columns("Free Space").HeaderText = "Free Space"
            .Columns("Free Space").Width = 20
            .Columns("Free Space").HeaderCell.Style.BackColor = GridTheme.CellColors(2)
            .Columns("Free Space").HeaderCell.Style.ForeColor = GridTheme.CellColors(5)
            .Columns("Free Space").HeaderCell.Style.Font = GridTheme.CellFonts(1)
            .Columns("Free Space").HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
            .Columns("Free Space").SortMode = DataGridViewColumnSortMode.NotSortable

            ''- Usb Size
            .Columns("USB Size").HeaderText = "USB Size"
            .Columns("USB Size").Width = 60
            .Columns("USB Size").HeaderCell.Style.BackColor = GridTheme.CellColors(2)
            .Columns("USB Size").HeaderCell.Style.ForeColor = GridTheme.CellColors(5)
            .Columns("USB Size").HeaderCell.Style.Font = GridTheme.CellFonts(1)
            .Columns("USB Size").HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
            .Columns("USB Size").SortMode = DataGridViewColumnSortMode.NotSortable

            ''- Copied Size
            .Columns("Copied size").HeaderText = "Copied Size"
            .Columns("Copied size").Width = 60
            .Columns("Copied size").HeaderCell.Style.BackColor = GridTheme.CellColors(2)
            .Columns("Copied size").HeaderCell.Style.ForeColor = GridTheme.CellColors(5)
            .Columns("Copied size").HeaderCell.Style.Font = GridTheme.CellFonts(1)
            .Columns("Copied size").HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
            .Columns("Copied size").SortMode = DataGridViewColumnSortMode.NotSortable

            ''''----- HeaderCell Style ---- '''
            ''' ------ Body Cell Style ---- '''
            ''- LG
            .Columns("LG").DefaultCellStyle.BackColor = GridTheme.CellColors(0)
            .Columns("LG").DefaultCellStyle.ForeColor = Color.Black
            .Columns("LG").DefaultCellStyle.Font = GridTheme.CellFonts(1)
            .Columns("LG").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            .Columns("LG").ReadOnly = True

            ''- AutoBackup Job Id
            .Columns("Job Id").DefaultCellStyle.BackColor = GridTheme.CellColors(0)
            .Columns("Job Id").DefaultCellStyle.ForeColor = Color.Black
            ' Job Id is the only body column that uses font slot 0 rather than slot 1.
            .Columns("Job Id").DefaultCellStyle.Font = GridTheme.CellFonts(0)
            .Columns("Job Id").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter

            ''- Country
            .Columns("Country").DefaultCellStyle.BackColor = GridTheme.CellColors(0)
            .Columns("Country").DefaultCellStyle.ForeColor = Color.Black
            .Columns("Country").DefaultCellStyle.Font = GridTheme.CellFonts(1)
            .Columns("Country").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
            ' This overrides the grid-wide wrap set earlier, so Country text stays on one line
            ' within the 20-pixel row.
            .Columns("Country").DefaultCellStyle.WrapMode = DataGridViewTriState.False
            ''- Department
            .Columns("Department").DefaultCellStyle.BackColor = GridTheme.CellColors(0)
            .Columns("Department").DefaultCellStyle.ForeColor = Color.Black
            .Columns("Department").DefaultCellStyle.Font = GridTheme.CellFonts(1)
            .Columns("Department").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            .Columns("Department").ReadOnly = True

            ''- System Id
            .Columns("System Id").DefaultCellStyle.BackColor = GridTheme.CellColors(0)
            .Columns("System Id").DefaultCellStyle.ForeColor = Color.Black
            .Columns("System Id").DefaultCellStyle.Font = GridTheme.CellFonts(1)
            .Columns("System Id").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            .Columns("System Id").ReadOnly = True

            ''- Project
            .Columns("Project").DefaultCellStyle.BackColor = GridTheme.CellColors(0)
            .Columns("Project").DefaultCellStyle.ForeColor = Color.Black
            .Columns("Project").DefaultCellStyle.Font = GridTheme.CellFonts(1)
            .Columns("Project").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            .Columns("Project").ReadOnly = True

            ''- Time
            .Columns("Time").DefaultCellStyle.BackColor = GridTheme.CellColors(0)
            .Columns("Time").DefaultCellStyle.ForeColor = Color.Black
            .Columns("Time").DefaultCellStyle.Font = GridTheme.CellFonts(1)
            .Columns("Time").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            .Columns("Time").ReadOnly = True

            ''- Free Space
            .Columns("Free Space").DefaultCellStyle.BackColor = GridTheme.CellColors(0)
            .Columns("Free Space").DefaultCellStyle.ForeColor = Color.Black
            .Columns("Free Space").DefaultCellStyle.Font = GridTheme.CellFonts(1)
            .Columns("Free Space").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            .Columns("Free Space").ReadOnly = True

            ''- Usb Size
            .Columns("USB Size").DefaultCellStyle.BackColor = GridTheme.CellColors(0)
            .Columns("USB Size").DefaultCellStyle.ForeColor = Color.Black
            .Columns("USB Size").DefaultCellStyle.Font = GridTheme.CellFonts(1)
            .Columns("USB Size").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            ' USB Size is explicitly editable. Because its column is Int32, input that does not
            ' convert to an integer is rejected by the bound grid rather than stored.
            .Columns("USB Size").ReadOnly = False

            ''- Copied Size
            .Columns("Copied size").DefaultCellStyle.BackColor = GridTheme.CellColors(0)
            .Columns("Copied size").DefaultCellStyle.ForeColor = Color.Black
            .Columns("Copied size").DefaultCellStyle.Font = GridTheme.CellFonts(1)
            .Columns("Copied size").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            .Columns("Copied size").ReadOnly = True

            ''''----- Body Cell Style ---- '''

            For Each column In .Columns
                gridDynamicWidth += column.Width
            Next
            .Width = gridDynamicWidth

            ' leftOffset at 0 takes nothing off Left; topOffset raises the grid 20px above centre.
            leftOffset = 0
            topOffset = 20
            ' Integer division centres the grid horizontally, then shifts it 8 pixels left.
            ' Example: form width 1200 gives (1200 − 960) \ 2 − 8 − 0 = 112. A form narrower than
            ' 968 gives a negative Left.
            .Left = (My.Forms.AutoUSBBackup.Width - My.Forms.AutoUSBBackup.dgvAutoBackup.Width) \ 2 - 8 - leftOffset
            ' Example: form height 700 gives (700 − 460) \ 2 − 20 = 100.
            .Top = (My.Forms.AutoUSBBackup.Height - My.Forms.AutoUSBBackup.dgvAutoBackup.Height) \ 2 - topOffset

        End With

    End Sub
End Class
