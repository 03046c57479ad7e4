' Reads Jet section database files through OLE DB and keeps what they contain. CollectDBInfo opens
' one file and reads its DBInfo table into a key/value dictionary with upper-cased keys. It then
' reads the Field Units table to find which data tables exist and each one's column units, and
' records each table's column names and row count in a CStaadSectionDBItemInfo. The lookup helpers
' search those records, either by the country adjective in DBInfo or by scanning each recorded
' table's StaadName column. GetDBFieldValues fetches one section's row as strings, and
' Convert2Internal rescales a value according to its unit name.
Imports System
Imports Microsoft
Imports System.Data

Imports System.Data.OleDb
Imports System.IO

''' <summary>
''' Read-only holder for one database's results; the dictionaries are stored by reference as passed,
''' so changes the caller makes to them show through these properties.
''' </summary>
Public Class CStaadSectionDBItemInfo
    Private m_DBFileInfo As FileInfo
    Private m_name As String
    Private m_dbInfoItems As Dictionary(Of String, String)
    Private m_tableInfoItems As Dictionary(Of String, CTableInfoItem)
    ''' <summary>
    ''' Counts every Field Units row, including rows whose table was missing and skipped, so it can
    ''' be larger than TableInfoItems.Count.
    ''' </summary>
    Private m_totalRefTableCount As Integer

    Public Sub New(ByVal DBFileInfo As FileInfo, ByVal name As String, ByVal dbInfoItems As Dictionary(Of String, String), ByVal tableInfoItems As Dictionary(Of String, CTableInfoItem), ByVal totalRefTableCount As Integer)
        m_DBFileInfo = DBFileInfo
        m_name = name
        m_dbInfoItems = dbInfoItems
        m_tableInfoItems = tableInfoItems
        m_totalRefTableCount = totalRefTableCount
    End Sub
    Public ReadOnly Property DBFileInfo As FileInfo
        Get
            Return m_DBFileInfo
        End Get
    End Property

    Public ReadOnly Property Name As String
        Get
            Return m_name
        End Get
    End Property


    ''' <summary>
    ''' At least one DB info, namely the country (adjective) can be extracted from here
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property DBInfoItems As Dictionary(Of String, String)
        Get
            Return m_dbInfoItems
        End Get
    End Property

    ''' <summary>
    ''' Returns the tables inside this section DB with all relevant info 
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property TableInfoItems As Dictionary(Of String, CTableInfoItem)
        Get
            Return m_tableInfoItems
        End Get
    End Property

    Public ReadOnly Property TotalRefTableCount As Integer
        Get
            Return m_totalRefTableCount
        End Get
    End Property

End Class

''' <summary>
''' One data table named in Field Units. FieldUnits is filled from that row when the item is built;
''' FieldNames and RowCount stay empty until CollectDBInfo's second pass over the tables.
''' </summary>
Public Class CTableInfoItem
    Public ParentDB As String
    Public Name As String
    Public FieldUnits As List(Of String)
    Public FieldNames As List(Of String)
    Public RowCount As Integer

    Public Sub New(ByVal newParentDB As String, ByVal newName As String, ByVal newFieldUnits As List(Of String))
        Me.ParentDB = newParentDB
        Me.Name = newName
        Me.FieldUnits = newFieldUnits
    End Sub
End Class

