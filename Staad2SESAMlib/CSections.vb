' Reads member-property records of a structural input deck, builds section objects from them,
' assigns those objects to members, and maps sections back to constructor-style text.
' ProcessUserTableInput must run before any UPTABLE reference reaches ProcessStandardTableInput,
' because that branch only looks up sections already stored in m_upTables by table number and
' name. Table, prismatic and tapered inputs are instead encoded as an '@'-separated key (country,
' kind, then payload fields), and the first section for each distinct key is kept in m_sections.
' BestGuessGenieSection later splits that same key apart again to rebuild dimensions, and returns
' a default text for anything it cannot read.
Imports TelreTia

''' <summary>
''' Owns both section stores for one model. The read-only properties hand out the dictionaries
''' themselves, so callers can add to or remove from them.
''' </summary>
Public Class CSections
    ''' <summary>
    ''' Supplies the parser helpers, the unit conversions and the element collection whose members
    ''' receive the sections.
    ''' </summary>
    Private m_model As CModel
    ''' <summary>
    ''' Keyed by the composite key built in ProcessStandardTableInput, e.g.
    ''' EUROPEAN@TABLE@ST@HE300A. Only the first section created for a key is stored, and later
    ''' equal keys are not re-added.
    ''' </summary>
    Private m_sections As Dictionary(Of String, CSectionBaseClass) '  standard sections
    ''' <summary>
    ''' The outer key is the user table number (1 to 99) from a TABLE header. The inner key is the
    ''' section name, prefixed with UP when it starts with a digit. The dictionary is never cleared,
    ''' so defining the same table number twice makes Dictionary.Add throw.
    ''' </summary>
    Private m_upTables As Dictionary(Of Integer, Dictionary(Of String, CSectionBaseClass)) 'key: table index
    '
    Public Enum SectionTypes
        ''' <summary>
        ''' Standard marks sections built from the '@' key. The other values come from user tables:
        ''' they choose the constructor in ProcessUserTableInput and the delegation branch in
        ''' BestGuessGenieSection.
        ''' </summary>
        Standard = 0
        WideFlange = 1
        Channel = 2
        Angle = 3
        DoubleAngle = 4
        Tee = 5
        Pipe = 6
        Tube = 7
        General = 8
        Isection = 9
        Prismatic = 10
    End Enum
    '
    Private Const m_SECTION_TYPE_WIDE_FLANGE As String = "WIDE FLANGE"
    Private Const m_SECTION_TYPE_CHANNEL As String = "CHANNEL"
    Private Const m_SECTION_TYPE_ANGLE As String = "ANGLE"
    Private Const m_SECTION_TYPE_DOUBLE_ANGLE As String = "DOUBLE ANGLE" 'blank?
    Private Const m_SECTION_TYPE_TEE As String = "TEE"
    Private Const m_SECTION_TYPE_PIPE As String = "PIPE"
    Private Const m_SECTION_TYPE_TUBE As String = "TUBE"
    Private Const m_SECTION_TYPE_GENERAL As String = "GENERAL"
    Private Const m_SECTION_TYPE_I_SECTION As String = "ISECTION"
    Private Const m_SECTION_TYPE_PRISMATIC As String = "PRISMATIC"
    '
    Private Const m_SECTION_NAME_MAX_LENGTH As Integer = 36
    Private Const m_TABLE_NAME_MAX_LENGTH As Integer = 36
    ''' <summary>
    ''' Inclusive bounds, checked both when a table is defined and when UPTABLE refers to it.
    ''' </summary>
    Private Const m_USR_TABLE_MIN_INDEX As Integer = 1
    Private Const m_USR_TABLE_MAX_INDEX As Integer = 99
    '
    Public Enum CountryCodes
        ''' <summary>
        ''' The member names become the first key field through ToString.ToUpper, so renaming a
        ''' member changes every generated key; e.g. European gives EUROPEAN. BestGuessGenieSection
        ''' then tests the first three letters of that field.
        ''' </summary>
        American = 1
        Australian = 2
        British = 3
        Canadian = 4
        Chinese = 5
        Dutch = 6
        European = 7
        French = 8
        German = 9
        Indian = 10
        Japanese = 11
        Korean = 12
        Mexican = 13
        Russian = 14
        Safrican = 15
        Spanish = 16
        Venezuelan = 17
    End Enum
    '
    Public Sub New(ByVal model As CModel)
        ' Both stores start empty. Nothing is parsed until the Process methods are called.
        m_model = model
        m_sections = New Dictionary(Of String, CSectionBaseClass)
        '
        ' key: table index
        m_upTables = New Dictionary(Of Integer, Dictionary(Of String, CSectionBaseClass))
    End Sub
    '
    Public Function ProcessStandardTableInput(ByVal inputRecord As String, ByVal input As String) As CParser.ParsingOutcomeTypes
        Dim parseRecord As String
        Dim country As CountryCodes
        Dim words As String()
        '
        parseRecord = inputRecord.Trim
        '
        ' set country code. Check if result is nothing 
        '
        ' table name is entered in Staad as: AMERICAN, INDIAN ETC.
        ' In order to make a more self-descriptive section name we append the country code in front of the table name
        '
        words = parseRecord.Split(" "c)
        '
        If (InStr(1, words(2), "AME", CompareMethod.Binary) = 1) Then
            country = CountryCodes.American
        ElseIf (InStr(1, words(2), "AUS", CompareMethod.Binary) = 1) Then
            country = CountryCodes.Australian
        ElseIf (InStr(1, words(2), "BRI", CompareMethod.Binary) = 1) Then
            country = CountryCodes.British
        ElseIf (InStr(1, words(2), "CAN", CompareMethod.Binary) = 1) Then
            country = CountryCodes.Canadian
        ElseIf (InStr(1, words(2), "CHI", CompareMethod.Binary) = 1) Then
            country = CountryCodes.Chinese
        ElseIf (InStr(1, words(2), "DUT", CompareMethod.Binary) = 1) Then
            country = CountryCodes.Dutch
        ElseIf (InStr(1, words(2), "EUR", CompareMethod.Binary) = 1) Then
            country = CountryCodes.European
        ElseIf (InStr(1, words(2), "FRE", CompareMethod.Binary) = 1) Then
            country = CountryCodes.French
        ElseIf (InStr(1, words(2), "GER", CompareMethod.Binary) = 1) Then
            country = CountryCodes.German
        ElseIf (InStr(1, words(2), "IND", CompareMethod.Binary) = 1) Then
            country = CountryCodes.Indian
        ElseIf (InStr(1, words(2), "JAP", CompareMethod.Binary) = 1) Then
            country = CountryCodes.Japanese
        ElseIf (InStr(1, words(2), "KOR", CompareMethod.Binary) = 1) Then
            country = CountryCodes.Korean
        ElseIf (InStr(1, words(2), "MEX", CompareMethod.Binary) = 1) Then
            country = CountryCodes.Mexican
        ElseIf (InStr(1, words(2), "RUS", CompareMethod.Binary) = 1) Then
            country = CountryCodes.Russian
        ElseIf (InStr(1, words(2), "SAF", CompareMethod.Binary) = 1) Then
            country = CountryCodes.Safrican
        ElseIf (InStr(1, words(2), "SPA", CompareMethod.Binary) = 1) Then
            country = CountryCodes.Spanish
        ElseIf (InStr(1, words(2), "VEN", CompareMethod.Binary) = 1) Then
            country = CountryCodes.Venezuelan
        End If
        '
        ' a typical statement may be one of the following:
        '
        ' 2189. MEMBER PROPERTY
        ' 2190. 9 TO 11 PRI YD 0.5 ZD 0.5
        ' 2191.  1 TO 5 8 PRI YD 0.257000 ZD 0.457400
        ' 2192.  6 TO 7 21 TO 24 PRI YD 0.45 ZD 0.65
        ' 2193. MEMBER PROPERTY USERTAB
        ' 2194.  26 27 57 TO 64 89 TO 96 TAB ST TY1  TABLE IPE200
        '
        Dim sectionName As String
        Dim words2 As String()
        Dim command As String
        Dim c1 As Integer
        Dim buffer As List(Of Integer)
        Dim sb As System.Text.StringBuilder
        '
        ' process table
        ' the standard Staad tables are INDIAN, INDIAN-M, AMERICAN, BRITISH etc.
        ' prefix the table name with the country code
        '
        words = Split(CUtilities.CondenseWhiteSpace(m_model.Parser.ParseUtilities.StripContinuationTokens(input), 1), ";")
        '
        For i As Integer = 0 To words.Length - 1
            '
            command = words(i)
            ' Before this point the input has had its continuation tokens stripped and its
            ' whitespace condensed, and it has been cut at each ';'. Each piece is now tokenized
            ' on spaces.
            words2 = CUtilities.SplitAtoms(command, " ")
            ' Reset for each command and passed to ExpandInputList together with the stop words.
            ' The code after the call reads words2(c1) as the keyword token, and words2(c1 + 1)
            ' onwards as its arguments.
            c1 = 0
            '
            buffer = m_model.Parser.ParseUtilities.ExpandInputList(words2, CGroup.EntityTypes.Member,
                New List(Of String)({"UPTABLE", "TAB", "TAP", "PRI"}), c1, True)
            '
            sb = New System.Text.StringBuilder
            ' Every command starts its key with the upper-cased country and '@'. The UPTABLE
            ' branch below never reads sb, so this prefix has no effect there.
            sb.Append(country.ToString.ToUpper)
            sb.Append("@")
            '
            ' example:
            '
            ' 2594=MEMBER PROPERTY UPTABLE 6 1 UP2
            '
            If (InStr(1, words2(c1), "UPTABLE", CompareMethod.Binary) = 1) Then
                '
                Dim tableIndex As Integer
                '
                tableIndex = CInt(words2(c1 + 1))
                '
                If (tableIndex >= Me.m_USR_TABLE_MIN_INDEX AndAlso tableIndex <= Me.m_USR_TABLE_MAX_INDEX) Then
                    ' The token after the table number is the section name. It must equal a key
                    ' that ProcessUserTableInput stored, and the same rule applies: a name
                    ' starting with a digit is prefixed with UP, e.g. 1 becomes UP1.
                    sectionName = words2(c1 + 2)
                    '
                    If IsNumeric(sectionName.Substring(0, 1)) Then
                        '
                        ' section names should never be terminated with numbers
                        '
                        sectionName = "UP" & sectionName
                    End If
                    '
                    If m_upTables.ContainsKey(tableIndex) AndAlso m_upTables(tableIndex).ContainsKey(sectionName) Then
                        Dim sectionTable As CSectionBaseClass
                        '
                        ' obtain the section from the user-provided section table
                        '
                        sectionTable = m_upTables(tableIndex).Item(sectionName)
                        '
                        For Each elementIndex As Integer In buffer
                            ' Each member in the expanded list receives the same stored instance,
                            ' and any section it had before is replaced. CType throws
                            ' InvalidCastException if an index refers to an element that is not a
                            ' CMember.
                            CType(m_model.Elements.Item(elementIndex), CMember).Section = sectionTable
                        Next
                        '
                    Else
                        ' A missing table or missing name shows a modal warning and ends the whole
                        ' call. Commands later in input are not processed.
                        MsgBox("Section " & sectionName & " not found in user provided table " & tableIndex.ToString,
                                vbExclamation)
                        Return CParser.ParsingOutcomeTypes.ParseFailed
                    End If
                    '
                Else
                    Return CParser.ParsingOutcomeTypes.ParseFailed
                End If
                '
            Else
                ' Matched by prefix at position 1, so both TAB and TABLE land here. UPTABLE was
                ' already handled above, and TAP does not begin with TAB.
                If (InStr(1, words2(c1), "TAB", CompareMethod.Binary) = 1) Then
                    '
                    sb.Append("TABLE")
                    sb.Append("@")
                    ' The token after TAB is the table kind (e.g. ST). It becomes the third key
                    ' field, which BestGuessGenieSection later tests for ST.
                    sb.Append(words2(c1 + 1))
                    sb.Append("@")
                    '
                    ' concatenate the remaining part of the string
                    '
                    Dim sb2 As System.Text.StringBuilder
                    sb2 = New System.Text.StringBuilder
                    ' The tokens that remain are joined with underscores, so a designation spread
                    ' over several tokens stays one key field. For example, tokens ST TY1 TABLE
                    ' IPE200 after TAB give the fields ST and TY1_TABLE_IPE200.
                    For j As Integer = c1 + 2 To words2.Length - 1
                        '
                        If (sb2.Length > 0) Then
                            sb2.Append("_")
                        End If
                        '
                        sb2.Append(words2(j))
                    Next
                    '
                    sb.Append(sb2.ToString)
                    '
                ElseIf (InStr(1, words2(c1), "PRI", CompareMethod.Binary) = 1) Then
                    '
                    If (InStr(1, words2(c1 + 1), "ROU", CompareMethod.Binary) = 1) Then
                        '
                        ' ignore ROUGH.
                        ' existing elements with normal section will be updated in the property matching routine
                        '
                        Return CParser.ParsingOutcomeTypes.ParseNotRecognized
                    Else
                        ' -1 means the property was not given. PrismaticData clamps the six area
                        ' and inertia values to 0, but keeps -1 for YD, ZD, YB and ZB.
                        Dim rAX As Single = -1.0F
                        Dim rIX As Single = -1.0F
                        Dim rIY As Single = -1.0F
                        Dim rIZ As Single = -1.0F
                        Dim rAY As Single = -1.0F
                        Dim rAZ As Single = -1.0F
                        Dim rYD As Single = -1.0F
                        Dim rZD As Single = -1.0F
                        Dim rYB As Single = -1.0F
                        Dim rZB As Single = -1.0F
                        '
                        ' prismatic
                        ' parse values
                        '
                        For j As Integer = c1 + 1 To words2.Length - 1 Step 2
                            '
                            If (InStr(1, words2(j).ToUpper, "AX", CompareMethod.Binary) = 1) Then
                                ' Tokens after PRI are read as name/value pairs, with the name
                                ' matched by prefix after upper-casing. Areas and inertias are
                                ' multiplied by unit factors, while depths go through LengthIn. An
                                ' odd number of tokens makes words2(j + 1) go out of range and
                                ' throw. For example, PRI YD 0.5 ZD 0.5 sets only rYD and rZD.
                                rAX = m_model.UnitManager.AreaFactorIn * CSng(words2(j + 1))
                            ElseIf (InStr(1, words2(j).ToUpper, "IX", CompareMethod.Binary) = 1) Then
                                rIX = Me.m_model.UnitManager.MomentOfInertiaIn * CSng(words2(j + 1))
                            ElseIf (InStr(1, words2(j).ToUpper, "IY", CompareMethod.Binary) = 1) Then
                                rIY = Me.m_model.UnitManager.MomentOfInertiaIn * CSng(words2(j + 1))
                            ElseIf (InStr(1, words2(j).ToUpper, "IZ", CompareMethod.Binary) = 1) Then
                                rIZ = Me.m_model.UnitManager.MomentOfInertiaIn * CSng(words2(j + 1))
                            ElseIf (InStr(1, words2(j).ToUpper, "AY", CompareMethod.Binary) = 1) Then
                                rAY = Me.m_model.UnitManager.AreaFactorIn * CSng(words2(j + 1))
                            ElseIf (InStr(1, words2(j).ToUpper, "AZ", CompareMethod.Binary) = 1) Then
                                rAZ = Me.m_model.UnitManager.AreaFactorIn * CSng(words2(j + 1))
                            ElseIf (InStr(1, words2(j).ToUpper, "YD", CompareMethod.Binary) = 1) Then
                                rYD = m_model.UnitManager.LengthIn(CSng(words2(j + 1)))
                            ElseIf (InStr(1, words2(j).ToUpper, "ZD", CompareMethod.Binary) = 1) Then
                                rZD = m_model.UnitManager.LengthIn(CSng(words2(j + 1)))
                            ElseIf (InStr(1, words2(j).ToUpper, "YB", CompareMethod.Binary) = 1) Then
                                rYB = m_model.UnitManager.LengthIn(CSng(words2(j + 1)))
                            ElseIf (InStr(1, words2(j).ToUpper, "ZB", CompareMethod.Binary) = 1) Then
                                rZB = m_model.UnitManager.LengthIn(CSng(words2(j + 1)))
                            Else
                                ' An unknown property name throws instead of returning
                                ' ParseFailed, so the caller gets an exception rather than a parse
                                ' outcome.
                                Throw New Exception(
                                "CCommandProcessor.ProcessMember error: incorrect prismatic data input: " & input)
                            End If
                        Next
                        '
                        Dim data As PrismaticData
                        '
                        data = New PrismaticData(rYD, rZD, rYB, rZB, rAX, rIX, rIY, rIZ, rAY, rAZ)
                        ' Builds country@PRISMATIC@ followed by the ten values from Formatted. For
                        ' example, YD 0.5 ZD 0.5, with LengthIn leaving 0.5 unchanged, gives
                        ' 0.5_0.5_-1_-1_0_0_0_0_0_0. BestGuessGenieSection does not decode this
                        ' kind and returns its default for it.
                        sb.Append(m_SECTION_TYPE_PRISMATIC)
                        sb.Append("@")
                        sb.Append(data.Formatted)
                    End If
                    '
                ElseIf (InStr(1, words2(c1), "TAP", CompareMethod.Binary) = 1) Then
                    '
                    Dim nWords As Integer
                    Dim tapered As TaperedData
                    '
                    ' tapered I-section or pipe
                    ' YD_ZD_YB_ZB_tw==>YD_ZD_YB_ZB_tw_tfu_bfu_tfl_bfl
                    '
                    nWords = words2.Length - c1 - 1
                    '
                    If (nWords = 7) Then
                        ' nWords counts the tokens after TAP. Seven, six or five values are passed
                        ' by position: start depth, web thickness, end depth, top flange width and
                        ' thickness, then the optional bottom flange width and thickness. Any
                        ' other count throws.
                        tapered = New TaperedData(
                            m_model.UnitManager.LengthIn(CSng(words2(c1 + 1))),
                            m_model.UnitManager.LengthIn(CSng(words2(c1 + 2))),
                            m_model.UnitManager.LengthIn(CSng(words2(c1 + 3))),
                            m_model.UnitManager.LengthIn(CSng(words2(c1 + 4))),
                            m_model.UnitManager.LengthIn(CSng(words2(c1 + 5))),
                            m_model.UnitManager.LengthIn(CSng(words2(c1 + 6))),
                            m_model.UnitManager.LengthIn(CSng(words2(c1 + 7)))
                        )
                    ElseIf (nWords = 6) Then
                        ' With six values the bottom flange thickness is left at -1, and the
                        ' TaperedData constructor replaces it with the top flange thickness.
                        tapered = New TaperedData(
                            m_model.UnitManager.LengthIn(CSng(words2(c1 + 1))),
                            m_model.UnitManager.LengthIn(CSng(words2(c1 + 2))),
                            m_model.UnitManager.LengthIn(CSng(words2(c1 + 3))),
                            m_model.UnitManager.LengthIn(CSng(words2(c1 + 4))),
                            m_model.UnitManager.LengthIn(CSng(words2(c1 + 5))),
                            m_model.UnitManager.LengthIn(CSng(words2(c1 + 6)))
                        )
                    ElseIf (nWords = 5) Then
                        ' With five values both bottom flange fields are copied from the top
                        ' flange inside TaperedData.
                        tapered = New TaperedData(
                            m_model.UnitManager.LengthIn(CSng(words2(c1 + 1))),
                            m_model.UnitManager.LengthIn(CSng(words2(c1 + 2))),
                            m_model.UnitManager.LengthIn(CSng(words2(c1 + 3))),
                            m_model.UnitManager.LengthIn(CSng(words2(c1 + 4))),
                            m_model.UnitManager.LengthIn(CSng(words2(c1 + 5)))
                        )
                    Else
                        Throw New Exception(
                                "CCommandProcessor.ProcessMember error: incorrect tapered data input: " & input)
                    End If
                    '
                    sb.Append("TAPERED") 'BRITISH@TAP@1ST@HE1000_1ST_HE1000_329.6_11.9_1_120.2_11.9_1
                    sb.Append("@")
                    sb.Append(tapered.Formatted)
                    '
                Else
                    '
                    ' invalid section. 
                    '
                    Return CParser.ParsingOutcomeTypes.ParseFailed
                End If
                '
                ' create new standard section with table name and table input
                '
                Dim key As String
                Dim newSection As CSectionStandard
                '
                key = sb.ToString
                ' A new CSectionStandard is built on every command. It goes into m_sections only
                ' when the key is new, but the members below are always given this new instance.
                newSection = New CSectionStandard(m_model, key)
                '
                If Not (m_sections.ContainsKey(key)) Then
                    m_sections.Add(key, newSection)
                End If
                '
                For Each elementIndex As Integer In buffer
                    ' If a member appears in several commands, the last command to list it decides
                    ' its section.
                    CType(m_model.Elements.Item(elementIndex), CMember).Section = newSection
                Next
            End If
        Next
        '
        Return CParser.ParsingOutcomeTypes.ParseOK
        '
    End Function
    '
    Private Sub DumpItems(ByVal items As List(Of Integer))
        '
        For Each item As Integer In items
        Next
        '
    End Sub
    '
    Public Function ProcessUserTableInput(ByVal records As List(Of String)) As CParser.ParsingOutcomeTypes
        ' ----------------------------------------------------------------------------------------------
        ' Read user tabled section definitions
        '
        ' Here is an example:
        '
        '1959. 
        '1960. MEMBER PROPERTY USERTAB
        '1961. TABLE ST UP2
        'UP2  TABLE
        '1962.     1 X 0.1 Y 0.1 X 0.1 Y 0.1
        'UP1  TABLE
        '1963.     2 X 0.2 Y 0.2 X 0.2 Y 0.2
        'UP3  TABLE
        '1964.     3 X 0.3 Y 0.3 X 0.3 Y 0.3
        'UP4  TABLE
        '1965.     4 X 0.4 Y 0.4 X 0.4 Y 0.4
        '1966. END TABLE
        '
        ' 2594=MEMBER PROPERTY UPTABLE 6 1 UP2
        ' ----------------------------------------------------------------------------------------------
        '
        Dim i As Integer
        '
        ' skip title record
        '
        ' process the records, starting on the second record
        '
        i = 1
        ' records(0) is a title and is skipped. Each pass of this loop starts on a TABLE header,
        ' and the inner loop moves i forward. The list must contain an END record, because reading
        ' past its end makes the List indexer throw ArgumentOutOfRangeException.
        Do
            '
            If (InStr(1, records(i), "TAB", CompareMethod.Binary) = 1) Then
                '
                Dim words As String()
                Dim tableInputIndex As Integer
                '
                '
                Dim words2 As String()
                Dim sectionType As SectionTypes
                Dim sectionTable As Dictionary(Of String, CSectionBaseClass)
                Dim sectionName As String
                Dim obj As CSectionBaseClass
                '
                ' start of the table. words(2) contains the section type
                'TABLE ST TY1  UP2
                '
                words = records(i).Split(" "c)
                '
                ' get table index
                '
                tableInputIndex = CInt(words(1))
                '
                If (tableInputIndex >= Me.m_USR_TABLE_MIN_INDEX AndAlso _
                    tableInputIndex <= Me.m_USR_TABLE_MAX_INDEX) Then
                    '
                    ' skip to the next record and find the type of section specified from here on
                    '
                    If (words.Length > 2) Then
                        ' also the table name is entered here. That is, this line is: TABLE UPTABLE 2 UP2.
                        ' this syntax is NOT supported, as we do not know what to do with the table
                        ' name. Each individual section name is the fourth word of every line.
                        Return CParser.ParsingOutcomeTypes.ParseFailed
                    End If
                    '
                    ' create a new table
                    sectionTable = New Dictionary(Of String, CSectionBaseClass)
                    ' The table is registered before its sections are read, so a failure part way
                    ' through leaves a partly filled table in m_upTables. A repeated table number
                    ' throws ArgumentException here.
                    m_upTables.Add(tableInputIndex, sectionTable)
                    '
                    If (InStr(records(i + 1), "UNI", CompareMethod.Binary) = 1) Then
                        ' skip to the next record and apply units within the current scope
                        i += 1
                        ' A record starting with UNI directly after the header goes to the command
                        ' processor before any section constructor runs, so the constructors below
                        ' read their values under the units it sets.
                        Me.m_model.Parser.CommandProcessor.ProcessUnits(Split(records(i), " "))
                    End If
                    '
                    i += 1
                    '
                    If (InStr(1, records(i), m_SECTION_TYPE_WIDE_FLANGE, CompareMethod.Binary) = 1) Then
                        ' The type record fixes the constructor for every section until the next
                        ' TABLE header. An unrecognised type returns ParseFailed.
                        sectionType = SectionTypes.WideFlange
                    ElseIf (InStr(1, records(i), m_SECTION_TYPE_CHANNEL, CompareMethod.Binary) = 1) Then
                        sectionType = SectionTypes.Channel
                    ElseIf (InStr(1, records(i), m_SECTION_TYPE_ANGLE, CompareMethod.Binary) = 1) Then
                        sectionType = SectionTypes.Angle
                    ElseIf (InStr(1, records(i), m_SECTION_TYPE_DOUBLE_ANGLE, CompareMethod.Binary) = 1) Then
                        sectionType = SectionTypes.DoubleAngle
                    ElseIf (InStr(1, records(i), m_SECTION_TYPE_TEE, CompareMethod.Binary) = 1) Then
                        sectionType = SectionTypes.Tee
                    ElseIf (InStr(1, records(i), m_SECTION_TYPE_PIPE, CompareMethod.Binary) = 1) Then
                        sectionType = SectionTypes.Pipe
                    ElseIf (InStr(1, records(i), m_SECTION_TYPE_TUBE, CompareMethod.Binary) = 1) Then
                        sectionType = SectionTypes.Tube
                    ElseIf (InStr(1, records(i), m_SECTION_TYPE_GENERAL, CompareMethod.Binary) = 1) Then
                        sectionType = SectionTypes.General
                    ElseIf (InStr(1, records(i), m_SECTION_TYPE_I_SECTION, CompareMethod.Binary) = 1) Then
                        sectionType = SectionTypes.Isection
                    ElseIf (InStr(1, records(i), m_SECTION_TYPE_PRISMATIC, CompareMethod.Binary) = 1) Then
                        sectionType = SectionTypes.Prismatic
                    Else
                        ' section used in user table is not recognized
                        Return CParser.ParsingOutcomeTypes.ParseFailed
                    End If
                    '
                    ' all keys in a section table will get the tag "UPxx" just to avoid problems
                    ' with numeric or OSString section and table names
                    '
                    Do
                        '
                        '
                        i += 1
                        ' After the type record, records come in pairs: a name record, then a
                        ' value record. A name starting with a digit gets the UP prefix, e.g. 1
                        ' becomes UP1. An empty name record makes Substring throw.
                        sectionName = records(i)
                        If IsNumeric(sectionName.Substring(0, 1)) Then
                            '
                            ' given section name is numeric
                            '
                            sectionName = "UP" & sectionName
                        End If
                        ' The check runs after the prefix is added, so a 35-character name
                        ' starting with a digit becomes 37 characters long and fails.
                        If (sectionName.Length > m_SECTION_NAME_MAX_LENGTH) Then
                            Return CParser.ParsingOutcomeTypes.ParseFailed
                        End If
                        i += 1
                        ' Split on a single space, so two adjacent spaces produce an empty token
                        ' in words2.
                        words2 = Split(records(i), " ")
                        ' obj is cleared on each pass so a section from the previous name is never
                        ' stored again. If a section name repeats within one table, the Add below
                        ' throws.
                        obj = Nothing
                        '
                        Select Case sectionType
                            '
                            Case SectionTypes.WideFlange
                                obj = New CSectionWideFlange(Me.m_model, sectionName, words2)
                            Case SectionTypes.Channel
                                obj = New CSectionChannel(Me.m_model, sectionName, words2)
                            Case SectionTypes.Angle
                                obj = New CSectionAngle(Me.m_model, sectionName, words2)
                            Case SectionTypes.DoubleAngle
                                obj = New CSectionDoubleAngle(Me.m_model, sectionName, words2)
                            Case SectionTypes.Tee
                                obj = New CSectionTee(Me.m_model, sectionName, words2)
                            Case SectionTypes.Pipe
                                obj = New CSectionPipe(Me.m_model, sectionName, words2)
                            Case SectionTypes.Tube
                                obj = New CSectionTube(Me.m_model, sectionName, words2)
                            Case SectionTypes.General
                                'SP ST TY9 G1 0.017500 43200000.0 IX 0.00002032 IY 0.00000036 AY 0.02 AZ 0.02  YD 0.1524 ZD 0.1524
                                obj = New CSectionGeneral(Me.m_model, sectionName, words2)
                                '
                                ' read the points (profile)
                                '
                                If (InStr(records(i + 1), "PROFILE_POINTS", CompareMethod.Binary) = 1) Then
                                    ' Moves i past the PROFILE_POINTS marker onto the points
                                    ' record. The END/TAB look-ahead below then checks the record
                                    ' after the points.
                                    i = i + 2
                                    CType(obj, CSectionGeneral).ProcessPoints(records(i).Split(" "c))
                                End If
                                '
                            Case SectionTypes.Isection
                                obj = New CSectionIsection(Me.m_model, sectionName, words2)
                            Case SectionTypes.Prismatic
                                obj = New CSectionPrismatic(Me.m_model, sectionName, words2)
                                '
                        End Select
                        '
                        sectionTable.Add(sectionName, obj)
                        '
                        If (InStr(records(i + 1), "END", CompareMethod.Binary) = 1) Then
                            ' end of file
                            Return CParser.ParsingOutcomeTypes.ParseOK
                        ElseIf (InStr(records(i + 1), "TAB", CompareMethod.Binary) = 1) Then
                            '
                            i = i + 1
                            ' Only END or TAB ends the inner loop. Any other following record is
                            ' taken as the next section name, so a value record without its name
                            ' shifts every pair after it.
                            Exit Do
                        End If
                        '
                    Loop
                    '
                    ' jump back directly to the new table processing
                    ' there is no need to increment i by one
                    '
                Else
                    Return CParser.ParsingOutcomeTypes.ParseFailed
                    ' the index number found in the table is out of range
                End If
                '
            Else
                Return CParser.ParsingOutcomeTypes.ParseFailed
                ' the current string is not recognized.
            End If
            '
            If (i >= records.Count) Then
                ' This exit is reached only after the inner loop has left i on a TAB record that
                ' exists, so it never fires. Normal completion is the END return inside the loop.
                Exit Do
            End If
            '
        Loop
        '
        Return CParser.ParsingOutcomeTypes.ParseOK
        '
    End Function
    '
    Public ReadOnly Property Sections As Dictionary(Of String, CSectionBaseClass)
        Get
            ' Returns the stored dictionary itself, so changes made by callers affect this object.
            Return m_sections
        End Get
    End Property
    '
    Public ReadOnly Property UPTables As Dictionary(Of Integer, Dictionary(Of String, CSectionBaseClass))
        Get
            ' The user-table dictionary itself, keyed by table number and then by the UP-adjusted
            ' section name.
            Return m_upTables
        End Get
    End Property
    '
    Public Function BestGuessGenieSection(ByVal section As CSectionBaseClass,
                                          Optional ByVal dummySection As String = "BoxSection(0.3m,0.2m,0.02m,0.03m)") As String
        '
        ' this function provides a "best guess" Genie syntax for the given SESAM GUI section.
        ' if there is no possibility to make a good estimate, a dummy section is returned instead.
        '
        ' Note this formulation is a subset of the class CSesam.GenieSectionSyntax that generates actual Genie
        ' syntax of all base classes.
        '
        ' If TAP sections are given, use the average depth and web thickness, and modify
        ' the top flange and bottom flange widths and thicknesses.
        '
        Try
            '
            ' attempt to convert the given section to a general Genie type
            '
            Select Case section.Type
                    '
                Case SectionTypes.WideFlange
                    '
                    Return CType(section, CSectionWideFlange).GenieSyntax
                ' Each typed section hands off to its own GenieSyntax. Only Standard sections are
                ' decoded here, by reading section.Name in the '@' key layout built in
                ' ProcessStandardTableInput.
                Case SectionTypes.Channel
                    '
                    Return CType(section, CSectionChannel).GenieSyntax
                Case SectionTypes.Angle
                    '
                    Return CType(section, CSectionAngle).GenieSyntax
                Case SectionTypes.DoubleAngle
                    '
                    Return CType(section, CSectionDoubleAngle).GenieSyntax
                Case SectionTypes.Tee
                    '
                    Return CType(section, CSectionTee).GenieSyntax
                Case SectionTypes.Pipe
                    '
                    Return CType(section, CSectionPipe).GenieSyntax
                Case SectionTypes.Tube
                    '
                    Return CType(section, CSectionTube).GenieSyntax
                Case SectionTypes.General
                    '
                    Return CType(section, CSectionGeneral).GenieSyntax
                Case SectionTypes.Isection
                    '
                    Return CType(section, CSectionIsection).GenieSyntax
                Case SectionTypes.Prismatic
                    '
                    Return CType(section, CSectionPrismatic).GenieSyntax
                Case SectionTypes.Standard
                    '
                    Dim items As String() = section.Name.Split(CChar("@"))
                    Dim country As String = items(0)
                    '
                    ' let's support only these three countries
                    If (Me.IsRecognizedCountry(country, {"EUR", "BRI", "CHI"})) Then
                        ' The country passes only if it starts with EUR, BRI or CHI, as EUROPEAN,
                        ' BRITISH and CHINESE do. Any other country returns the default text.
                        If (InStr(1, items(1), "TAB", CompareMethod.Binary) = 1) Then
                            ' Only ST tables are read. The designation in items(3) is matched by
                            ' prefix in this order: HE, IPE, TUB, PIP, SHS, and finally the
                            ' postfix scan.
                            If (InStr(1, items(2), "ST", CompareMethod.Binary) = 1) Then
                                If (InStr(1, items(3), "HE", CompareMethod.Binary) = 1) Then
                                    '
                                    Dim depth As Single
                                    '
                                    depth = CSng(Val(items(3).Replace("HE", "")))
                                    ' Val reads the leading number after HE is removed, and it is
                                    ' treated as millimetres; e.g. HE300A gives 300, so depth is
                                    ' 0.3. With no leading digits, depth falls back to 0.3. The
                                    ' output for HE300A is ISection(0.3, 0.3, 0.01, 0.02): the
                                    ' flange width equals the depth, and the thicknesses are
                                    ' fixed.
                                    If (depth > 0.0F) Then
                                        depth /= 1000.0F
                                    Else
                                        depth = 0.3F
                                    End If
                                    '
                                    Return "ISection(" & depth.ToString & ", " & depth.ToString & ", 0.01, 0.02)"
                                ElseIf (InStr(1, items(3), "IPE", CompareMethod.Binary) = 1) Then
                                    '
                                    Dim depth As Single
                                    Dim width As Single
                                    '
                                    depth = CSng(Val(items(3).Replace("IPE", "")))
                                    If (depth > 0.0F) Then
                                        depth /= 1000.0F
                                    Else
                                        depth = 0.3F
                                    End If
                                    ' The width is set to 40 percent of the depth, e.g. IPE200
                                    ' gives depth 0.2 and width about 0.08.
                                    width = depth * 0.4F
                                    '
                                    Return "ISection(" & depth.ToString & ", " & width.ToString & ", 0.01, 0.02)"
                                ElseIf (InStr(1, items(3), "TUB", CompareMethod.Binary) = 1) Then
                                    '
                                    items = items(3).Split(CChar("_"))
                                    '
                                    Select Case items.Length
                                        Case 7
                                            ' A seven-part TUB designation takes its height from
                                            ' part 6, its width from part 4 and its thickness from
                                            ' part 2, each divided by 1000. For example, parts 10,
                                            ' 200 and 300 at those positions give BoxSection(0.3,
                                            ' 0.2, 0.01, 0.01). Any other part count returns the
                                            ' default text unless the next case applies.
                                            Dim height As Single = CSng(items(6)) / 1000.0F
                                            Dim width As Single = CSng(items(4)) / 1000.0F
                                            Dim thickness As Single = CSng(items(2)) / 1000.0F
                                            '
                                            Return "BoxSection(" & height.ToString & ", " & width.ToString & ", " &
                                                thickness.ToString & ", " & thickness.ToString & ")"
                                        Case 1
                                            ' With no underscores, the digits after TUB are split
                                            ' by ParseNDigits. For example, TUB100100250 gives
                                            ' 100, 100 and 250, which become BoxSection(0.1, 0.1,
                                            ' 0.25, 0.25). If ParseNDigits returns Nothing,
                                            ' control falls through to the default text.
                                            Dim values As List(Of Single) = ParseNDigits(items(0).Replace("TUB", ""), 3)
                                            '
                                            If (values IsNot Nothing) Then
                                                Dim height As Single = values(0) / 1000.0F
                                                Dim width As Single = values(1) / 1000.0F
                                                Dim thickness As Single = values(2) / 1000.0F
                                                '
                                                Return "BoxSection(" & height.ToString & ", " & width.ToString & ", " &
                                                    thickness.ToString & ", " & thickness.ToString & ")"
                                            End If
                                    End Select
                                ElseIf (InStr(1, items(3), "PIP", CompareMethod.Binary) = 1) Then
                                    '
                                    Dim outerDiameter As Single
                                    Dim innerDiameter As Single
                                    Dim wallThickness As Single
                                    '
                                    ' pipes in the european table is used to model circular columns
                                    '
                                    ' examples: 'PIP_323.9_10' 225_325_10 355_669_15 430_813_45
                                    ' 215_775_40
                                    '
                                    items = items(3).Split(CChar("_"))
                                    '
                                    innerDiameter = m_model.UnitManager.LengthIn(CSng(items(2)))
                                    ' Part 2 becomes the inner diameter and part 4 the outer
                                    ' diameter, both through LengthIn, and the wall is half their
                                    ' difference. For example, 300 and 320 give a wall of 10 when
                                    ' LengthIn leaves them unchanged. A designation with fewer
                                    ' than five parts throws here, and the Catch returns the
                                    ' default text.
                                    outerDiameter = m_model.UnitManager.LengthIn(CSng(items(4)))
                                    wallThickness = (outerDiameter - innerDiameter) / 2.0F
                                    '
                                    Return "PipeSection(" & innerDiameter.ToString & ", " & wallThickness.ToString & ")"
                                ElseIf (items(3).StartsWith("SHS")) Then
                                    ' European SHS profiles are defined by side length, i.e.
                                    ' SHS40X3, SHS219.1X6.3 etc.
                                    Dim innerSide As Single
                                    Dim wallThickness As Single
                                    '
                                    items = items(3).Replace("SHS", "").Split(CChar("X"))
                                    '
                                    innerSide = CSng(items(0)) / 1000.0F
                                    wallThickness = CSng(items(1).Replace("_", ".")) / 1000.0F
                                    '
                                    Return "PipeSection(" & innerSide.ToString & ", " & wallThickness.ToString & ")"
                                Else
                                    Dim postFix As String
                                    Dim bw As Single
                                    Dim bf As Single
                                    Dim tw As Single
                                    Dim tf As Single
                                    '
                                    ' channel or I-section.
                                    ' Similar to tube, the BxHxTxT syntax is used, except the information
                                    ' is stored in the postfix.
                                    ' examples: 'WH2600X300X17X17' 'TH500X200X13X13' 'HM200X204X12X12'
                                    ' 'HN100X50X6X8' 'TM244X252X11X11'
                                    ' SR: Squared UB sections internally in Sesam GUI
                                    ' SR_200X200X10X13_WIDE_FLANGE_ISECTION
                                    '
                                    Dim postFixList As String() = New String() {"WH", "HW", "TN", "TM", "TW",
                                                                                "HN", "HM"}
                                    '
                                    For Each postFix In postFixList
                                        If (InStr(1, items(3), postFix, CompareMethod.Binary) = 1) Then
                                            items = items(3).Replace(postFix, "").Split(CChar("X"))
                                            ' The prefix list is scanned in order, and the first
                                            ' prefix that starts the designation is removed. The
                                            ' four X-separated numbers are divided by 1000 and
                                            ' passed in the order given. For example, HN100X50X6X8
                                            ' gives BoxSection(0.1, 0.05, 0.006, 0.008). A
                                            ' designation with none of these prefixes returns the
                                            ' default text.
                                            bf = CSng(items(0)) / 1000.0F
                                            tf = CSng(items(1)) / 1000.0F
                                            bw = CSng(items(2)) / 1000.0F
                                            tw = CSng(items(3)) / 1000.0F
                                            Return "BoxSection(" & bf.ToString & ", " & tf.ToString & ", " & bw.ToString &
                                                ", " & tw.ToString & ")"
                                        End If
                                    Next
                                End If
                            End If
                        ElseIf (InStr(1, items(1), "TAP", CompareMethod.Binary) = 1) Then
                            ' tapered I-section or pipe
                            ' YD_ZD_YB_ZB_tw==>YD_ZD_YB_ZB_tw_tfu_bfu_tfl_bfl
                            '
                            ' set tapered, symmetric I-sectionYD_ZD_YB_ZB_tw_tfu_bfu
                            ' symmetric section: the web is located mid-web
                            ' ZD = 0.350000, ZB = 0.700000, tw = 0.013000,
                            ' tfu = 0.250000, bfu = 0.013000
                            '
                            ' $Set tapered, unsymmetric I - section
                            ' $The web is NOT located mid-web
                            ' $ZD = 0.350000, ZB = 0.700000, tw = 0.013000,
                            ' $tfu = 0.250000, bfu = 0.013000, tfl = 0.345000, bfl = 0.303000
                            Dim d As Single
                            Dim tw As Single
                            Dim bfu As Single
                            Dim tfu As Single
                            Dim bfl As Single
                            Dim tfl As Single
                            '
                            items = items(2).Split(CChar("_"))
                            ' items(2) holds the values from TaperedData.Formatted: start depth,
                            ' web thickness, end depth, top flange width, top flange thickness,
                            ' then the bottom flange pair. The depth passed on is the mean of the
                            ' two depths, e.g. 0.6 and 0.4 give 0.5. These values were already
                            ' converted by LengthIn, so they are not divided by 1000.
                            d = (CSng(items(0)) + CSng(items(2))) / 2.0F
                            tw = CSng(items(1))
                            bfu = CSng(items(3))
                            ' Each flange width in the output is followed by half of itself. For a
                            ' seven-value key, the output order is mean depth, web, top width,
                            ' half top width, top thickness, bottom width, half bottom width,
                            ' bottom thickness.
                            tfu = CSng(items(4))
                            '
                            Select Case items.Length
                                ' Formatted always writes seven values, so keys from
                                ' ProcessStandardTableInput take this case. With six or five
                                ' values, the missing bottom flange values are copied from the top
                                ' flange. More than seven leaves bfl and tfl at 0, and fewer than
                                ' five throws earlier, which the Catch turns into the default
                                ' text.
                                Case 7
                                    bfl = CSng(items(5))
                                    tfl = CSng(items(6))
                                Case 6
                                    bfl = CSng(items(5))
                                    tfl = tfu
                                Case 5
                                    bfl = bfu
                                    tfl = tfu
                            End Select
                            '
                            Return "UnsymISection(" & d.ToString & ", " & tw.ToString & ", " & bfu.ToString & ", " &
                                (bfu / 2.0F).ToString & ", " & tfu.ToString & ", " & bfl.ToString &
                                ", " & (bfl / 2.0F).ToString & ", " & tfl.ToString & ")"
                        ElseIf (InStr(1, items(1), "PIP", CompareMethod.Binary) = 1) Then
                            ' A PIP kind field is decoded in the same way as the tapered layout
                            ' above: items(2) is read as underscore-separated depths, web and
                            ' flange values, and the result has the same UnsymISection form.
                            Dim d As Single
                            Dim tw As Single
                            Dim bfu As Single
                            Dim tfu As Single
                            Dim bfl As Single
                            Dim tfl As Single
                            '
                            items = items(2).Split(CChar("_"))
                            d = (CSng(items(0)) + CSng(items(2))) / 2.0F
                            tw = CSng(items(1))
                            bfu = CSng(items(3))
                            tfu = CSng(items(4))
                            '
                            Select Case items.Length
                                Case 7
                                    bfl = CSng(items(5))
                                    tfl = CSng(items(6))
                                Case 6
                                    bfl = CSng(items(5))
                                    tfl = tfu
                                Case 5
                                    bfl = bfu
                                    tfl = tfu
                            End Select
                            '
                            Return "UnsymISection(" & d.ToString & ", " & tw.ToString & ", " & bfu.ToString & ", " &
                                (bfu / 2.0F).ToString & ", " & tfu.ToString & ", " & bfl.ToString &
                                ", " & (bfl / 2.0F).ToString & ", " & tfl.ToString & ")"
                        End If
                    End If
            End Select
            '
            Return dummySection
            '
        Catch ex As Exception
            ' Any exception raised while decoding, such as a bad number or a missing field, is
            ' swallowed and the default text returned. Callers therefore never see a failure from
            ' this method.
            Return dummySection
        End Try
        '
    End Function
    '
    Private Function IsRecognizedCountry(ByVal countryItem As String, 
                                         ByVal countryTags As String(), 
                                         Optional ByVal posIndex As Integer = 1) As Boolean
        '
        For Each s As String In countryTags
            ' posIndex is the 1-based position that InStr must report for the first occurrence.
            ' The default of 1 means the tag must start the string: EUROPEAN matches EUR, but XEUR
            ' matches only when posIndex is 2. The test is case-sensitive, and an empty tag array
            ' returns False.
            If (InStr(1, countryItem, s, CompareMethod.Binary) = posIndex) Then
                Return True
            End If
        Next
        '
        Return False
        '
    End Function
    '
    Private Function ParseNDigits(ByVal s As String, Optional ByVal N As Integer = 3) As List(Of Single)
        '
        ' return a list of the first N numerals with leading zeros
        ' returns nothing if there is no solution
        ' example: s = "100100250" should yield 100 100 250.
        '
        Dim output As New List(Of Single)
        Dim temp As System.Text.StringBuilder
        Dim zeroSeen As Boolean
        Dim c As Char
        Dim i As Integer
        '
        temp = New System.Text.StringBuilder(s.Substring(0, 1))
        zeroSeen = False
        '
        For i = 1 To s.Length - 1
            '
            c = CChar(s.Substring(i, 1))
            '
            If (c = "0" OrElse Not zeroSeen) Then
                ' still leading zero or last character is "0"
                temp.Append(c)
                ' A number keeps growing until it has seen a zero, then through the run of zeros
                ' that follows. The first non-zero digit after that closes it; e.g. in 100100250
                ' the 1 at index 3 closes 100. A number with no zero, such as 125, never closes.
                If (c = "0") Then
                    zeroSeen = True
                End If
            Else
                ' append string in buffer to output
                output.Add(CSng(temp.ToString))
                '
                If (output.Count = N - 1) Then
                    ' extract last number
                    If (i <= s.Length - 1) Then
                        ' Once N-1 numbers are closed, the rest of the string from the closing
                        ' digit becomes the last number. For 100100250 this gives 100, 100, then
                        ' 250 from index 6.
                        output.Add(CSng(s.Substring(i)))
                        Return output
                    Else
                        Return Nothing
                    End If

                Else
                    ' reset buffer
                    temp.Clear()
                    ' The closing digit starts the next number. If it was the last character, no
                    ' room remains for the remaining numbers and Nothing is returned.
                    temp.Append(s.Substring(i, 1))
                    zeroSeen = False
                    '
                    If (i >= s.Length - 1) Then
                        Return Nothing
                    End If
                End If
            End If
        Next
        '
        If (output.Count = 3) Then
            Return output
        Else
            ' Inputs that never close enough numbers end up here; e.g. 100 and 125125 close none
            ' and return Nothing.
            Return Nothing
        End If
        '
    End Function

    ''' <summary>
    ''' Holds one prismatic property set. Negative area and inertia inputs become 0, while the four
    ''' depth values are kept as given, including -1.
    ''' </summary>
    Public Structure PrismaticData
        Public AX As Single
        Public IX As Single
        Public IY As Single
        Public IZ As Single
        Public AY As Single
        Public AZ As Single
        Public YD As Single
        Public ZD As Single
        Public YB As Single
        Public ZB As Single
        '
        Public Sub New(ByVal newYD As Single, ByVal newZD As Single, ByVal newYB As Single, ByVal newZB As Single,
            Optional ByVal newAX As Single = -1.0F, Optional ByVal newIX As Single = -1.0F,
            Optional ByVal newIY As Single = -1.0F, Optional ByVal newIZ As Single = -1.0F, Optional ByVal newAY As Single = -1.0F,
            Optional ByVal newAZ As Single = -1.0F)
            '
            YD = newYD
            ZD = newZD
            YB = newYB
            ZB = newZB
            ' Max with 0 turns the -1 'not given' marker into 0, e.g. an omitted AX becomes 0.
            AX = System.Math.Max(newAX, 0.0F)
            IX = System.Math.Max(newIX, 0.0F)
            IY = System.Math.Max(newIY, 0.0F)
            IZ = System.Math.Max(newIZ, 0.0F)
            AY = System.Math.Max(newAY, 0.0F)
            AZ = System.Math.Max(newAZ, 0.0F)
            '
        End Sub
        '
        Public Function Formatted() As String
            ' The field order here is the four depths first, then AX, IX, IY, IZ, AY, AZ. This
            ' order, not the declaration order, defines the key text. ToString follows the current
            ' culture, so the decimal separator in the key does too.
            Dim sb As System.Text.StringBuilder
            '
            sb = New System.Text.StringBuilder
            '
            sb.Append(YD.ToString)
            sb.Append("_")
            sb.Append(ZD.ToString)
            sb.Append("_")
            sb.Append(YB.ToString)
            sb.Append("_")
            sb.Append(ZB.ToString)
            sb.Append("_")
            sb.Append(AX.ToString)
            sb.Append("_")
            sb.Append(IX.ToString)
            sb.Append("_")
            sb.Append(IY.ToString)
            sb.Append("_")
            sb.Append(IZ.ToString)
            sb.Append("_")
            sb.Append(AY.ToString)
            sb.Append("_")
            sb.Append(AZ.ToString)
            '
            Return sb.ToString
        End Function
        '
    End Structure

    ''' <summary>
    ''' Holds a tapered profile whose bottom flange falls back to the top flange when not given.
    ''' </summary>
    Public Structure TaperedData
        ''' <summary>
        ''' The argument order matches the token order after TAP, which ProcessStandardTableInput
        ''' passes by position. Bottom flange values of zero or below, including the -1 defaults,
        ''' are replaced by the top flange values.
        ''' </summary>
        Public Sub New(ByVal newDepthAtStart As Single, ByVal newThicknessWeb As Single, ByVal newDepthAtEnd As Single, ByVal newWidthTopFlange As Single, ByVal newThicknessTopFlange As Single, Optional ByVal newWidthBottomFlange As Single = -1.0F, Optional ByVal newThicknessBottomFlange As Single = -1.0F)

            DepthAtStart = newDepthAtStart
            ThicknessWeb = newThicknessWeb
            DepthAtEnd = newDepthAtEnd
            WidthTopFlange = newWidthTopFlange
            ThicknessTopFlange = newThicknessTopFlange
            '
            If (newWidthBottomFlange > 0.0F) Then
                WidthBottomFlange = newWidthBottomFlange
            Else
                ' For example, with five inputs, WidthBottomFlange copies WidthTopFlange here and
                ' ThicknessBottomFlange copies ThicknessTopFlange below.
                WidthBottomFlange = WidthTopFlange
            End If
            '
            If (newThicknessBottomFlange > 0.0F) Then
                ThicknessBottomFlange = newThicknessBottomFlange
            Else
                ThicknessBottomFlange = ThicknessTopFlange
            End If
            '
        End Sub
        '
        Public Function Formatted() As String
            ' Always writes all seven fields in constructor order, so a tapered key always has
            ' seven parts. BestGuessGenieSection reads them back by these indices.
            Dim sb As System.Text.StringBuilder
            '
            sb = New System.Text.StringBuilder
            '
            sb.Append(DepthAtStart.ToString)
            sb.Append("_")
            sb.Append(ThicknessWeb.ToString)
            sb.Append("_")
            sb.Append(DepthAtEnd.ToString)
            sb.Append("_")
            sb.Append(WidthTopFlange.ToString)
            sb.Append("_")
            sb.Append(ThicknessTopFlange.ToString)
            sb.Append("_")
            sb.Append(WidthBottomFlange.ToString)
            sb.Append("_")
            sb.Append(ThicknessBottomFlange.ToString)
            '
            Return sb.ToString
        End Function
        '
        Public DepthAtStart As Single
        Public ThicknessWeb As Single
        Public DepthAtEnd As Single
        Public WidthTopFlange As Single
        Public ThicknessTopFlange As Single
        Public WidthBottomFlange As Single
        Public ThicknessBottomFlange As Single
        '
    End Structure
    '
End Class
