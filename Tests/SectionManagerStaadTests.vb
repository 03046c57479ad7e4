Imports System.IO
Imports Mono.Data.Sqlite
Imports SectionManagerStaad
Imports Staad2SESAMlib
Imports Xunit

''' <summary>
''' SectionManagerStaad's own code, through the OleDb stand-in, on a section database the tests
''' make: an SQLite file with the .mdb ending.
''' </summary>
Public Class SectionManagerStaadTests
    ''' <summary>
    ''' Three tables are listed in Field Units, but only two of them exist. The 'Gone' row names a
    ''' table that was never created, and the tests expect that to be reported. The NULL unit in the
    ''' C Shapes row leaves that table with two units. W Shapes has two rows, which gives the item
    ''' and value lists something to read.
    ''' </summary>
    Private Const SECTIONS As String =
"CREATE TABLE DBInfo (CountryAdj TEXT, Country TEXT);
INSERT INTO DBInfo VALUES ('AMERICAN', 'USA');
CREATE TABLE [Field Units] (TableName TEXT, U1 TEXT, U2 TEXT, U3 TEXT);
INSERT INTO [Field Units] VALUES ('W Shapes', 'TEXT', 'IN', 'IN^2');
INSERT INTO [Field Units] VALUES ('C Shapes', 'TEXT', 'IN', NULL);
INSERT INTO [Field Units] VALUES ('Gone', 'TEXT', NULL, NULL);
CREATE TABLE [W Shapes] (StaadName TEXT, D REAL, AX REAL);
INSERT INTO [W Shapes] VALUES ('W12X26', 12.2, 7.65);
INSERT INTO [W Shapes] VALUES ('W14X90', 14.0, 26.5);
CREATE TABLE [C Shapes] (StaadName TEXT, D REAL);
INSERT INTO [C Shapes] VALUES ('C10X20', 10.0);"

    ''' <summary>Makes AMERICAN.mdb in a new folder and returns its file.</summary>
    Private Shared Function MakeDatabase() As FileInfo
        ' WriteModel writes an empty AMERICAN.mdb in a fresh folder. SQLite opens a zero-length
        ' file as a new, empty database, so the script below can create its tables in it.
        Dim file As String = WriteModel("", "AMERICAN.mdb")
        Using conn As New SqliteConnection("Data Source=" & file)
            conn.Open()
            ' The whole script runs through one command, so every table and row exists before the
            ' connection closes and the code under test opens the file.
            Using cmd As New SqliteCommand(SECTIONS, conn)
                cmd.ExecuteNonQuery()
            End Using
        End Using
        Return New FileInfo(file)
    End Function

    ''' <summary>
    ''' Returns the database entries keyed by the name passed in, here "AMERICAN". The messages the
    ''' code reports are gathered into messages for the length of the call. When messages is
    ''' Nothing, those reports are dropped.
    ''' </summary>
    Private Shared Function Collect(fi As FileInfo, Optional messages As List(Of String) = Nothing) As Dictionary(Of String, CStaadSectionDBItemInfo)
        Dim items As New Dictionary(Of String, CStaadSectionDBItemInfo)
        ' The handler is kept in a variable so that RemoveHandler removes the very delegate
        ' AddHandler added. Two separate lambdas would be two delegates, and the shared event
        ' would keep feeding this list during later tests.
        Dim report As CDBUtilities.ShowInfoEventHandler = Sub(msg) messages?.Add(msg)
        AddHandler CDBUtilities.ShowInfo, report
        CDBUtilities.CollectDBInfo(p_DB_CONNECTION_STRING, "AMERICAN", fi, items)
        RemoveHandler CDBUtilities.ShowInfo, report
        Return items
    End Function

    ''' <summary>
    ''' The expected numbers come straight from SECTIONS. The one DBInfo row gives two entries,
    ''' keyed by the upper-cased column name. Two of the three Field Units tables are found. C
    ''' Shapes drops its NULL unit, leaving TEXT and IN. W Shapes keeps its three columns and two
    ''' rows. Only the missing 'Gone' table produces a message.
    ''' </summary>
    <Fact>
    Public Sub CollectCountsInfoAndTablesAndReportsAMissingTable()
        Dim messages As New List(Of String)
        Dim info As CStaadSectionDBItemInfo = Collect(MakeDatabase(), messages)("AMERICAN")
        Assert.Equal(2, info.DBInfoItems.Count)
        Assert.Equal("AMERICAN", info.DBInfoItems("COUNTRYADJ"))
        Assert.Equal({"W Shapes", "C Shapes"}, info.TableInfoItems.Keys)
        Assert.Equal(3, info.TotalRefTableCount)
        Assert.Equal({"TEXT", "IN"}, info.TableInfoItems("C Shapes").FieldUnits)
        Assert.Equal({"StaadName", "D", "AX"}, info.TableInfoItems("W Shapes").FieldNames)
        Assert.Equal(2, info.TableInfoItems("W Shapes").RowCount)
        Assert.Equal({"Table [Gone] in DB [AMERICAN] not found!"}, messages)
    End Sub

    <Fact>
    Public Sub ItemsValuesAndATableWithoutSections()
        ' frmSectionManager joins the folder and the file with "\"
        Dim path As String = MakeDatabase().FullName.Replace("/", "\")
        ' Items are read from the named column in row order. The values come back as the row's
        ' text, so 14.0 reads as "14". DBInfo has no StaadName column, so asking for it must throw
        ' rather than return an empty list.
        Assert.Equal({"W12X26", "W14X90"}, CDBUtilities.GetDBItems(p_DB_CONNECTION_STRING, path, "W Shapes", "StaadName"))
        Assert.Equal({"W14X90", "14", "26.5"}, CDBUtilities.GetDBFieldValues(p_DB_CONNECTION_STRING, path, "W Shapes", "W14X90"))
        Assert.ThrowsAny(Of Exception)(Function() CDBUtilities.GetDBItems(p_DB_CONNECTION_STRING, path, "DBInfo", "StaadName"))
    End Sub

    <Fact>
    Public Sub FindsDatabaseByCountryAndTableByItem()
        Dim items As Dictionary(Of String, CStaadSectionDBItemInfo) = Collect(MakeDatabase())
        ' The country adjective matches regardless of case. An adjective with no database gives
        ' Nothing.
        Dim db As CStaadSectionDBItemInfo = CDBUtilities.GetDBInfoItemByCountryAdjective(items, "american")
        Assert.Same(items("AMERICAN"), db)
        Assert.Null(CDBUtilities.GetDBInfoItemByCountryAdjective(items, "BRITISH"))
        ' A database without a country adjective ahead of the one asked for
        Dim withOther As New Dictionary(Of String, CStaadSectionDBItemInfo) From {{"OTHER", New CStaadSectionDBItemInfo(Nothing, "OTHER", New Dictionary(Of String, String), Nothing, 0)}, {"AMERICAN", db}}
        ' OTHER has an empty DBInfoItems dictionary and comes first. The lookup must pass over it
        ' and still find AMERICAN.
        Assert.Same(db, CDBUtilities.GetDBInfoItemByCountryAdjective(withOther, "AMERICAN"))
        ' The item is found in its table regardless of case. An item that is in no table gives
        ' Nothing.
        Assert.Equal("C Shapes", CDBUtilities.GetTableParentTableNameFromItemName(db, "c10x20"))
        Assert.Null(CDBUtilities.GetTableParentTableNameFromItemName(db, "W99X999"))
    End Sub

    ''' <summary>
    ''' Worked numbers for each unit. Text passes through unchanged. 10 in × 0.0254 gives 0.254 m. 2
    ''' in² × 0.00064516 gives 0.00129032 m². 100 mm³ × 1E-9 gives 1E-7 m³. 50 cm gives 0.5 m. 50
    ''' ksi × about 6.895 gives 344.7 N/mm². 10 lb/ft × about 1.488 gives 14.88 kg/m. An unknown
    ''' unit gives "ERR".
    ''' </summary>
    <Fact>
    Public Sub ConvertsEachUnitGroupToSI()
        Assert.Equal("W14X90", CDBUtilities.Convert2Internal("W14X90", "text"))
        Assert.Equal(0.254F, CSng(CDBUtilities.Convert2Internal("10", "IN")), 5)
        Assert.Equal(0.00129032F, CSng(CDBUtilities.Convert2Internal("2", "IN^2")), 8)
        Assert.Equal(0.0000001F, CSng(CDBUtilities.Convert2Internal("100", "MM^3")), 10)
        Assert.Equal(0.5F, CSng(CDBUtilities.Convert2Internal("50", "CM")), 5)
        Assert.Equal(344.7F, CSng(CDBUtilities.Convert2Internal("50", "KSI")), 1)
        Assert.Equal(14.88F, CSng(CDBUtilities.Convert2Internal("10", "LB/FT")), 2)
        Assert.Equal("ERR", CDBUtilities.Convert2Internal("1", "FURLONG"))
    End Sub

    <Fact>
    Public Sub StartedAloneListsFolderTablesItemsAndValues()
        Dim fi As FileInfo = MakeDatabase()
        Using form As New frmSectionManager
            form.Show()
            ' The location box is filled first, as when a user types the folder, and then the
            ' folder's files are read.
            Member(Of TextBox)(form, "txtDBLocation").Text = fi.DirectoryName
            CallPrivate(form, "ReadDBInfo", fi.Directory, {fi})
            Dim dbs As ListView = Member(Of ListView)(form, "lvwDBNames")
            ' The row shows the database name followed by two counts. The "2/3" matches the two
            ' tables found out of the three referenced in SECTIONS.
            Assert.Equal({"AMERICAN", "2", "2/3"}, dbs.Items(0).SubItems.Cast(Of ListViewItem.ListViewSubItem).Select(Function(s) s.Text))
            ' Selecting the database fills the table list. The assertions below expect the first
            ' table's items and the first item's details to be filled in turn. Details row 1 holds
            ' the D column with its value and unit.
            dbs.Items(0).Selected = True
            Assert.Equal(2, Member(Of ListView)(form, "lvwTableNames").Items.Count)
            Assert.Equal("W12X26", Member(Of ListView)(form, "lvwItemNames").Items(0).Text)
            Dim details As ListViewItem = Member(Of ListView)(form, "lvwItemDetails").Items(1)
            Assert.Equal({"D", "12.2", "IN"}, details.SubItems.Cast(Of ListViewItem.ListViewSubItem).Take(3).Select(Function(s) s.Text))
        End Using
    End Sub

    <Fact>
    Public Sub BrowsingAnotherFolderListsOnlyItsDatabases()
        ' Each call makes its own folder, so the two databases sit apart.
        Dim first As FileInfo = MakeDatabase(), second As FileInfo = MakeDatabase()
        Using form As New frmSectionManager
            form.Show()
            Dim timer As Timer = AnswerDialogs(form, DialogResult.OK)
            For Each fi As FileInfo In {first, second}
                ' Before each click the current directory is set to one database's folder. The
                ' dialog is answered OK, and the assertions below expect the folder chosen to be
                ' that directory.
                ChDir(fi.DirectoryName)
                CallPrivate(form, "btnDBLocation_Click", form, EventArgs.Empty)
            Next
            timer.Stop()
            Assert.Equal(second.DirectoryName, Member(Of TextBox)(form, "txtDBLocation").Text)
            ' After the second browse, only the second folder's database is listed. Its entry in
            ' m_DBItems points at the second file, so the first browse left nothing behind.
            Assert.Equal(1, Member(Of ListView)(form, "lvwDBNames").Items.Count)
            Assert.Equal(second.FullName, Member(Of Dictionary(Of String, CStaadSectionDBItemInfo))(form, "m_DBItems")("AMERICAN").DBFileInfo.FullName)
        End Using
    End Sub

    <Fact>
    Public Sub MapsModelSectionsOntoTheDatabase()
        Dim file As String = Nothing
        ' Member 2 is given a section that no table holds, so one model section maps and one does
        ' not.
        Dim model As CModel = ParseModel(FRAME.Replace("2 PRIS YD 0.4 ZD 0.2", "2 TABLE ST W99X999"), file)
        Using form As New frmMapSections
            ' The fields are set before SetupGUI and ProcessStaadMembers run, the way the form's
            ' caller would provide them.
            SetField(form, "m_2D_elements", model.GetBeamElements)
            SetField(form, "m_DBInfo", Collect(MakeDatabase()))
            CallPrivate(form, "SetupGUI")
            CallPrivate(form, "ProcessStaadMembers", model.GetBeamElements)
            Dim rows As ListView.ListViewItemCollection = Member(Of ListView)(form, "lvwModelDetails").Items
            ' W14X90, used by members 1 and 3, is found in W Shapes and shown green. The unknown
            ' section is marked "Empty" and shown pink.
            Assert.Equal({"AMERICAN", "AMERICAN.mdb", "TABLE", "W14X90", "W Shapes"}, rows(0).SubItems.Cast(Of ListViewItem.ListViewSubItem).Select(Function(s) s.Text))
            Assert.Equal(Color.LightGreen, rows(0).BackColor)
            Assert.Equal("Empty", rows(1).SubItems(4).Text)
            Assert.Equal(Color.LightPink, rows(1).BackColor)
            ' The form is shown before the row is selected. Selecting the row fills rtInfo with
            ' the section's use: 2 of the model's 3 beam elements.
            form.Show()
            rows(0).Selected = True
            Assert.Equal("Section AMERICAN@TABLE@ST@W14X90 is connected to 2 of 3 item(s)", Member(Of RichTextBox)(form, "rtInfo").Text)
        End Using
    End Sub
End Class
