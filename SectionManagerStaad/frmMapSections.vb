''' <summary>
''' Groups model elements by the section name they use and shows one row per section, with how the
''' name resolves against the section database info. Rows turn green when a table item is found and
''' pink otherwise. LoadAndShow stores the element list and database dictionary, builds the columns
''' and shows the form. The grouping runs later, on first activation, so LoadAndShow must supply the
''' data before the form is activated. ProcessStaadMembers fills m_sectionsInUse, which the
''' selection handler later reads for per-section element counts.
''' </summary>
Public Class frmMapSections
#Region "Variables"
    ''' <summary>
    ''' Makes the Activated handler process members only once, not every time the window regains
    ''' focus.
    ''' </summary>
    Private m_boolInitiated As Boolean
    Private m_2D_elements As List(Of Staad2SESAMlib.CElement)
    Private m_DBInfo As Dictionary(Of String, CStaadSectionDBItemInfo)
    ''' <summary>
    ''' Maps each section name to the ExternalIndex values of the members using it. It is rebuilt on
    ''' each ProcessStaadMembers call.
    ''' </summary>
    Private m_sectionsInUse As Dictionary(Of String, List(Of Integer))
#End Region
#Region "Public functions"
    Public Sub LoadAndShow(ByVal owner As Form, ByVal beamElements As List(Of Staad2SESAMlib.CElement), ByVal DBInfo As Dictionary(Of String, CStaadSectionDBItemInfo))
        Me.Text = My.Application.Info.Title
        Me.Icon = owner.Icon

        m_2D_elements = beamElements
        m_DBInfo = DBInfo

        SetupGUI()
        Me.Show(owner)
    End Sub
