' Reads the load section of an input deck into load cases and, when asked, remaps their directions
' for a change of global axes. ProcessBasicLoads turns one LOAD record, and the joint, member,
' element and self-weight data below it, into load items of a CLoadCase. ProcessLoadCombinations
' turns a combination record and its factor record into a CLoadCase that holds one
' CLoadCombination. Both store their results in one dictionary keyed by case number. Numbers are
' converted through the model's UnitManager as they are read, so a UNIT record between data
' records affects only the values after it. Rotate works on whatever the dictionary holds when it
' is called.
Imports TelreTia.CUtilities
Imports TelreTia

''' <summary>
''' Owns the load cases of one model. Both parse methods return a CParser outcome instead of
''' throwing: any exception inside them becomes ParseFailed, so a malformed record never leaves this
''' class as an exception.
''' </summary>
Public Class CLoadManager
    Implements IRotateGlobal

    ''' <summary>
    ''' Supplies the parser, which reads complete records, and UnitManager, whose current factors
    ''' convert every number as it is read.
    ''' </summary>
    Private m_model As CModel
    ''' <summary>
    ''' Taken from the model's parser in the constructor. It provides comment detection, list
    ''' expansion and the command check that ends each data block.
    ''' </summary>
    Private m_parseUtil As CParser.CParseUtilities
    ''' <summary>
    ''' Keyed by load case number. Basic cases and combinations share these keys, so a combination
    ''' number already used is refused. A basic LOAD record with LOADTYPE reuses an existing case of
    ''' the same number.
    ''' </summary>
    Private m_loadCases As Dictionary(Of Integer, CLoadCase)
    ''' <summary>
    ''' Incremented only after a combination has been stored, so failed combination records are not
    ''' counted.
    ''' </summary>
    Private m_loadCombCount As Integer 'number of load combinations

    ''' <summary>
    ''' The model's parser must already exist, because its parse utilities are taken here once and
    ''' kept for all later calls.
    ''' </summary>
    Sub New(model As CModel)
        m_model = model
        m_parseUtil = model.Parser.ParseUtilities
        m_loadCases = New Dictionary(Of Integer, CLoadCase)
    End Sub

    ''' <summary>
    ''' Parses one basic load case: the LOAD record the caller has just passed, then every data
    ''' block below it until the next LOAD record, another command or the end of the records.
    ''' Returns ParseOK when it stops at a following command, ParseEOF when the records run out,
    ''' ParseNotRecognized for an ELEMENT record not followed by LOAD, and ParseFailed for an
    ''' unknown keyword or any exception. Items are appended to the case as they are read, so a
    ''' failure partway leaves the items parsed before it in place.
    ''' </summary>
    Public Function ProcessBasicLoads(ByVal records As CFileRecords) As CParser.ParsingOutcomeTypes
        Try
            'get LOAD command record
            records.Index -= 1
            ' The index is stepped back one record so the LOAD command itself is read again. Its
            ' atoms are condensed to single spaces and upper-cased, so every keyword test below is
            ' a prefix test on upper-case text.
            Dim Line As String = CondenseWhiteSpace(m_model.Parser.ReadCompleteRecord(records).Trim.ToUpper, 1)

            'if input starts with "LOADING" than assume that user wants to avoid load assignments
            Dim inp As String() = SplitAtoms(Line, " ")

            'Create load case
            Dim lcase As CLoadCase = Nothing
            ' The atom after LOAD must be numeric and becomes the case number; LOAD 3 LOADTYPE
            ' DEAD TITLE SELF gives case 3. Any other second atom fails the whole call.
            If IsNumeric(inp(1)) Then
                Dim lidx As Integer = CInt(inp(1))
                Dim loadType As LoadTypes = LoadTypes.None
                Dim title As String = "No title"
                Dim reducible As Boolean = False

                ' After the number, the record may carry LOADTYPE and a type word, then REDUCIBLE
                ' and TITLE, in that order. Without LOADTYPE, every remaining atom is title text.
                If inp.Length > 2 Then
                    If InStr(1, inp(2), "LOADTYPE") = 1 Then
                        ' Type words are matched by prefix, so an atom such as ROOFLIVE is caught
                        ' by its ROOF prefix and RAINWATERICE by RAIN. The first matching branch
                        ' wins.
                        If InStr(1, inp(3), "NONE") = 1 Then
                            loadType = LoadTypes.None
                        ElseIf InStr(1, inp(3), "DEAD") = 1 Then
                            loadType = LoadTypes.Dead
                        ElseIf InStr(1, inp(3), "LIVE") = 1 Then
                            loadType = LoadTypes.Live
                        ElseIf InStr(1, inp(3), "ROOF") = 1 Then
                            loadType = LoadTypes.RoofLive
                        ElseIf InStr(1, inp(3), "WIND") = 1 AndAlso InStr(1, inp(3), "WINDONICE") <> 1 Then
                            ' WINDONICE also starts with WIND, so the Wind branch excludes it
                            ' explicitly and lets it reach its own branch further down.
                            loadType = LoadTypes.Wind
                        ElseIf InStr(1, inp(3), "SEISMIC") = 1 Then
                            loadType = LoadTypes.Seismic
                        ElseIf InStr(1, inp(3), "SNOW") = 1 Then
                            loadType = LoadTypes.Snow
                        ElseIf InStr(1, inp(3), "FLUIDS") = 1 Then
                            loadType = LoadTypes.Fluids
                        ElseIf InStr(1, inp(3), "SOIL") = 1 Then
                            loadType = LoadTypes.Soil
                        ElseIf InStr(1, inp(3), "RAIN") = 1 Then
                            loadType = LoadTypes.RainWaterIce
                        ElseIf InStr(1, inp(3), "PONDING") = 1 Then
                            loadType = LoadTypes.Ponding
                        ElseIf InStr(1, inp(3), "DUST") = 1 Then
                            loadType = LoadTypes.Dust
                        ElseIf InStr(1, inp(3), "TRAFFIC") = 1 Then
                            loadType = LoadTypes.Traffic
                        ElseIf InStr(1, inp(3), "TEMPERATURE") = 1 Then
                            loadType = LoadTypes.Temperature
                        ElseIf InStr(1, inp(3), "ACCIDENTAL") = 1 Then
                            loadType = LoadTypes.Accidental
                        ElseIf InStr(1, inp(3), "FLOOD") = 1 Then
                            loadType = LoadTypes.Flood
                        ElseIf InStr(1, inp(3), "ICE") = 1 Then
                            loadType = LoadTypes.Ice
                        ElseIf InStr(1, inp(3), "WINDONICE") = 1 Then
                            loadType = LoadTypes.WindOnIce
                        ElseIf InStr(1, inp(3), "CRANE") = 1 Then
                            loadType = LoadTypes.CraneHook
                        ElseIf InStr(1, inp(3), "MASS") = 1 Then
                            loadType = LoadTypes.Mass
                        ElseIf InStr(1, inp(3), "GRAVITY") = 1 Then
                            loadType = LoadTypes.Gravity
                        ElseIf InStr(1, inp(3), "PUSH") = 1 Then
                            loadType = LoadTypes.Push
                        Else
                            ' A type word outside this list stops the case before anything is
                            ' added to the dictionary.
                            Return CParser.ParsingOutcomeTypes.ParseFailed
                        End If

                        ' Title after the type word, traced: LOAD 4 LOADTYPE LIVE REDUCIBLE TITLE
                        ' FLOOR gives FLOOR, and so does LOAD 4 LOADTYPE LIVE TITLE FLOOR. With no
                        ' atom after the type, or with a fifth atom that is neither REDUCIBLE nor
                        ' TITLE, the title stays No title.
                        If inp.Length > 4 Then
                            If InStr(1, inp(4), "REDUCIBLE") = 1 Then
                                reducible = True
                                If inp.Length > 5 Then
                                    If InStr(1, inp(5), "TITLE") = 1 Then
                                        title = ConcatenateStrings(inp, 6)
                                    Else
                                        title = ConcatenateStrings(inp, 5)
                                    End If
                                End If
                            ElseIf InStr(1, inp(4), "TITLE") = 1 Then
                                title = ConcatenateStrings(inp, 5)
                            End If
                        End If
                    Else
                        ' Without LOADTYPE the type stays None. LOAD 5 TITLE WIND X and LOAD 5
                        ' WIND X both give the title WIND X, because a leading TITLE atom is
                        ' skipped.
                        If InStr(1, inp(2), "TITLE") = 1 Then
                            title = ConcatenateStrings(inp, 3)
                        Else
                            title = ConcatenateStrings(inp, 2)
                        End If
                    End If

                    ' A case number seen before keeps its existing case, type and title, so items
                    ' from this record are appended to the earlier ones.
                    If Not m_loadCases.ContainsKey(lidx) Then
                        lcase = New CLoadCase(lidx, loadType, title)
                        m_loadCases.Add(lidx, lcase)
                    Else
                        lcase = m_loadCases(lidx)
                    End If
                Else
                    ' A bare LOAD n record creates a case with type None and title NO TITLE. Here
                    ' Add throws if n is already registered, and the Catch below reports that as
                    ' ParseFailed.
                    lcase = New CLoadCase(lidx, LoadTypes.None, "NO TITLE")
                    m_loadCases.Add(lidx, lcase)
                End If
            Else
                Return CParser.ParsingOutcomeTypes.ParseFailed
            End If

            ' Each pass reads one record and dispatches on its first atom. LOA ends the case; JOI,
            ' MEM and ELE open a data block that runs until the next command; SEL handles one
            ' SELFWEIGHT record. Any other first atom is passed over before the look-ahead check
            ' at the end of the pass.
            If lcase IsNot Nothing Then
                'read next record
                While Not records.IsEOF
                    'read next record
                    Line = CondenseWhiteSpace(m_model.Parser.ReadCompleteRecord(records).Trim.ToUpper, 1)

                    'skipp blank and commented lines
                    If Not m_parseUtil.IsCommentOrBlankRecord(Line) Then
                        'separate atoms
                        inp = SplitAtoms(Line, " ")

                        'check if next load case data is coming
                        If InStr(1, inp(0), "LOA") = 1 Then
                            records.Index -= 1 'deduct 1 because while loop already increased Index value
                            ' Returning with the index on the LOAD record leaves it as the next
                            ' record read, where it starts the next case.
                            Return CParser.ParsingOutcomeTypes.ParseOK
                        ElseIf InStr(1, inp(0), "JOI") = 1 Then 'check if loading on joints
                            'read JOINT LOAD
                            Dim ParseOK As Boolean
                            ' Joint block: UNIT records are consumed before and after each data
                            ' record, so a unit change between two records converts only the
                            ' values of the later one.
                            Do
                                ParseOK = CheckIfUnitCommand(records)
                                Line = CondenseWhiteSpace(m_model.Parser.ReadCompleteRecord(records).Trim.ToUpper, 1)
                                If Not m_parseUtil.IsCommentOrBlankRecord(Line) Then
                                    inp = SplitAtoms(Line, " ")

                                    Dim valIdx As Integer = 0
                                    ' ExpandInputList turns the leading joint numbers into a list
                                    ' and sets valIdx to the first FX..MZ keyword. The rest of the
                                    ' record is then read as keyword and value pairs.
                                    Dim List As List(Of Integer) = m_parseUtil.ExpandInputList(inp, CGroup.EntityTypes.Joint, New List(Of String) From {"FX", "FY", "FZ", "MX", "MY", "MZ"}, valIdx, True)

                                    'process load components
                                    Dim loadValues As New Dictionary(Of CLoadManager.LoadComponents, Single)
                                    ' Stepping by two pairs each keyword with the atom after it.
                                    ' With valIdx 2 in 1 2 FX 10 MZ -5, the loop visits FX at
                                    ' index 2 and MZ at index 4 and stores 10 and -5 after ForceIn
                                    ' and MomentIn. A component repeated in one record makes Add
                                    ' throw and fails the case. An unknown keyword is skipped
                                    ' together with its value.
                                    For i As Integer = valIdx To inp.Length - 1 Step 2
                                        If InStr(1, inp(i), "FX") = 1 Then
                                            loadValues.Add(LoadComponents.ForceX, m_model.UnitManager.ForceIn(CSng(inp(i + 1))))
                                        ElseIf InStr(1, inp(i), "FY") = 1 Then
                                            loadValues.Add(LoadComponents.ForceY, m_model.UnitManager.ForceIn(CSng(inp(i + 1))))
                                        ElseIf InStr(1, inp(i), "FZ") = 1 Then
                                            loadValues.Add(LoadComponents.ForceZ, m_model.UnitManager.ForceIn(CSng(inp(i + 1))))
                                        ElseIf InStr(1, inp(i), "MX") = 1 Then
                                            loadValues.Add(LoadComponents.MomentX, m_model.UnitManager.MomentIn(CSng(inp(i + 1))))
                                        ElseIf InStr(1, inp(i), "MY") = 1 Then
                                            loadValues.Add(LoadComponents.MomentY, m_model.UnitManager.MomentIn(CSng(inp(i + 1))))
                                        ElseIf InStr(1, inp(i), "MZ") = 1 Then
                                            loadValues.Add(LoadComponents.MomentZ, m_model.UnitManager.MomentIn(CSng(inp(i + 1))))
                                        End If
                                    Next
                                    'create joint load item
                                    lcase.LoadItems.Add(New CLoadItemJoint(loadValues, List))
                                End If
                                ' This trailing check consumes a UNIT record placed right after
                                ' the data, before the command test decides whether another joint
                                ' record follows.
                                ParseOK = CheckIfUnitCommand(records)
                            Loop Until m_parseUtil.IsNextCharacterACommand(records.Peek, "*")
                        ElseIf InStr(1, inp(0), "MEM") = 1 Then
                            'read MEMBER LOAD
                            Dim ParseOK As Boolean
                            ' Member block: same record-by-record pattern as the joint block.
                            ' ExpandInputList stops at the first category keyword, so valIdx
                            ' points at the category and valIdx + 1 at the direction.
                            Do
                                ParseOK = CheckIfUnitCommand(records)
                                Line = CondenseWhiteSpace(m_model.Parser.ReadCompleteRecord(records).Trim.ToUpper, 1)
                                If Not m_parseUtil.IsCommentOrBlankRecord(Line) Then
                                    inp = SplitAtoms(Line, " ")

                                    Dim valIdx As Integer = 0
                                    Dim List As List(Of Integer) = m_parseUtil.ExpandInputList(inp, CGroup.EntityTypes.Member, New List(Of String) From {"UNI", "UMO", "CON", "CMO", "LIN", "TRAP"}, valIdx, True)
                                    Dim LoadType As CLoadItemMember.LoadCategories
                                    Dim LoadDir As CLoadItemMember.DirSpecs
                                    'Determine Load Category
                                    If InStr(1, inp(valIdx), "UNI") = 1 Then
                                        LoadType = CLoadItemMember.LoadCategories.UNI
                                    ElseIf InStr(1, inp(valIdx), "UMO") = 1 Then
                                        LoadType = CLoadItemMember.LoadCategories.UMOM
                                    ElseIf InStr(1, inp(valIdx), "CON") = 1 Then
                                        LoadType = CLoadItemMember.LoadCategories.CON
                                    ElseIf InStr(1, inp(valIdx), "CMO") = 1 Then
                                        LoadType = CLoadItemMember.LoadCategories.CMOM
                                    ElseIf InStr(1, inp(valIdx), "LIN") = 1 Then
                                        LoadType = CLoadItemMember.LoadCategories.LIN
                                    ElseIf InStr(1, inp(valIdx), "TRA") = 1 Then
                                        LoadType = CLoadItemMember.LoadCategories.TRAP
                                    Else
                                        ' An atom starting with none of the six category prefixes
                                        ' fails the case. Items added from earlier member records
                                        ' stay.
                                        Return CParser.ParsingOutcomeTypes.ParseFailed
                                    End If

                                    'Determine Load Direction
                                    If InStr(1, inp(valIdx + 1), "X") = 1 Then
                                        ' Local X, Y and Z are tested first. GX to GZ and PX to PZ
                                        ' begin with G or P, so they never hit the single-letter
                                        ' tests and reach their own branches.
                                        LoadDir = CLoadItemMember.DirSpecs.XLocal
                                    ElseIf InStr(1, inp(valIdx + 1), "Y") = 1 Then
                                        LoadDir = CLoadItemMember.DirSpecs.YLocal
                                    ElseIf InStr(1, inp(valIdx + 1), "Z") = 1 Then
                                        LoadDir = CLoadItemMember.DirSpecs.ZLocal
                                    ElseIf InStr(1, inp(valIdx + 1), "GX") = 1 Then
                                        LoadDir = CLoadItemMember.DirSpecs.XGlobal
                                    ElseIf InStr(1, inp(valIdx + 1), "GY") = 1 Then
                                        LoadDir = CLoadItemMember.DirSpecs.YGlobal
                                    ElseIf InStr(1, inp(valIdx + 1), "GZ") = 1 Then
                                        LoadDir = CLoadItemMember.DirSpecs.ZGlobal
                                    ElseIf InStr(1, inp(valIdx + 1), "PX") = 1 Then
                                        LoadDir = CLoadItemMember.DirSpecs.XProjected
                                    ElseIf InStr(1, inp(valIdx + 1), "PY") = 1 Then
                                        LoadDir = CLoadItemMember.DirSpecs.YProjected
                                    ElseIf InStr(1, inp(valIdx + 1), "PZ") = 1 Then
                                        LoadDir = CLoadItemMember.DirSpecs.ZProjected
                                    Else
                                        Return CParser.ParsingOutcomeTypes.ParseFailed
                                    End If

                                    'Set loadvalues
                                    Dim LoadItem As New CLoadItemMember(LoadType, LoadDir, List)
                                    ' valc counts the atoms after category and direction, so
                                    ' optional values are read only when present. In 12 UNI GY
                                    ' -2.5 1.0 4.0 with UNI at index 1, valc is 3: F1 comes from
                                    ' -2.5, the positions F2 and F3 from 1.0 and 4.0, and F4 is
                                    ' left at 0.
                                    Dim valc As Integer = inp.Length - valIdx - 2
                                    Select Case LoadType
                                        Case CLoadItemMember.LoadCategories.UNI, CLoadItemMember.LoadCategories.UMOM

                                            Select Case LoadType
                                                Case CLoadItemMember.LoadCategories.UNI
                                                    ' The uniform intensity is scaled by the force
                                                    ' factor divided by the length factor, the
                                                    ' per-length form of the conversion, after CSng
                                                    ' parses the text.
                                                    LoadItem.F1 = CSng(inp(valIdx + 2)) * m_model.UnitManager.ForceFactorIn / m_model.UnitManager.LengthFactorIn
                                                Case CLoadItemMember.LoadCategories.UMOM
                                                    LoadItem.F1 = CSng(inp(valIdx + 2)) * m_model.UnitManager.ForceFactorIn / (m_model.UnitManager.LengthFactorIn ^ 2)
                                            End Select

                                            If valc > 1 Then
                                                LoadItem.F2 = m_model.UnitManager.LengthIn(inp(valIdx + 3))
                                            Else
                                                ' Absent values are stored as -1 for F2, F3, F6, F12
                                                ' and F13, as NaN for F9 (a peak may be negative), and
                                                ' as 0 for F4. Code reading these fields has to tell
                                                ' the marker apart from a real value.
                                                LoadItem.F2 = -1
                                            End If
                                            If valc > 2 Then
                                                LoadItem.F3 = m_model.UnitManager.LengthIn(inp(valIdx + 4))
                                            Else
                                                LoadItem.F3 = -1
                                            End If
                                            If valc > 3 Then
                                                LoadItem.F4 = m_model.UnitManager.LengthIn(inp(valIdx + 5))
                                            Else
                                                LoadItem.F4 = 0
                                            End If


                                        ' Concentrated items use the plain force or moment
                                        ' conversion. F6 is the position, and F4 is the optional
                                        ' third value multiplied by the length factor.
                                        Case CLoadItemMember.LoadCategories.CON, CLoadItemMember.LoadCategories.CMOM
                                            Select Case LoadType
                                                Case CLoadItemMember.LoadCategories.CON
                                                    LoadItem.F5 = m_model.UnitManager.ForceIn(inp(valIdx + 2))
                                                Case CLoadItemMember.LoadCategories.CMOM
                                                    LoadItem.F5 = m_model.UnitManager.MomentIn(inp(valIdx + 2))
                                            End Select

                                            If valc > 1 Then
                                                LoadItem.F6 = m_model.UnitManager.LengthIn(inp(valIdx + 3))
                                            Else
                                                LoadItem.F6 = -1
                                            End If
                                            If valc > 2 Then
                                                LoadItem.F4 = CSng(inp(valIdx + 4)) * m_model.UnitManager.LengthFactorIn
                                            Else
                                                LoadItem.F4 = 0
                                            End If

                                        ' Linear loads need at least two intensities, start F7 and
                                        ' end F8; with fewer, the indexer throws and the case
                                        ' fails. A third value fills F9.
                                        Case CLoadItemMember.LoadCategories.LIN
                                            LoadItem.F7 = CSng(inp(valIdx + 2)) * m_model.UnitManager.ForceFactorIn / m_model.UnitManager.LengthFactorIn
                                            LoadItem.F8 = CSng(inp(valIdx + 3)) * m_model.UnitManager.ForceFactorIn / m_model.UnitManager.LengthFactorIn
                                            If valc > 2 Then
                                                LoadItem.F9 = CSng(inp(valIdx + 4)) * m_model.UnitManager.ForceFactorIn / m_model.UnitManager.LengthFactorIn
                                            Else
                                                LoadItem.F9 = Single.NaN
                                            End If
                                        Case CLoadItemMember.LoadCategories.TRAP
                                            LoadItem.F10 = CSng(inp(valIdx + 2)) * m_model.UnitManager.ForceFactorIn / m_model.UnitManager.LengthFactorIn
                                            LoadItem.F11 = CSng(inp(valIdx + 3)) * m_model.UnitManager.ForceFactorIn / m_model.UnitManager.LengthFactorIn
                                            ' Trapezoid positions are read only as a pair. With
                                            ' valc 4, both F12 and F13 are set. With 2 or 3
                                            ' values, both stay -1 and a third value is not read.
                                            If valc > 3 Then
                                                LoadItem.F12 = m_model.UnitManager.LengthIn(inp(valIdx + 4))
                                                LoadItem.F13 = m_model.UnitManager.LengthIn(inp(valIdx + 5))
                                            Else
                                                LoadItem.F12 = -1
                                                LoadItem.F13 = -1
                                            End If
                                        Case Else
                                            Return CParser.ParsingOutcomeTypes.ParseFailed

                                    End Select

                                    'Add Load Item
                                    lcase.LoadItems.Add(LoadItem)
                                End If

                                ParseOK = CheckIfUnitCommand(records)
                            Loop Until m_parseUtil.IsNextCharacterACommand(records.Peek, "*")
                        ElseIf InStr(1, inp(0), "ELE") = 1 Then
                            'read element load
                            If InStr(1, inp(1), "LOA") = 1 Then
                                Dim ParseOK As Boolean
                                ' Element block: element numbers are expanded up to the first PR
                                ' or TRA keyword. The atoms after that keyword select one of five
                                ' load item shapes.
                                Do
                                    ParseOK = CheckIfUnitCommand(records)

                                    Line = CondenseWhiteSpace(m_model.Parser.ReadCompleteRecord(records).Trim.ToUpper, 1)
                                    If Not m_parseUtil.IsCommentOrBlankRecord(Line) Then
                                        inp = SplitAtoms(Line, " ")
                                        Dim valIdx As Integer = 0
                                        Dim List As List(Of Integer) = m_parseUtil.ExpandInputList(inp, CGroup.EntityTypes.Shell, New List(Of String) From {"PR", "TRA"}, valIdx, True)

                                        'IF LOADING ON FULL ELEMNET COMES DEFINED AS FOLLOWS
                                        '..ELEMENT LOAD
                                        'list ... PR { Z / <pr> }
                                        'list ... PR { Z / <pr> } <p1>
                                        'list ... PR { Z / <pr> } <p1> <p2> <p3> <p4>
                                        If InStr(1, inp(valIdx), "PR") = 1 Then
                                            ' Z or a bare number after PR means pressure on the
                                            ' whole element (option 2). Any other atom is a
                                            ' direction keyword for options 1 and 3.
                                            If InStr(1, inp(valIdx + 1), "Z") = 1 OrElse IsNumeric(inp(valIdx + 1)) Then 'there is no direction for full uniform pressure
                                                'load on full element
                                                Dim z As Integer = valIdx + IIf(InStr(1, inp(valIdx + 1), "Z") = 1, 2, 1)
                                                ' z is the index of the intensity: one past PR when
                                                ' no Z is written, two past it otherwise.
                                                Dim loadvalue As String = CSng(inp(z))
                                                Dim refPt1 As PointF = PointF.Empty
                                                Dim refPt2 As PointF = PointF.Empty
                                                ' inp.Length - z counts the intensity plus the
                                                ' values after it. A count of 1 gives uniform
                                                ' pressure, 3 a concentrated force at one point, and
                                                ' 5 a pressure between two points; any other count
                                                ' adds no item. For 5 PR Z 2.5 1 2 with PR at index
                                                ' 1, z is 3 and the count is 3, so a force of 2.5
                                                ' acts at point (1, 2).
                                                Dim loadtype As ElementLoadTypes

                                                Select Case inp.Length - z
                                                    'FULL ELEM UNI PRES pr
                                                    Case 1
                                                        loadtype = ElementLoadTypes.Pressure
                                                        loadvalue = m_model.UnitManager.PressureIn(loadvalue)
                                                        lcase.LoadItems.Add(New CLoadItemElementOption2(loadtype, loadvalue, refPt1, refPt2, List))
                                                    'FULL ELEM UNI PRES pr p1 p2
                                                    Case 3
                                                        loadtype = ElementLoadTypes.Concentrated
                                                        refPt1.X = m_model.UnitManager.LengthIn(inp(z + 1))
                                                        refPt1.Y = m_model.UnitManager.LengthIn(inp(z + 2))
                                                        loadvalue = m_model.UnitManager.ForceIn(loadvalue)
                                                        lcase.LoadItems.Add(New CLoadItemElementOption2(loadtype, loadvalue, refPt1, refPt2, List))
                                                    'FULL ELEM UNI PRES pr p1 p2 p3 p4
                                                    Case 5
                                                        loadtype = ElementLoadTypes.Pressure
                                                        refPt1.X = m_model.UnitManager.LengthIn(inp(z + 1))
                                                        refPt1.Y = m_model.UnitManager.LengthIn(inp(z + 2))
                                                        refPt2.X = m_model.UnitManager.LengthIn(inp(z + 3))
                                                        refPt2.Y = m_model.UnitManager.LengthIn(inp(z + 4))
                                                        loadvalue = m_model.UnitManager.PressureIn(loadvalue)
                                                        lcase.LoadItems.Add(New CLoadItemElementOption2(loadtype, loadvalue, refPt1, refPt2, List))

                                                End Select
                                            Else 'direction is defined
                                                'IF LOADING ON A PART OF AN ELEMENT COMES DEFINED AS FOLLOWS
                                                '…ELEMENT LOAD
                                                'list ... PR { GX / GY / GZ } < pr > PX < p1 >.
                                                'list ... PR { GX / GY / GZ } < pr > PX < p1 > < p2 >
                                                'list ... PR { GX / GY / GZ } < pr > PX < p1 > < p2 > PY < p3 > < p4 >
                                                Dim LoadDir As CLoadItemElementOption1.LoadDirections
                                                '{ GX / GY / GZ }
                                                If CUtilities.InstrMulti(inp(valIdx + 1), New String() {"GX", "GY", "GZ"}) = 1 Then
                                                    ' A global direction GX, GY or GZ gives option 1.
                                                    ' InstrMulti is compared with 1 in the same way
                                                    ' InStr is elsewhere.
                                                    If InStr(1, inp(valIdx + 1), "GX") = 1 Then
                                                        LoadDir = CLoadItemElementOption1.LoadDirections.GX
                                                    ElseIf InStr(1, inp(valIdx + 1), "GY") = 1 Then
                                                        LoadDir = CLoadItemElementOption1.LoadDirections.GY
                                                    ElseIf InStr(1, inp(valIdx + 1), "GZ") = 1 Then
                                                        LoadDir = CLoadItemElementOption1.LoadDirections.GZ
                                                    End If
                                                    'Values
                                                    Dim loadvalue As String = CSng(inp(valIdx + 2))
                                                    Dim loadtype As ElementLoadTypes
                                                    Dim refPt1 As PointF = PointF.Empty
                                                    Dim refPt2 As PointF = PointF.Empty

                                                    ' Here the count includes PR itself, so PR,
                                                    ' direction and intensity make 3. A count of 5 adds
                                                    ' one point for a concentrated force, and 7 adds two
                                                    ' points for a partial pressure. Counts such as 4 or
                                                    ' 6 add no item and raise no error.
                                                    Select Case inp.Length - valIdx
                                                        'PR dir pr
                                                        Case 3
                                                            loadtype = ElementLoadTypes.Pressure
                                                            loadvalue = m_model.UnitManager.PressureIn(loadvalue)
                                                            lcase.LoadItems.Add(New CLoadItemElementOption1(LoadDir, loadtype, loadvalue, refPt1, refPt2, List))
                                                        'PR dir pr p1 p2
                                                        Case 5
                                                            loadtype = ElementLoadTypes.Concentrated
                                                            refPt1.X = m_model.UnitManager.LengthIn(inp(valIdx + 3))
                                                            refPt1.Y = m_model.UnitManager.LengthIn(inp(valIdx + 4))
                                                            loadvalue = m_model.UnitManager.ForceIn(loadvalue)
                                                            lcase.LoadItems.Add(New CLoadItemElementOption1(LoadDir, loadtype, loadvalue, refPt1, refPt2, List))
                                                        'PR dir pr p1 p2 p3 p4
                                                        Case 7
                                                            loadtype = ElementLoadTypes.Pressure
                                                            refPt1.X = m_model.UnitManager.LengthIn(inp(valIdx + 3))
                                                            refPt1.Y = m_model.UnitManager.LengthIn(inp(valIdx + 4))
                                                            refPt2.X = m_model.UnitManager.LengthIn(inp(valIdx + 5))
                                                            refPt2.Y = m_model.UnitManager.LengthIn(inp(valIdx + 6))
                                                            loadvalue = m_model.UnitManager.PressureIn(loadvalue)
                                                            lcase.LoadItems.Add(New CLoadItemElementOption1(LoadDir, loadtype, loadvalue, refPt1, refPt2, List))

                                                    End Select

                                                ElseIf CUtilities.InstrMulti(inp(valIdx + 1), New String() {"LX", "LY"}) = 1 Then
                                                    'IF LOADING IS PARALLEL TO LOCAL AXIS OF ELEMENT COMES DEFINED AS FOLLOWS
                                                    '…ELEMENT LOAD
                                                    'list ... PR { LX / LY } < pr >
                                                    Dim Ldir As CLoadItemElementOption3.LoadDirections
                                                    ' LX or LY gives option 3: a pressure along a local
                                                    ' in-plane axis, taking only the intensity. Further
                                                    ' atoms are not read. A direction atom matching none
                                                    ' of GX, GY, GZ, LX or LY adds nothing.
                                                    If InStr(1, inp(valIdx + 1), "LX") = 1 Then
                                                        Ldir = CLoadItemElementOption3.LoadDirections.LX
                                                    ElseIf InStr(1, inp(valIdx + 1), "LY") = 1 Then
                                                        Ldir = CLoadItemElementOption3.LoadDirections.LY
                                                    End If

                                                    Dim loadvalue As String = CSng(inp(valIdx + 2))
                                                    loadvalue = m_model.UnitManager.PressureIn(loadvalue)
                                                    lcase.LoadItems.Add(New CLoadItemElementOption3(Ldir, loadvalue, List))

                                                End If

                                            End If
                                        Else 'trapezoid load
                                            '…ELEMENT LOAD
                                            ' list … TRA { GX / GY / GZ / LX / LY } { X / Y / JT / Z } <pa1> <pa2> <pa3> <pa4>.
                                            ' list … TRA { GX / GY / GZ / LX / LY } { X / Y / JT / Z } <pa1> <pa2> <pa3>.

                                            If InStr(1, inp(valIdx), "TRA") = 1 Then

                                                ' TRA needs a direction from GX, GY, GZ, LX or LY,
                                                ' or the case fails. The atom after the direction
                                                ' then selects option 4 (an X or Y axis atom) or
                                                ' option 5 (JT, values at the element's joints).
                                                If CUtilities.InstrMulti(inp(valIdx + 1), New String() {"GX", "GY", "GZ", "LX", "LY"}) = 1 Then
                                                    If CUtilities.InstrMulti(inp(valIdx + 2), New String() {"X", "Y"}) = 1 Then
                                                        Dim LoadDir As CLoadItemElementOption4.LoadDirections
                                                        If InStr(1, inp(valIdx + 1), "GX") = 1 Then
                                                            LoadDir = CLoadItemElementOption4.LoadDirections.GX
                                                        ElseIf InStr(1, inp(valIdx + 1), "GY") = 1 Then
                                                            LoadDir = CLoadItemElementOption4.LoadDirections.GY
                                                        ElseIf InStr(1, inp(valIdx + 1), "GZ") = 1 Then
                                                            LoadDir = CLoadItemElementOption4.LoadDirections.GZ
                                                        ElseIf InStr(1, inp(valIdx + 1), "LX") = 1 Then
                                                            LoadDir = CLoadItemElementOption4.LoadDirections.LX
                                                        ElseIf InStr(1, inp(valIdx + 1), "LY") = 1 Then
                                                            LoadDir = CLoadItemElementOption4.LoadDirections.LY
                                                        ElseIf InStr(1, inp(valIdx + 1), "Z") = 1 Then
                                                            LoadDir = CLoadItemElementOption4.LoadDirections.Z
                                                        End If


                                                        Dim PAxDir As CLoadItemElementOption4.ElementAxisDirections
                                                        If InStr(1, inp(valIdx + 2), "X") = 1 Then
                                                            PAxDir = CLoadItemElementOption4.ElementAxisDirections.X
                                                        ElseIf InStr(1, inp(valIdx + 2), "Y") = 1 Then
                                                            PAxDir = CLoadItemElementOption4.ElementAxisDirections.Y
                                                        End If

                                                        ' Option 4 takes exactly the start and end pressures
                                                        ' after the axis atom; later atoms are ignored. For
                                                        ' 7 TRA GY X -1 -3 with TRA at index 1, the start is
                                                        ' -1 and the end -3 before conversion.
                                                        Dim v_start As String = m_model.UnitManager.PressureIn(CSng(inp(valIdx + 3)))
                                                        Dim v_end As String = m_model.UnitManager.PressureIn(CSng(inp(valIdx + 4)))

                                                        lcase.LoadItems.Add(New CLoadItemElementOption4(LoadDir, PAxDir, v_start, v_end, List))

                                                        'ELEMENT LOAD
                                                        '...list ... TRA { GX / GY / GZ / LX / LY } JT <pj1> <pj2> <pj3>
                                                        '...list ... TRA { GX / GY / GZ / LX / LY } JT <pj1> <pj2> <pj3> <pj4>
                                                    ElseIf CUtilities.InstrMulti(inp(valIdx + 2), New String() {"JT"}) = 1 Then
                                                        'determine load direction
                                                        Dim direction As CLoadItemElementOption5.LoadDirections
                                                        If InStr(1, inp(valIdx + 1), "GX") = 1 Then
                                                            direction = CLoadItemElementOption5.LoadDirections.GX
                                                        ElseIf InStr(1, inp(valIdx + 1), "GY") = 1 Then
                                                            direction = CLoadItemElementOption5.LoadDirections.GY
                                                        ElseIf InStr(1, inp(valIdx + 1), "GZ") = 1 Then
                                                            direction = CLoadItemElementOption5.LoadDirections.GZ
                                                        ElseIf InStr(1, inp(valIdx + 1), "LX") = 1 Then
                                                            direction = CLoadItemElementOption5.LoadDirections.LX
                                                        ElseIf InStr(1, inp(valIdx + 1), "LY") = 1 Then
                                                            direction = CLoadItemElementOption5.LoadDirections.LY
                                                        End If

                                                        'determine load values F3, F4, F5, F6 !!!
                                                        Dim valF3 As Single = 0
                                                        Dim valF4 As Single = 0
                                                        Dim valF5 As Single = 0
                                                        Dim valF6 As Single = 0
                                                        ' The number of atoms after JT selects three or four
                                                        ' joint values; with three, the fourth stays 0. Any
                                                        ' other count throws, and the Catch turns that into
                                                        ' ParseFailed without passing on the message.
                                                        If inp.Length - (valIdx + 3) = 4 Then
                                                            valF3 = m_model.UnitManager.PressureIn(inp(valIdx + 3))
                                                            valF4 = m_model.UnitManager.PressureIn(inp(valIdx + 4))
                                                            valF5 = m_model.UnitManager.PressureIn(inp(valIdx + 5))
                                                            valF6 = m_model.UnitManager.PressureIn(inp(valIdx + 6))
                                                        ElseIf inp.Length - (valIdx + 3) = 3 Then
                                                            valF3 = m_model.UnitManager.PressureIn(inp(valIdx + 3))
                                                            valF4 = m_model.UnitManager.PressureIn(inp(valIdx + 4))
                                                            valF5 = m_model.UnitManager.PressureIn(inp(valIdx + 5))
                                                            valF6 = 0
                                                        Else
                                                            Throw New Exception("CLoadManager.ProcessBasicLoads error: ELEMENT LOAD TRAPEZOIDAL...JT requires 3 or 4 input points.")
                                                        End If
                                                        lcase.LoadItems.Add(New CLoadItemElementOption5(direction, valF3, valF4, valF5, valF6, List))

                                                    End If

                                                Else
                                                    ' A TRA direction outside the five keywords fails
                                                    ' the case. An axis atom matching neither X, Y nor
                                                    ' JT adds no item and raises no error.
                                                    Return CParser.ParsingOutcomeTypes.ParseFailed
                                                End If

                                            Else
                                                ' A keyword at valIdx that is neither PR nor TRA
                                                ' fails the case.
                                                Return CParser.ParsingOutcomeTypes.ParseFailed
                                            End If
                                        End If
                                    End If

                                    'check presence of unit command
                                    ParseOK = CheckIfUnitCommand(records)
                                Loop Until m_parseUtil.IsNextCharacterACommand(records.Peek, "*")

                            Else
                                ' An ELEMENT record whose second atom does not start with LOA
                                ' gives ParseNotRecognized instead of ParseFailed. Items already
                                ' read stay in the case.
                                Return CParser.ParsingOutcomeTypes.ParseNotRecognized
                            End If
                        ElseIf InStr(1, inp(0), "SEL") = 1 Then
                            'read SELFWEIGHT 
                            Dim direction As LoadDirections = LoadDirections.Y
                            ' SELFWEIGHT defaults to direction Y with factor -1. The Nothing list
                            ' goes to the item unchanged when no LIST follows.
                            Dim factor As Single = -1
                            Dim List As List(Of Integer) = Nothing

                            'process SELFWEIGHT
                            If inp.Length > 1 Then
                                'gather LIST / KEEP ... DROP values if they exist
                                Dim LIST_start As Integer = 0
                                ' LIST is found by containment anywhere in an atom, not by prefix,
                                ' and only its first occurrence counts.
                                For i As Integer = 1 To inp.Length - 1
                                    If InStr(1, inp(i), "LIST") > 0 Then
                                        LIST_start = i
                                        Exit For
                                    End If
                                Next
                                ' When LIST is present, only the tokens before it give the
                                ' direction and factor.
                                If LIST_start > 0 Then
                                    ' The buffer holds exactly the atoms after LIST. For
                                    ' SELFWEIGHT Y -1.2 LIST 1 TO 5, LIST is at index 3, the
                                    ' buffer takes 1, TO and 5, and inp is cut back to SELFWEIGHT
                                    ' Y -1.2.
                                    Dim listbuff(inp.Length - 1 - LIST_start - 1) As String
                                    Dim Idx As Integer = 0
                                    For i As Integer = LIST_start + 1 To inp.Length - 1
                                        listbuff(Idx) = inp(i)
                                        Idx += 1
                                    Next
                                    ' Both members and shells are accepted in the list. No keyword
                                    ' list is passed, unlike the data blocks above.
                                    List = m_parseUtil.ExpandInputList(listbuff, CGroup.EntityTypes.Member Or CGroup.EntityTypes.Shell, Nothing, -1, True)
                                    ReDim Preserve inp(LIST_start - 1)
                                End If
                                'get global direction
                                If inp.Length = 3 Then
                                    ' Three atoms give the direction and then the factor. An
                                    ' unknown direction or a non-numeric factor fails the case.
                                    If InStr(1, inp(1), "X") = 1 Then
                                        direction = CLoadManager.LoadDirections.X
                                    ElseIf InStr(1, inp(1), "Y") = 1 Then
                                        direction = CLoadManager.LoadDirections.Y
                                    ElseIf InStr(1, inp(1), "Z") = 1 Then
                                        direction = CLoadManager.LoadDirections.Z
                                    Else
                                        Return CParser.ParsingOutcomeTypes.ParseFailed
                                    End If

                                    'get factor
                                    If IsNumeric(inp(2)) Then
                                        factor = CSng(inp(2))
                                    Else
                                        Return CParser.ParsingOutcomeTypes.ParseFailed
                                    End If
                                ElseIf inp.Length = 2 Then
                                    ' With two atoms, the single value is either a direction or a
                                    ' factor, and the other keeps its default; SELFWEIGHT -1.1
                                    ' means direction Y, factor -1.1. Other atom counts keep both
                                    ' defaults. A bare SELFWEIGHT record with no further atoms
                                    ' adds no item.
                                    If InStr(1, inp(1), "X") = 1 Then
                                        direction = CLoadManager.LoadDirections.X
                                    ElseIf InStr(1, inp(1), "Y") = 1 Then
                                        direction = CLoadManager.LoadDirections.Y
                                    ElseIf InStr(1, inp(1), "Z") = 1 Then
                                        direction = CLoadManager.LoadDirections.Z
                                    ElseIf IsNumeric(inp(1)) Then
                                        factor = CSng(inp(1))
                                    Else
                                        Return CParser.ParsingOutcomeTypes.ParseFailed
                                    End If
                                End If
                                'create SELFWEIGHT load
                                lcase.LoadItems.Add(New CLoadItemSelfWeight(direction, factor, List))
                            End If
                        ElseIf InStr(1, inp(0), "PME") = 1 Then

                        End If
                    End If

                    'locate Load Case description?
                    Dim nextline As String = records.NextRecord.Trim
                    ' After each record, the next one is inspected without reading it. If it is
                    ' not a comment, does not start a JOI, MEM, ELE, SEL or PME record, and the
                    ' parse utilities flag it as a command, the case is complete and ParseOK is
                    ' returned with that record left as the next one.
                    If Not m_parseUtil.IsCommentOrBlankRecord(nextline) Then
                        If InStr(1, nextline, "JOI") <> 1 AndAlso _
                            InStr(1, nextline, "MEM") <> 1 AndAlso _
                            InStr(1, nextline, "ELE") <> 1 AndAlso _
                            InStr(1, nextline, "SEL") <> 1 AndAlso _
                            InStr(1, nextline, "PME") <> 1 AndAlso _
                            m_parseUtil.IsNextCharacterACommand(records.Peek, "*") _
                        Then 'next record is Load Case definition because if ':'
                            'return OK
                            Return CParser.ParsingOutcomeTypes.ParseOK
                        End If
                    End If
                End While

                'end of file reached
                Return CParser.ParsingOutcomeTypes.ParseEOF
            End If

            'fail if not returned OK
            Return CParser.ParsingOutcomeTypes.ParseFailed

        Catch ex As Exception
            ' Every exception above ends here as ParseFailed, and the exception text is discarded.
            ' This covers index overruns on short records, conversion errors, duplicate keys and
            ' the explicit throws.
            Return CParser.ParsingOutcomeTypes.ParseFailed
        End Try
    End Function
    ''' <summary>
    ''' Joins the atoms from startIndex to the end with single spaces. A startIndex at or past the
    ''' end yields an empty string. From LOAD 1 TITLE DEAD LOAD, starting at 3 gives DEAD LOAD.
    ''' </summary>
    Private Function ConcatenateStrings(ByVal strArr As String(), startIndex As Integer) As String
        Dim builder As New System.Text.StringBuilder()
        For i As Integer = startIndex To strArr.Length - 1
            If builder.Length > 0 Then
                builder.Append(" ")
            End If
            builder.Append(strArr(i))
        Next

        Return builder.ToString()
    End Function
    ''' <summary>
    ''' Applies a following UNIT record, if there is one, through CCommandProcessor.ProcessUnits.
    ''' The record is tested with NextRecord and taken with GetRecord only once it starts with UNI;
    ''' otherwise the method returns False. A UNIT record that ProcessUnits rejects throws, and the
    ''' parse methods' Catch reports that as ParseFailed.
    ''' </summary>
    Private Function CheckIfUnitCommand(ByVal records As CFileRecords, Optional ByVal boolProcessIfUnitCommand As Boolean = True) As Boolean
        If InStr(1, records.NextRecord, "UNI") = 1 Then
            Dim Line As String = CondenseWhiteSpace(records.GetRecord.Trim, 1)
            Dim CmdArr As String() = Line.Split(New Char() {" "c})

            Dim cp As New CCommandProcessor(m_model, m_parseUtil)
            Dim Parsed As CParser.ParsingOutcomeTypes = cp.ProcessUnits(CmdArr)

            If Parsed = CParser.ParsingOutcomeTypes.ParseOK Then
                Return True
            Else
                Throw New Exception("CCommandProcessor.CheckIfUnitCommand error: unable to parse units: " & records.CurrentRecord)
            End If
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Parses one load combination from two records: the command record, re-read after stepping the
    ''' index back, and the record after it holding case and factor pairs. The result is a new
    ''' CLoadCase of type Combination with one CLoadCombination item. Any failure, including a
    ''' reused case number, returns ParseFailed and leaves the dictionary and the counter unchanged.
    ''' </summary>
    Public Function ProcessLoadCombinations(ByVal records As CFileRecords) As CParser.ParsingOutcomeTypes
        Try
            'get LOAD COMBINATION command record
            records.Index -= 1
            Dim Line As String = CondenseWhiteSpace(m_model.Parser.ReadCompleteRecord(records).Trim.ToUpper, 1)

            Dim inp As String() = SplitAtoms(Line, " ")

            Dim cb_type As CLoadCombination.LoadCombOptions
            Dim idx_1 As Integer
            ' The third atom selects the option. If it contains SRS the option is SRSS, if it
            ' contains ABS the option is ABS, and in both cases the case number moves to the
            ' fourth atom. Otherwise the third atom is itself the number. LOAD COMBINATION SRSS 10
            ' ENV gives SRSS case 10 titled ENV; LOAD COMB 11 ULS A gives a normal case 11 titled
            ' ULS A.
            If InStr(1, inp(2), "SRS") > 0 Then
                cb_type = CLoadCombination.LoadCombOptions.SRSS
                idx_1 = 3
            ElseIf InStr(1, inp(2), "ABS") > 0 Then
                cb_type = CLoadCombination.LoadCombOptions.ABS
                idx_1 = 3
            Else
                cb_type = CLoadCombination.LoadCombOptions.Normal
                idx_1 = 2
            End If
            Dim lcID As Integer = CInt(inp(idx_1))

            'Create load case
            If Not m_loadCases.ContainsKey(lcID) Then
                'load case title
                Dim builder As New System.Text.StringBuilder()
                ' The title is every atom after the case number, joined with single spaces, the
                ' same rule ConcatenateStrings applies.
                For i As Integer = idx_1 + 1 To inp.Length - 1
                    If builder.Length > 0 Then
                        builder.Append(" ")
                    End If
                    builder.Append(inp(i))
                Next
                Dim lcase As New CLoadCase(lcID, LoadTypes.Combination, builder.ToString)

                'get Load Combination items
                Line = CondenseWhiteSpace(m_model.Parser.ReadCompleteRecord(records).Trim.ToUpper, 1)
                ' Only this one record supplies components, read as alternating case number and
                ' factor.
                inp = SplitAtoms(Line, " ")

                'process combination components
                Dim cmp As New Dictionary(Of Integer, CLoadCombination.LoadCombItem)
                ' The bound stops at the second-to-last atom, so whole pairs are read and an odd
                ' trailing atom is dropped: 1 1.35 2 1.5 3 gives case 1 at 1.35 and case 2 at 1.5.
                ' Naming a case twice makes Add throw. Component case numbers are not checked
                ' against the dictionary here.
                For i As Integer = 0 To inp.Length - 1 - 1 Step 2
                    Dim lc As Integer = CInt(inp(i))
                    cmp.Add(lc, New CLoadCombination.LoadCombItem(lc, CSng(inp(i + 1))))
                Next

                'Add load items
                Dim combination As New CLoadCombination(lcID, cb_type, builder.ToString, cmp)
                ' The combination is the case's only item and carries the same number, option and
                ' title as the case.
                lcase.LoadItems.Add(combination)

                'add new load case
                m_loadCases.Add(lcID, lcase)

                'update combination counter
                m_loadCombCount += 1

                'return status
                Return CParser.ParsingOutcomeTypes.ParseOK
            Else
                ' A number already used by a basic case or an earlier combination is refused. The
                ' throw is caught below and returned as ParseFailed.
                Throw New Exception("CLoadManager.ProcessLoadCombinations error: load index " & lcID & " already taken.")
            End If

        Catch ex As Exception
            Return CParser.ParsingOutcomeTypes.ParseFailed
        End Try
    End Function

    ''' <summary>
    ''' Returns the manager's own dictionary, not a copy, so changes made through it affect what
    ''' Rotate later walks.
    ''' </summary>
    Public ReadOnly Property LoadCases As Dictionary(Of Integer, CLoadCase)
        Get
            Return m_loadCases
        End Get
    End Property
    ''' <summary>
    ''' Counts combinations stored successfully; basic cases are not included.
    ''' </summary>
    Public ReadOnly Property LoadCombCount As Integer
        Get
            Return m_loadCombCount
        End Get
    End Property

    ''' <summary>
    ''' Applies a change of global axes to every stored load item in place. Only joint loads go
    ''' through trafo, where forces and moments are transformed as vectors. Member, self-weight and
    ''' element option 1, 4 and 5 items use a fixed remap of their global direction instead: X is
    ''' kept, Y becomes Z, and Z becomes Y with the intensity negated, whatever trafo holds.
    ''' Combination items are left as they are. Each call remaps again, so a second call turns a GY
    ''' item back into GY with its sign flipped.
    ''' </summary>
    Public Sub Rotate(trafo As TelreTia.CTrafoFromTo) Implements IRotateGlobal.Rotate
        For Each lc As CLoadCase In m_loadCases.Values
            For Each lit As CLoadItemBase In lc.LoadItems

                Select Case lit.Type
                    Case CLoadItemBase.LoadItemTypes.JointLoad
                        Dim ljoint As CLoadItemJoint = lit
                        ' Components missing from the joint item count as 0 in the vector. All
                        ' three transformed components are written back through
                        ' UpdateLoadItemComponent, absent ones included. For FY = -10 alone, a
                        ' trafo that maps Y onto Z would give FZ = -10 with FX and FY at 0.
                        Dim ff As New TelreTia.Vector3D(0, 0, 0, False)
                        If ljoint.LoadValues.ContainsKey(LoadComponents.ForceX) Then ff.x = ljoint.LoadValues(LoadComponents.ForceX)
                        If ljoint.LoadValues.ContainsKey(LoadComponents.ForceY) Then ff.y = ljoint.LoadValues(LoadComponents.ForceY)
                        If ljoint.LoadValues.ContainsKey(LoadComponents.ForceZ) Then ff.z = ljoint.LoadValues(LoadComponents.ForceZ)
                        ff = trafo.TransformForward(ff)
                        ljoint.UpdateLoadItemComponent(ljoint, LoadComponents.ForceX, ff.x)
                        ljoint.UpdateLoadItemComponent(ljoint, LoadComponents.ForceY, ff.y)
                        ljoint.UpdateLoadItemComponent(ljoint, LoadComponents.ForceZ, ff.z)

                        ' Moments form a separate vector under the same trafo, so force and moment
                        ' components never mix.
                        Dim mm As New TelreTia.Vector3D(0, 0, 0, False)
                        If ljoint.LoadValues.ContainsKey(LoadComponents.MomentX) Then mm.x = ljoint.LoadValues(LoadComponents.MomentX)
                        If ljoint.LoadValues.ContainsKey(LoadComponents.MomentY) Then mm.y = ljoint.LoadValues(LoadComponents.MomentY)
                        If ljoint.LoadValues.ContainsKey(LoadComponents.MomentZ) Then mm.z = ljoint.LoadValues(LoadComponents.MomentZ)
                        mm = trafo.TransformForward(mm)
                        ljoint.UpdateLoadItemComponent(ljoint, LoadComponents.MomentX, mm.x)
                        ljoint.UpdateLoadItemComponent(ljoint, LoadComponents.MomentY, mm.y)
                        ljoint.UpdateLoadItemComponent(ljoint, LoadComponents.MomentZ, mm.z)

                    Case CLoadItemBase.LoadItemTypes.MemberLoad
                        Dim lmem As CLoadItemMember = lit

                        ' Local and projected directions fall through unchanged. Global Y only
                        ' becomes Z, with all values kept.
                        Select Case lmem.DirSpec
                            Case CLoadItemMember.DirSpecs.XGlobal
                                'X does not change
                            Case CLoadItemMember.DirSpecs.YGlobal
                                lmem.DirSpec = CLoadItemMember.DirSpecs.ZGlobal
                            ' Example: UNI GZ with F1 = -4 becomes UNI GY with F1 = 4.
                            Case CLoadItemMember.DirSpecs.ZGlobal
                                'Z -> Y and Y -> Z
                                '= > Y - > -Z
                                'Therefore
                                lmem.DirSpec = CLoadItemMember.DirSpecs.YGlobal
                                ' Only the intensities F1, F5, F7, F8, F9, F10 and F11 change
                                ' sign; F9's NaN marker stays NaN. Positions along the member
                                ' keep their values.
                                lmem.F1 = -lmem.F1
                                lmem.F5 = -lmem.F5
                                lmem.F7 = -lmem.F7
                                lmem.F8 = -lmem.F8
                                lmem.F9 = -lmem.F9
                                lmem.F10 = -lmem.F10
                                lmem.F11 = -lmem.F11
                        End Select

                    Case CLoadItemBase.LoadItemTypes.SelfWeight
                        Dim lmem As CLoadItemSelfWeight = lit

                        ' Self-weight follows the same remap: the default direction Y with factor
                        ' -1 becomes Z with -1, while Z with -1 becomes Y with factor 1.
                        Select Case lmem.Direction
                            Case LoadDirections.X
                                'X does not change
                            Case LoadDirections.Y
                                lmem.Direction = LoadDirections.Z
                            Case LoadDirections.Z
                                'Z -> Y and Y -> Z
                                '= > Y - > -Z
                                'Therefore
                                lmem.Direction = LoadDirections.Y
                                lmem.LoadValue = -lmem.LoadValue
                        End Select

                    Case CLoadItemBase.LoadItemTypes.ElementLoad_Opt1
                        Dim litem As CLoadItemElementOption1 = lit
                        ' For option 1, only Direction and the single Value change, and Value is
                        ' negated only for GZ items.
                        Select Case litem.Direction
                            Case CLoadItemElementOption1.LoadDirections.GX
                                'asume load vector is ||GX. In other words, just X component of the vec. is defined
                                'therefore load value does not change
                            Case CLoadItemElementOption1.LoadDirections.GY
                                'asume load vector is ||GY. In other words, just Y component of the vec. is defined
                                'after rotation -GY -> +GZ
                                litem.Direction = CLoadItemElementOption1.LoadDirections.GZ
                            Case CLoadItemElementOption1.LoadDirections.GZ
                                'asume load vector is ||GZ. In other words, just Z component of the vec. is defined
                                'after rotation -GZ -> -GY
                                'Therefore coordinates of the vector do change sign too
                                litem.Direction = CLoadItemElementOption1.LoadDirections.GY
                                litem.Value = -litem.Value
                        End Select

                    Case CLoadItemBase.LoadItemTypes.ElementLoad_Opt2
                        'no need for rotation because direction is included in load item intensity
                    Case CLoadItemBase.LoadItemTypes.ElementLoad_Opt3
                        'local element load does not need repositioning
                    Case CLoadItemBase.LoadItemTypes.ElementLoad_Opt4
                        Dim litem As CLoadItemElementOption4 = lit
                        ' Option 4 negates both start and end values for GZ. LX, LY and any other
                        ' direction are left as read.
                        Select Case litem.Direction
                            Case CLoadItemElementOption4.LoadDirections.GX
                                'asume load vector is ||GX. In other words, just X component of the vec. is defined
                                'therefore load value does not change
                            Case CLoadItemElementOption4.LoadDirections.GY
                                'asume load vector is ||GY. In other words, just Y component of the vec. is defined
                                'after rotation -GY -> +GZ
                                litem.Direction = CLoadItemElementOption4.LoadDirections.GZ
                            Case CLoadItemElementOption4.LoadDirections.GZ
                                'asume load vector is ||GZ. In other words, just Z component of the vec. is defined
                                'after rotation -GZ -> -GY
                                'Therefore coordinates of the vector do change sign too
                                litem.Direction = CLoadItemElementOption4.LoadDirections.GY
                                litem.ValueAtStart = -litem.ValueAtStart
                                litem.ValueAtEnd = -litem.ValueAtEnd
                        End Select

                    Case CLoadItemBase.LoadItemTypes.ElementLoad_Opt5
                        Dim lit5 As CLoadItemElementOption5 = lit

                        ' Option 5 negates all four joint values together for GZ, so the pattern
                        ' across the joints keeps its shape while its sign flips.
                        Select Case lit5.Direction
                            Case CLoadItemElementOption5.LoadDirections.GX
                                'GX is not influenced by the rotation
                            Case CLoadItemElementOption5.LoadDirections.GY
                                'GY -> +GZ
                                'therefore sign for all values F3-F6 does not change
                                lit5.Direction = CLoadItemElementOption5.LoadDirections.GZ
                            Case CLoadItemElementOption5.LoadDirections.GZ
                                'GZ -> -GY
                                'therefore loads do change sign

                                lit5.Direction = CLoadItemElementOption5.LoadDirections.GY
                                lit5.ValueF3 = -lit5.ValueF3
                                lit5.ValueF4 = -lit5.ValueF4
                                lit5.ValueF5 = -lit5.ValueF5
                                lit5.ValueF6 = -lit5.ValueF6

                        End Select

                End Select
            Next
        Next
    End Sub

    ''' <summary>
    ''' Keys of a joint item's component dictionary. Rotate reads the three forces and the three
    ''' moments as two separate vectors.
    ''' </summary>
    Public Enum LoadComponents
        ForceX = 0
        ForceY = 1
        ForceZ = 2
        MomentX = 3
        MomentY = 4
        MomentZ = 5
    End Enum

    ''' <summary>
    ''' Global axis of a self-weight item; the parser defaults to Y.
    ''' </summary>
    Public Enum LoadDirections
        X = 1
        Y = 2
        Z = 3
    End Enum

    ''' <summary>
    ''' Load type stored on each case. Basic types come only from LOADTYPE words in
    ''' ProcessBasicLoads. Combination, set apart at 100, is given only to cases made by
    ''' ProcessLoadCombinations.
    ''' </summary>
    Public Enum LoadTypes As Integer
        None = 0
        Dead = 1
        Live = 2
        RoofLive = 3
        Wind = 4
        Seismic = 5
        Snow = 6
        Fluids = 7
        Soil = 8
        RainWaterIce = 9
        Ponding = 10
        Dust = 11
        Traffic = 12
        Temperature = 13
        Accidental = 14
        Flood = 15
        Ice = 16
        WindOnIce = 17
        CraneHook = 18
        Mass = 19
        Gravity = 20
        Push = 21
        [Combination] = 100
    End Enum
    ''' <summary>
    ''' Chosen by the number of values in an ELEMENT LOAD record. A concentrated item holds a force
    ''' at one point; a pressure item holds a pressure over the whole element or between two points.
    ''' </summary>
    Public Enum ElementLoadTypes
        Pressure = 1
        Concentrated = 2
    End Enum
End Class