Public Class CDBUtilities
    Public Shared Event ShowInfo(ByVal msg As String)
    ''' <summary>
    ''' Both sides are upper-cased, so the match ignores case. The key is also upper-cased because
    ''' CollectDBInfo stores DBInfo column names that way. Databases without the key are skipped.
    ''' The first match in dictionary order is returned, or Nothing if none matches.
    ''' </summary>
    Public Shared Function GetDBInfoItemByCountryAdjective(DBInfo As Dictionary(Of String, CStaadSectionDBItemInfo), infoValue As String) As CStaadSectionDBItemInfo
        infoValue = infoValue.ToUpper
        For Each item In DBInfo.Values
            If item.DBInfoItems.ContainsKey(p_FIELD_KEY_COUNTRY_ADJ.ToUpper) Then
                If item.DBInfoItems.Item(p_FIELD_KEY_COUNTRY_ADJ.ToUpper).ToUpper = infoValue Then
                    Return item
                End If
            Else
                Continue For
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Opens a fresh connection for every table through GetDBItems and returns the first table key
    ''' whose StaadName column holds itemName, ignoring case; Nothing if no table has it. A table
    ''' lacking a StaadName column makes the query throw.
    ''' </summary>
    Public Shared Function GetTableParentTableNameFromItemName(DBInfo As CStaadSectionDBItemInfo, itemName As String) As String
        itemName = itemName.ToUpper
        For Each tableKey In DBInfo.TableInfoItems.Keys
            Dim staadNames = GetDBItems(p_DB_CONNECTION_STRING, DBInfo.DBFileInfo.FullName, tableKey, "StaadName")
            For Each item In staadNames
                If item.ToUpper = itemName Then
                    Return tableKey
                End If
            Next

        Next
        Return Nothing
    End Function
    ''' <summary>
    ''' Adds one entry to dbItems keyed by dbName; a name already present throws. The connection is
    ''' closed also when a step fails.
    ''' </summary>
    Public Shared Sub CollectDBInfo(connectionStr As String, dbName As String, ByVal fi As System.IO.FileInfo, ByRef dbItems As Dictionary(Of String, CStaadSectionDBItemInfo))
        'Collect info about the table and the DB
        Dim dbComm As OleDbCommand
        Dim dbConn As OleDbConnection
        Dim dbReader As OleDbDataReader
        Dim sqlQuery As String

        Dim refTablesCount As Integer
        Dim DBInfoItems As Dictionary(Of String, String)
        Dim FieldNames As List(Of String)
        Dim refTableFieldUnits As New Dictionary(Of String, CTableInfoItem)

        ' The connection string prefix ends in "Data Source=", so the file path is appended
        ' directly; Open sits before the Try, so a failed open never reaches Finally.
        dbConn = New OleDbConnection(connectionStr & fi.FullName)
        dbConn.Open()
        Try

            'Get DBinfo
            sqlQuery = "SELECT * FROM [DBInfo]"
            dbComm = New OleDbCommand(sqlQuery, dbConn)
            dbReader = dbComm.ExecuteReader()
            DBInfoItems = New Dictionary(Of String, String)
            FieldNames = CDBUtilities.GetFieldNamesFromSchema(dbReader.GetSchemaTable)

            ' Each column of a DBInfo row becomes one entry, and a row stops at its first null
            ' column; a second row repeats the same keys and makes Add throw.
            While dbReader.Read
                For fNameIx As Integer = 0 To dbReader.FieldCount - 1
                    If Information.IsDBNull(dbReader.Item(fNameIx)) Then
                        'Madonna! DBInfo should always be filled in 100%
                        Exit For
                    Else
                        DBInfoItems.Add(FieldNames.Item(fNameIx).ToUpper, CType(dbReader.Item(fNameIx), String))
                    End If
                Next fNameIx
            End While
            dbReader.Close()

            '1) Sections may reference different tables "Field Units"
            sqlQuery = "SELECT * FROM [Field Units]"
            dbComm = New OleDbCommand(sqlQuery, dbConn)
            dbReader = dbComm.ExecuteReader()
            refTablesCount = 0
            While dbReader.Read()
                refTablesCount += 1
                Dim unitsOk As Boolean = True
                Dim parentTable As String = Nothing
                Dim fieldUnits As New List(Of String)
                For fieldIx As Integer = 0 To dbReader.FieldCount - 1
                    ' Column 0 names the data table and the later columns hold its units until the
                    ' first null, e.g. "HEA", "mm", "mm^2", Null gives units ["mm", "mm^2"].
                    If fieldIx = 0 Then
                        parentTable = CType(dbReader.Item(fieldIx), String)
                        ' A table that is missing is reported through ShowInfo and left out of the
                        ' result, but refTablesCount was already incremented for it.
                        If Not CDBUtilities.DoesTableExist(dbConn, parentTable) Then
                            unitsOk = False 'If table refers to a non-existing table
                            RaiseEvent ShowInfo("Table [" & parentTable & "] in DB [" & dbName & "] not found!")
                            Exit For
                        End If
                    Else
                        If Information.IsDBNull(dbReader.Item(fieldIx)) Then
                            Exit For
                        Else
                            fieldUnits.Add(CType(dbReader.Item(fieldIx), String))
                        End If
                    End If
                Next fieldIx
                If unitsOk Then 'Only add if parent table exist! Avoid referencing table inside another table
                    ' The same table named twice in Field Units makes Add throw.
                    refTableFieldUnits.Add(parentTable, New CTableInfoItem(dbName, parentTable, fieldUnits))
                End If
            End While

            'We need to collect field name too
            For Each infoItem As CTableInfoItem In refTableFieldUnits.Values
                sqlQuery = "SELECT * FROM [" & infoItem.Name & "]"
                dbComm = New OleDbCommand(sqlQuery, dbConn)
                ' Only one reader may be open per connection, so the Field Units reader, and then
                ' each previous table's reader, is closed before the next ExecuteReader.
                dbReader.Close()
                dbReader = dbComm.ExecuteReader()
                refTableFieldUnits.Item(infoItem.Name).FieldNames = GetFieldNamesFromSchema(dbReader.GetSchemaTable)
                Dim recordCount As Integer = 0
                ' The row count is found by reading every row, because the reader gives no count
                ' up front.
                While dbReader.Read
                    recordCount += 1
                End While
                infoItem.RowCount = recordCount
            Next
            ' Closes the last table's reader, or the Field Units reader when no table passed the
            ' existence check.
            dbReader.Close()
        Finally
            dbConn.Close()
        End Try
        ' Reached only when every read succeeded and the connection is closed, so a failure leaves
        ' dbItems unchanged.
        dbItems.Add(dbName, New CStaadSectionDBItemInfo(fi, dbName, DBInfoItems, refTableFieldUnits, refTablesCount))
    End Sub
    ''' <summary>
    ''' GetSchemaTable gives one row per result column in result order, so reading the "ColumnName"
    ''' cell of each row lists the column names.
    ''' </summary>
    Public Shared Function GetFieldNamesFromSchema(schemaTable As DataTable, Optional ByVal key As String = "ColumnName") As List(Of String)
        Dim rtnValue As New List(Of String)
        Dim dRow As DataRow
        For Each dRow In schemaTable.Rows
            rtnValue.Add(dRow(key).ToString)
        Next
        Return rtnValue
    End Function

    ''' <summary>
    ''' Returns one column's values from every row as strings, using its own connection. fieldName
    ''' is inserted into the SQL as written, while the table name is bracketed. With a single
    ''' column, null cells are simply skipped: "HE100A", Null, "HE120A" gives ["HE100A", "HE120A"].
    ''' </summary>
    Public Shared Function GetDBItems(ByVal connectionStr As String, ByVal dbPath As String, ByVal tblName As String, ByVal fieldName As String) As List(Of String)
        Dim aConnection As New OleDbConnection(connectionStr & dbPath)
        aConnection.Open()
        Try
            Dim aCommand As OleDbCommand
            Dim aDataReader As OleDbDataReader
            Dim sqlStatement As String = "SELECT " & fieldName & " FROM [" & tblName & "]"
            aCommand = New OleDbCommand(sqlStatement, aConnection)
            aDataReader = aCommand.ExecuteReader()
            Dim rtnValue As New List(Of String)
            Dim i As Integer
            While aDataReader.Read
                For i = 0 To aDataReader.FieldCount - 1
                    If Information.IsDBNull(aDataReader.Item(i)) Then
                        Exit For
                    Else
                        rtnValue.Add(CType(aDataReader.Item(i), String))
                    End If
                Next
            End While
            aDataReader.Close()
            Return rtnValue
        Finally
            aConnection.Close()
        End Try
    End Function

    ''' <summary>
    ''' The fieldName argument is the StaadName value to match. It is bound to the positional "?"
    ''' (Nothing becomes an empty string). All columns of the matching rows come back in one flat
    ''' list, and each row stops at its first null column, so later columns of that row are dropped.
    ''' </summary>
    Public Shared Function GetDBFieldValues(ByVal connectionStr As String, ByVal dbPath As String, ByVal tblName As String, ByVal fieldName As String) As List(Of String)
        Dim aConnection As New OleDbConnection(connectionStr & dbPath)
        aConnection.Open()
        Try
            Dim aCommand As OleDbCommand
            Dim aDataReader As OleDbDataReader
            Dim sqlStatement As String = "SELECT * FROM [" & tblName & "] WHERE StaadName=?"
            aCommand = New OleDbCommand(sqlStatement, aConnection)
            aCommand.Parameters.AddWithValue("@StaadName", If(fieldName, String.Empty))
            aDataReader = aCommand.ExecuteReader()
            Dim rtnValue As New List(Of String)
            Dim k As Integer

            While aDataReader.Read
                For k = 0 To aDataReader.FieldCount - 1
                    If Information.IsDBNull(aDataReader.Item(k)) Then
                        Exit For
                    Else
                        rtnValue.Add(aDataReader.Item(k).ToString)
                    End If
                Next
            End While
            aDataReader.Close()
            Return rtnValue
        Finally
            aConnection.Close()
        End Try
    End Function

    Public Shared Function DoesTableExist(connection As OleDbConnection, tableName As String) As Boolean
        Dim tableTable As DataTable
        Dim dv As DataView

        ' Reads the provider's Tables schema collection and filters it by TABLE_NAME through a
        ' DataView row filter.
        tableTable = connection.GetSchema("Tables")

        dv = tableTable.DefaultView
        dv.RowFilter = String.Format("TABLE_NAME='{0}'", tableName)
        Return dv.Count > 0
    End Function

    ''' <summary>
    ''' The unit is matched in upper case, and an unknown unit returns the text "ERR" instead of
    ''' throwing. Values pass through Single, so precision is that of Single, and a non-numeric item
    ''' throws on conversion.
    ''' </summary>
    Public Shared Function Convert2Internal(item As String, unit As String) As String
        Select Case unit.ToUpper
            Case "NUMBER", "TEXT", "DEG"
                Return item
            Case "IN"
                Return (CType(item, Single) * 0.0254F).ToString
            Case "IN^2", "IN^3", "IN^4", "IN^5", "IN^6"
                Dim parts() As String = unit.Split("^")
                ' The exponent is the text after "^", so "IN^4" scales the value by the unit
                ' factor to the power 4.
                Return (CType(item, Single) * 0.0254F ^ CType(parts(1), Single)).ToString
            Case "MM^2", "MM^3", "MM^4", "MM^5", "MM^6"
                Dim parts() As String = unit.Split("^")
                ' ^ binds tighter than /, so the power is taken first: 2000000 in MM^4 gives 2e6 /
                ' 1000^4 = 2e-6.
                Return (CType(item, Single) / 1000 ^ CType(parts(1), Single)).ToString
            Case "CM^2", "CM^3", "CM^4", "CM^5", "CM^6"
                Dim parts() As String = unit.Split("^")
                Return (CType(item, Single) / 100 ^ CType(parts(1), Single)).ToString
            Case "KSI"
                Return (CType(item, Single) * 0.0044482965F / 0.0006451599844062329).ToString
            Case "LB/FT"
                Return (CType(item, Single) * 1.488189F).ToString
            Case "MM"
                ' Millimetres to metres, e.g. 250 gives 0.25.
                Return (CType(item, Single) / 1000).ToString
            Case "CM"
                Return (CType(item, Single) / 100).ToString
            ' KG/M and M^2/M pass through unchanged, like NUMBER, TEXT and DEG.
            Case "KG/M"
                Return item
            Case "M^2/M"
                Return item
            Case Else
                Return "ERR"
        End Select
    End Function

End Class
