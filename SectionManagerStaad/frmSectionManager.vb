' Lets the user pick a folder of section database files, browse it as a drill-down from database
' to table to item to field values, and pass the collected database info with the model's elements
' on to the section-mapping form. Choosing a folder fills m_DBItems through
' CDBUtilities.CollectDBInfo. Selecting a row in each list fills the next list and selects its
' first row, so one click cascades down to the item details. m_curDBName, m_curDBPath and
' m_curTableName are set by the upper lists and read by the lower ones, so the lists must be used
' from the top down.
Imports Staad2SESAMlib
Imports TelreTia

Public Class frmSectionManager

    ''' <summary>
    ''' Set only by LoadAndShow, so it stays Nothing when the form is opened any other way, and
    ''' btnProcessSections_Click then does nothing.
    ''' </summary>
    Private m_2D_elements As List(Of CElement)
    ''' <summary>
    ''' Keyed by database name, the file name without its extension; filled by CollectDBInfo, read
    ''' by the selection handlers and handed on to frmMapSections.
    ''' </summary>
    Private m_DBItems As Dictionary(Of String, CStaadSectionDBItemInfo)
    Private m_curDBName As String = Nothing
    Private m_curDBPath As String = Nothing
    Private m_curTableName As String = Nothing
    Private m_curItemName As String = Nothing
    ''' <summary>
    ''' Guards Form_Resize, which can fire before Load has added the columns it resizes.
    ''' </summary>
    Private m_boolInitialized As Boolean = False

    ''' <summary>
    ''' ShowDialog blocks until the form closes, so the elements must be stored before it is called.
    ''' </summary>
    Public Sub LoadAndShow(ByVal owner As Form, ByVal beamElements As List(Of CElement))
        m_2D_elements = beamElements
        Me.ShowDialog(owner)
    End Sub

    ''' <summary>
    ''' Sets the form up both when LoadAndShow opens it and when My.Application shows it as the
    ''' main form, with no model.
    ''' </summary>
    Private Sub frmSectionManager_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Me.Text = My.Application.Info.Title
        SetupGUI()
        m_boolInitialized = True
        ' Processing stays disabled until a folder holding at least one database has been read.
        btnProcessSections.Enabled = False
    End Sub
   
    Private Sub SetupGUI()

        With lvwDBNames
            ' The columns take 50, 25 and 25 percent of the client width, so a 400-pixel list
            ' gives 200, 100 and 100; Form_Resize keeps these ratios.
            .Columns.Add("Name", CInt(.ClientSize.Width * 0.5F))
            .Columns.Add("Info fields", CInt(.ClientSize.Width * 0.25F), HorizontalAlignment.Center)
            .Columns.Add("Tables", CInt(.ClientSize.Width * 0.25F), HorizontalAlignment.Center)
            .GridLines = True
            .FullRowSelect = True
            .HideSelection = False
            .View = View.Details
        End With

        With lvwTableNames
            .Columns.Add("Name", .ClientSize.Width)
            .GridLines = True
            .FullRowSelect = True
            .HideSelection = False
            .View = View.Details
        End With

        With lvwItemNames
            .Columns.Add("Name", .ClientSize.Width)
            .GridLines = True
            .FullRowSelect = True
            .HideSelection = False
            .View = View.Details
        End With

        With lvwItemDetails
            ' Four equal columns by integer division, so a 402-pixel list gives 100 each and
            ' leaves 2 pixels unused.
            .Columns.Add("Item", .ClientSize.Width \ 4)
            .Columns.Add("Value", .ClientSize.Width \ 4, HorizontalAlignment.Center)
            .Columns.Add("Unit", .ClientSize.Width \ 4, HorizontalAlignment.Center)
            .Columns.Add("SI units", .ClientSize.Width \ 4, HorizontalAlignment.Center)
            .GridLines = True
            .FullRowSelect = True
            .HideSelection = False
            .View = View.Details
        End With

        m_DBItems = New Dictionary(Of String, CStaadSectionDBItemInfo)

        ' CDBUtilities reports its messages through this shared event, and they end up in rtInfo.
        AddHandler CDBUtilities.ShowInfo, AddressOf ShowInfo

    End Sub

    ''' <summary>
    ''' The handler that SetupGUI added to the shared event goes with the form, so a closed form is
    ''' not kept alive by it.
    ''' </summary>
    Private Sub frmSectionManager_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        RemoveHandler CDBUtilities.ShowInfo, AddressOf ShowInfo
    End Sub

    Private Sub btnDBLocation_Click(sender As Object, e As EventArgs) Handles btnDBLocation.Click
        Dim folder As String = CUtilities.GetFolder(CurDir(), False, Environment.SpecialFolder.MyComputer, "")
        ' In VB a String compared with Nothing also matches an empty string, so both a cancel and
        ' an empty result leave the current state unchanged.
        If folder <> Nothing Then
            txtDBLocation.Text = folder
            ' The databases of a folder read before, and the lists shown from them, are dropped.
            lvwDBNames.Items.Clear()
            lvwTableNames.Items.Clear()
            lvwItemNames.Items.Clear()
            lvwItemDetails.Items.Clear()
            m_DBItems.Clear()
            ' Lets the cleared lists repaint before the slower read begins.
            Application.DoEvents()
            Dim di As New IO.DirectoryInfo(folder)
            ' Only files directly in the folder whose extension is p_DB_EXT are read.
            Dim files As IO.FileInfo() = di.GetFiles("*" & p_DB_EXT, IO.SearchOption.TopDirectoryOnly)
            If files.Length > 0 Then
                ReadDBInfo(di, files)
                btnProcessSections.Enabled = True
            Else
                lblDBInfo.Text = "Databases (0):"
                MsgBox("No section database files found in specified folder.", MsgBoxStyle.Exclamation)
                btnProcessSections.Enabled = False
            End If
        End If
    End Sub

    Private Sub ReadDBInfo(di As IO.DirectoryInfo, files As IO.FileInfo())
        Me.Cursor = Cursors.WaitCursor
        ' Called with no message, ShowInfo clears the info box.
        ShowInfo()
        ' The process's current directory moves to this folder, so the next GetFolder call, which
        ' starts from CurDir, opens here.
        My.Computer.FileSystem.CurrentDirectory = di.FullName
        Dim DB_Count As Integer = 0
        For Each file As IO.FileInfo In files
            Dim DB_Name As String = file.Name.Replace(file.Extension, "")
            ' The lines below index m_DBItems(DB_Name) directly and would throw
            ' KeyNotFoundException if CollectDBInfo added no entry under that name.
            CDBUtilities.CollectDBInfo(p_DB_CONNECTION_STRING, DB_Name, file, m_DBItems)
            With lvwDBNames
                .BeginUpdate()
                Dim item As ListViewItem = lvwDBNames.Items.Add(DB_Name)
                item.SubItems.Add(m_DBItems(DB_Name).DBInfoItems.Count.ToString)
                ' Shows the table count over TotalRefTableCount, e.g. "3/5".
                item.SubItems.Add(m_DBItems(DB_Name).TableInfoItems.Count.ToString & "/" & m_DBItems(DB_Name).TotalRefTableCount.ToString)
                item.EnsureVisible()
                .EndUpdate()
            End With
            DB_Count = DB_Count + 1
            lblDBInfo.Text = "Databases (" & DB_Count.ToString & "):"
            ' Lets each database row appear as it is read rather than all at once at the end.
            Application.DoEvents()
        Next
        Me.Cursor = Cursors.Default
    End Sub

    Private Sub lvwDBNames_SelectedIndexChanged(sender As Object, e As EventArgs) Handles lvwDBNames.SelectedIndexChanged
        ' Selection changes also raise this event with nothing selected, and those events are
        ' ignored.
        If lvwDBNames.SelectedItems.Count = 1 Then
            m_curDBName = lvwDBNames.SelectedItems(0).Text
            ' The path is built from the text box, so it relies on txtDBLocation still holding the
            ' folder that was read.
            m_curDBPath = txtDBLocation.Text & "\" & m_curDBName & p_DB_EXT
            With lvwTableNames
                .SuspendLayout()
                .Items.Clear()
                For Each tableinfoitem As CTableInfoItem In m_DBItems(m_curDBName).TableInfoItems.Values
                    .Items.Add(tableinfoitem.Name)
                Next
                .ResumeLayout()
                lblTableNames.Text = "Tables (" & m_DBItems(m_curDBName).TableInfoItems.Count.ToString & "):"
                Try
                    If .Items.Count > 0 Then
                        ' Selecting the first table raises lvwTableNames_SelectedIndexChanged,
                        ' which fills the item list.
                        .Items(0).Selected = True
                    End If
                Catch ex As Exception
                End Try
            End With
        End If
    End Sub

    Private Sub lvwTableNames_SelectedIndexChanged(sender As Object, e As EventArgs) Handles lvwTableNames.SelectedIndexChanged
        If lvwTableNames.SelectedItems.Count = 1 Then
            m_curTableName = lvwTableNames.SelectedItems(0).Text
            Try
                ' Reads the StaadName column of the table to get the item names.
                Dim items As List(Of String) = CDBUtilities.GetDBItems(p_DB_CONNECTION_STRING, m_curDBPath, m_curTableName, "StaadName")
                If items.Count > 0 Then
                    With lvwItemNames
                        .SuspendLayout()
                        .Items.Clear()
                        For Each item As String In items
                            .Items.Add(item)
                        Next
                        .ResumeLayout()
                        lblTableItems.Text = "Items(" & .Items.Count.ToString & "):"
                        ' Selecting the first item raises lvwItemNames_SelectedIndexChanged, which
                        ' fills the details.
                        .Items(0).Selected = True
                    End With
                Else
                    lvwItemDetails.Items.Clear()
                    lvwItemNames.Items.Clear()
                End If
            Catch ex As Exception
                lvwItemDetails.Items.Clear()
                lvwItemNames.Items.Clear()
                ' When reading fails, the table list is cleared along with the two lists below it.
                lvwTableNames.Items.Clear()
                ShowInfo("Table " & m_curTableName & " in DB " & m_curDBName & " does not contain section data.")
            End Try
        End If
    End Sub

    Private Sub lvwItemNames_SelectedIndexChanged(sender As Object, e As EventArgs) Handles lvwItemNames.SelectedIndexChanged
        If lvwItemNames.SelectedItems.Count = 1 Then
            m_curItemName = lvwItemNames.SelectedItems(0).Text
            ' The values are matched to FieldNames and FieldUnits by position i, so all three must
            ' be in the same field order.
            Dim values As List(Of String) = CDBUtilities.GetDBFieldValues(p_DB_CONNECTION_STRING, m_curDBPath, m_curTableName, m_curItemName)
            Dim tableInfo As CTableInfoItem = m_DBItems(m_curDBName).TableInfoItems(m_curTableName)
            With lvwItemDetails
                .SuspendLayout()
                .Items.Clear()
                Dim i As Integer = 0
                For Each value As String In values
                    Dim item As ListViewItem = .Items.Add(tableInfo.FieldNames(i))
                    item.SubItems.Add(value)
                    item.SubItems.Add(tableInfo.FieldUnits(i))
                    ' The last column is the value converted by Convert2Internal from the unit of
                    ' that field.
                    item.SubItems.Add(CDBUtilities.Convert2Internal(value, tableInfo.FieldUnits(i)))
                    i = i + 1
                Next
                .ResumeLayout()
                .Items(0).Selected = True
                lblItemDetails.Text = "Item details (" & values.Count.ToString() & "):"
            End With
        End If
    End Sub

    Private Sub Form_Resize(sender As Object, e As EventArgs) Handles Me.Resize
        ' Only the database list is resized; the other lists keep the widths set in SetupGUI.
        If m_boolInitialized Then
            With lvwDBNames
                .SuspendLayout()
                .Columns(0).Width = CInt(.ClientSize.Width * 0.5F)
                .Columns(1).Width = CInt(.ClientSize.Width * 0.25F)
                .Columns(2).Width = CInt(.ClientSize.Width * 0.25F)
                .ResumeLayout()
            End With
        End If
    End Sub

    Private Sub ShowInfo(Optional ByVal msg As String = Nothing)
        ' Nothing or an empty message clears the box; any other message is appended on a new line
        ' and scrolled into view.
        If msg = Nothing Then
            rtInfo.Clear()
        Else
            With rtInfo
                If .TextLength > 0 Then
                    .AppendText(vbNewLine)
                End If
                .AppendText(msg)
                .ScrollToCaret()
            End With
        End If
    End Sub

    Private Sub btnProcessSections_Click(sender As Object, e As EventArgs) Handles btnProcessSections.Click
        ' With no model, as when the form is started on its own, the button does nothing.
        If m_2D_elements Is Nothing Then Return
        If m_2D_elements.Count > 0 Then
            Dim frm As New frmMapSections
            ' frmMapSections gets the same element list and dictionary instances, not copies.
            frm.LoadAndShow(Me, m_2D_elements, m_DBItems)
        Else
            MsgBox("No 2D elements in model.", MsgBoxStyle.Exclamation)
        End If
    End Sub

End Class
