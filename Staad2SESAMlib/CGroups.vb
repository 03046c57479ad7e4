''' <summary>
''' Parses STAAD group definitions from a list of records into named groups of entity numbers, held
''' in a dictionary keyed by upper-case name. ProcessInput walks the records. A keyword line sets
''' the entity type used by the name lines after it. Each name line, together with its continuation
''' lines, is expanded into numbers by the model's parser utilities and added to its group. CGroup
''' keeps a name and its items, and HasItem makes sure each type-and-number pair is stored only once
''' per group.
''' </summary>
Public Class CGroups

    Private m_model As CModel

    Public Sub New(ByVal model As CModel)
        m_model = model
        m_groups = New Dictionary(Of String, CGroup)
    End Sub

    Public Sub AddGroup(ByVal name As String, ByVal group As CGroup)
        ' Keys are upper-cased, so adding a name that differs from an existing key only in case
        ' throws from Dictionary.Add.
        m_groups.Add(name.ToUpper, group)
    End Sub

    ''' <summary>
    ''' A record that starts with this prefix is a group name line.
    ''' </summary>
    Public Const NAME_PREFIX As String = "_"

    Public Const NAME_MAX_LENGTH As Integer = 24

    Private m_groups As Dictionary(Of String, CGroup)

    Public ReadOnly Property Groups() As Dictionary(Of String, CGroup)
        Get
            Return m_groups
        End Get
    End Property

    Public Function HasGroup(ByVal name As String)
        ' This works regardless of case, because every key is stored in upper case.
        Return m_groups.ContainsKey(name.ToUpper)
    End Function

    Public Function ProcessInput(ByVal records As List(Of String)) As CParser.ParsingOutcomeTypes

        ' Read and assign STAAD group data.

        Dim entityType As CGroup.EntityTypes
        Dim groupName As String, group As CGroup
        Dim tokens() As String, tokenB As Text.StringBuilder
        Dim entityList As List(Of Integer)

        ' The first and last records are never examined; with 5 records, only indices 1 to 3 are
        ' processed.
        For i As Integer = 1 To records.Count - 2
            If Not m_model.Parser.ParseUtilities.IsCommentOrBlankRecord(records(i)) Then
                ' InStr returning 1 means the record begins with the keyword. The chosen type
                ' stays in force for every following name line until another keyword or a title
                ' line.
                If InStr(1, records(i), "JOINT") = 1 Then
                    entityType = CGroup.EntityTypes.Joint
                ElseIf InStr(1, records(i), "MEMBER") = 1 Then
                    entityType = CGroup.EntityTypes.Member
                ElseIf InStr(1, records(i), "ELEMENT") = 1 Then
                    entityType = CGroup.EntityTypes.Shell
                ElseIf InStr(1, records(i), "SOLID") = 1 Then
                    entityType = CGroup.EntityTypes.Solid
                ElseIf InStr(1, records(i), "FLOOR") = 1 Then
                    entityType = CGroup.EntityTypes.Floor
                ElseIf InStr(1, records(i), NAME_PREFIX) = 1 Then
                    ' This how it occurs in the SEL file.
                    tokens = Split(records(i), " ")
                    ' The key is the first token, upper-cased and passed through the model's
                    ' WashGenieName with an allowed-character pattern and a replacement.
                    groupName = m_model.WashGenieName(tokens(0).ToUpper, "[A-Za-z0-9_@]", "_")
                    group = Nothing
                    ' An existing group is reused, so a name that appears again adds its items to
                    ' the same group.
                    If m_groups.ContainsKey(groupName) Then
                        group = m_groups(groupName)
                    Else
                        'Merging loads, the same group name can occur twice, but that is OK.
                        group = New CGroup(groupName)
                        m_groups.Add(groupName.ToUpper, group)
                    End If
                    ' Removing the name text and a continuation token leaves only the item list.
                    tokenB = New Text.StringBuilder(m_model.Parser.ParseUtilities.StripContinuationTokens(Replace(records(i), tokens(0), "", 1, -1, vbBinaryCompare).Trim))
                    ' Test for continuation:
                    Do While m_model.Parser.ParseUtilities.IsContinuationRecord(records(i), " -")
                        ' Advancing the loop variable consumes the continuation record, so the For
                        ' loop does not read it again. A continuation mark on the final record
                        ' makes parsing fail.
                        i += 1
                        If i <= records.Count - 1 Then
                            tokenB.Append(" ")
                            tokenB.Append(m_model.Parser.ParseUtilities.StripContinuationTokens(records(i)))
                        Else
                            Return CParser.ParsingOutcomeTypes.ParseFailed
                        End If
                    Loop
                    ' Nothing from the expansion aborts with ParseFailed, and groups already
                    ' filled stay in the dictionary.
                    entityList = m_model.Parser.ParseUtilities.ExpandInputList(
                        tokenB.ToString.Split({" "c}), entityType, Nothing, -1, True)
                    If entityList IsNot Nothing Then
                        For Each child In entityList
                            Dim groupItem As New CGroup.GroupItem(entityType, child)
                            ' Repeated numbers are stored once; a list "5 5" gives a single item.
                            If Not group.HasItem(groupItem) Then
                                group.Items.Add(groupItem)
                            End If
                        Next
                    Else
                        Return CParser.ParsingOutcomeTypes.ParseFailed
                    End If
                Else
                    'It is a title line - and surprisingly STAAD allows geometry in the group definitions
                    entityType = CGroup.EntityTypes.Geometry
                End If
            End If
        Next
        Return CParser.ParsingOutcomeTypes.ParseOK
    End Function

End Class

Public Class CGroup

    Public Sub New(ByVal name As String)
        m_name = name
        m_items = New List(Of GroupItem)
    End Sub

    Private m_name As String

    Public ReadOnly Property Name() As String
        Get
            Return m_name
        End Get
    End Property

    Private m_items As List(Of GroupItem)

    Public ReadOnly Property Items() As List(Of GroupItem)
        Get
            Return m_items
        End Get
    End Property

    Public Structure GroupItem

        Public Sub New(ByVal newType As EntityTypes,
                       ByVal newIndex As Integer)
            Type = newType
            Index = newIndex
        End Sub

        Public Type As EntityTypes
        Public Index As Integer

        ''' <summary>
        ''' This compares type and number; HasItem relies on it for duplicate detection.
        ''' </summary>
        Public Function Equals(ByVal item As GroupItem) As Boolean
            If Type = item.Type AndAlso Index = item.Index Then
                Return True
            Else
                Return False
            End If
        End Function

    End Structure

    ''' <summary>
    ''' The values are distinct powers of two.
    ''' </summary>
    Public Enum EntityTypes As Integer
        None = 0
        Geometry = 1
        Joint = 2
        Member = 4
        Shell = 8
        Solid = 16
        Floor = 32
    End Enum

    Public Function HasItem(ByVal newItem As GroupItem) As Boolean
        ' This is a linear scan, so adding n items to a group costs time proportional to n
        ' squared.
        For Each item In m_items
            If newItem.Equals(item) Then
                Return True
            End If
        Next
        Return False
    End Function

End Class