#End Region
#Region "Private functions"
    Private Sub SetupGUI()
        With Me.lvwModelDetails
            ' Widths are fractions of the list's client width at setup time: 0.25 + 0.3 + 3 × 0.15
            ' = 1.0, so the columns span the visible width.
            .Columns.Add("Steel table", CInt(.ClientSize.Width * 0.25F))
            .Columns.Add("DB Name", CInt(.ClientSize.Width * 0.3F), HorizontalAlignment.Center)
            .Columns.Add("Item Type", CInt(.ClientSize.Width * 0.15F), HorizontalAlignment.Center)
            .Columns.Add("Item Name", CInt(.ClientSize.Width * 0.15F), HorizontalAlignment.Center)
            .Columns.Add("Found in table", CInt(.ClientSize.Width * 0.15F), HorizontalAlignment.Center)

            .GridLines = True
            .FullRowSelect = True
            .HideSelection = False
            .View = View.Details
        End With
    End Sub
    Private Sub frmMapSections_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        If Not m_boolInitiated Then
            m_boolInitiated = True

            ' DoEvents lets the wait cursor appear before the loop blocks the UI thread.
            Me.Cursor = Cursors.WaitCursor
            Application.DoEvents()

            ProcessStaadMembers(m_2D_elements)

            Me.Cursor = Cursors.Default
            Application.DoEvents()
        End If
    End Sub
    Private Sub ProcessStaadMembers(ByVal members As List(Of Staad2SESAMlib.CElement))
        m_sectionsInUse = New Dictionary(Of String, List(Of Integer))

        Dim nonMemberCount As Integer
        Dim unknownTables As Integer
        For Each element As Staad2SESAMlib.CElement In members
            ' Only CMember elements are read for a section. Every other element is counted and
            ' reported after the list is filled.
            If TypeOf element Is Staad2SESAMlib.CMember Then

                With CType(element, Staad2SESAMlib.CMember)
                    Dim sectionName As String = .Section.Name

                    ' Creates the list the first time a name is seen, so the Item lookup below
                    ' cannot fail.
                    If Not m_sectionsInUse.ContainsKey(sectionName) Then
                        m_sectionsInUse.Add(sectionName, New List(Of Integer))
                    End If
                    m_sectionsInUse.Item(sectionName).Add(element.ExternalIndex)
                End With
            Else
                nonMemberCount += 1
            End If
        Next

        With Me.lvwModelDetails
            .SuspendLayout()
            For Each tableSet As KeyValuePair(Of String, List(Of Integer)) In m_sectionsInUse
                Dim sectionName As String = tableSet.Key

                ' The name is split on "@". For example, "A@TABLE@x@W10" gives four parts: "A" is
                ' looked up in the database info, "TABLE" selects the branch, and "W10" is the
                ' item name.
                Dim splitName() As String = Split(sectionName, "@")

                Dim lvwItem As ListViewItem

                ' Names with two, three, or five or more parts fall to Case Else. That case also
                ' adds the section's member count to unknownTables.
                Select Case splitName.Length
                    Case 1
                        lvwItem = .Items.Add(sectionName)
                        lvwItem.SubItems.Add("UPTABLE")
                        lvwItem.SubItems.Add(splitName(0))
                        lvwItem.SubItems.Add("N/A")

                        lvwItem.BackColor = Color.LightPink
                    Case 4
                        Dim dbInfoItemName As String = splitName(0)

                        lvwItem = .Items.Add(dbInfoItemName)

                        ' If no entry matches the first part, the row gets N/A in every later
                        ' column.
                        Dim dbInfoItem As CStaadSectionDBItemInfo = CDBUtilities.GetDBInfoItemByCountryAdjective(m_DBInfo, dbInfoItemName)
                        If Not (dbInfoItem Is Nothing) Then
                            lvwItem.SubItems.Add(dbInfoItem.DBFileInfo.Name)

                            ' If the second part is neither TABLE nor TAPERED, the row gets only
                            ' the DB name column and keeps its default colour.
                            If splitName(1).ToUpper = "TABLE" Then
                                lvwItem.SubItems.Add("TABLE")
                                lvwItem.SubItems.Add(splitName(3))

                                Dim itemOwner As String = CDBUtilities.GetTableParentTableNameFromItemName(dbInfoItem, splitName(3))
                                ' A non-empty owner table name means the item was found, so the
                                ' row is marked green.
                                If Not itemOwner = vbNullString Then
                                    lvwItem.SubItems.Add(itemOwner)

                                    lvwItem.BackColor = Color.LightGreen
                                Else
                                    lvwItem.SubItems.Add("Empty")

                                    lvwItem.BackColor = Color.LightPink
                                End If
                            ElseIf splitName(1).ToUpper = "TAPERED" Then
                                lvwItem.SubItems.Add("TAPERED")
                                lvwItem.SubItems.Add("N/A")

                                lvwItem.SubItems.Add("N/A")

                                lvwItem.BackColor = Color.LightPink
                            End If
                        Else
                            lvwItem.SubItems.Add("N/A")
                            lvwItem.SubItems.Add("N/A")
                            lvwItem.SubItems.Add("N/A")

                            lvwItem.BackColor = Color.LightPink
                        End If
                    Case Else
                        lvwItem = .Items.Add(sectionName)
                        lvwItem.SubItems.Add("N/A")
                        lvwItem.SubItems.Add("N/A")
                        lvwItem.SubItems.Add("N/A")

                        lvwItem.BackColor = Color.LightPink

                        unknownTables += tableSet.Value.Count
                End Select

                ' Tag keeps the full section name even for four-part rows, whose text shows only
                ' the first part. The selection handler uses it as the key into m_sectionsInUse.
                lvwItem.Tag = sectionName
            Next
            .ResumeLayout()
        End With


        If nonMemberCount > 0 Then
            ' The denominator is the total element count, including non-members. The same holds
            ' for the message below.
            MsgBox(nonMemberCount.ToString & " of " & m_2D_elements.Count.ToString & " element(s) are not 2D members.", MsgBoxStyle.Exclamation)
        End If

        If unknownTables > 0 Then
            MsgBox(unknownTables.ToString & " of " & m_2D_elements.Count.ToString & " element(s) have un-recognized section data.", MsgBoxStyle.Exclamation)
        End If
    End Sub
    Private Sub lvwModelDetails_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lvwModelDetails.SelectedIndexChanged
        ' SelectedIndexChanged also fires on deselection. With no single selection the previous
        ' text stays.
        If lvwModelDetails.SelectedItems.Count = 1 Then
            rtInfo.Clear()

            Dim lvwSelectedTable As ListViewItem = lvwModelDetails.SelectedItems.Item(0)
            Dim sectionname As String = lvwSelectedTable.Tag.ToString()
            rtInfo.AppendText("Section " & sectionname & " is connected to " & m_sectionsInUse.Item(sectionname).Count.ToString & " of " & m_2D_elements.Count.ToString & " item(s)")
        End If
    End Sub
#End Region
End Class
