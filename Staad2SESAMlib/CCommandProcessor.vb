''' <summary>
''' Applies parsed STAAD commands to a shared CModel. Unit settings go to the UnitManager, joints
''' and elements are added by id, and later commands change the members and shells already stored
''' under those ids. Commands given as one string are cleaned the same way throughout: continuation
''' tokens are stripped, whitespace is condensed, the text is split on ';' into records and on
''' spaces into atoms. ExpandInputList then turns the leading atoms into ids, and its by-reference
''' index tells the code where the trailing keyword sits. CONSTANTS and SUPPORTS instead read
''' records themselves from a CFileRecords cursor until a record no longer belongs to them. Because
''' targets are looked up by id in m_model.Elements and m_model.Coordinates, the commands that add
''' them through AddElement and AddCoordinate have to run first.
''' </summary>
Public Class CCommandProcessor
    ' Class to process STAAD commands
    Private m_model As CModel
    ''' <summary>
    ''' Parse helper supplied by the caller; every ExpandInputList and StripContinuationTokens call
    ''' here goes through it, while the block readers reach ReadCompleteRecord and the comment test
    ''' through m_model.Parser instead.
    ''' </summary>
    Private m_parseUtil As CParser.CParseUtilities

#Region "Constructor"
    ''' <summary>
    ''' Stores the model that every Process method below changes and the parse helper that splits
    ''' and expands id lists.
    ''' </summary>
    Public Sub New(model As CModel, ByVal parseUtils As CParser.CParseUtilities)
        m_model = model
        m_parseUtil = parseUtils
    End Sub
#End Region

#Region "Command processing"
    ''' <summary>
    ''' Starts at index 1, so args(0) is never examined; each remaining atom is tested against the
    ''' length patterns first and the force patterns after, and the first branch that matches wins.
    ''' For 'UNIT METER KNS', METER sets the length unit and KNS the force unit; a kind that is not
    ''' named keeps its previous value.
    ''' </summary>
    Public Function ProcessUnits(ByVal args() As String) As CParser.ParsingOutcomeTypes
        ' Process UNIT command
        ' Parse the record: one atom, one length and one force unit apparently, other force units also exist ?
        For i As Integer = 1 To args.Length - 1
            Dim strAtom As String = args(i)

            ' InStr returns a 1-based position or 0, so '> 0' accepts the pattern anywhere in the
            ' atom, not only as a prefix: INCH and INCHES both select INCH.
            If InStr(1, strAtom, "INC") > 0 Then
                m_model.UnitManager.LengthUnit = CUnits.LengthUnits.INCH
            ElseIf InStr(1, strAtom, "FEE") > 0 OrElse InStr(1, strAtom, "FT") > 0 OrElse InStr(1, strAtom, "FO") > 0 Then
                m_model.UnitManager.LengthUnit = CUnits.LengthUnits.FEET
            ElseIf InStr(1, strAtom, "CM") > 0 Then
                m_model.UnitManager.LengthUnit = CUnits.LengthUnits.CM
            ElseIf InStr(1, strAtom, "MET") > 0 Then
                m_model.UnitManager.LengthUnit = CUnits.LengthUnits.METER
            ElseIf InStr(1, strAtom, "MMS") > 0 Then
                m_model.UnitManager.LengthUnit = CUnits.LengthUnits.MMS
            ElseIf InStr(1, strAtom, "DME") > 0 Then
                m_model.UnitManager.LengthUnit = CUnits.LengthUnits.DME
            ElseIf InStr(1, strAtom, "KM") > 0 Then
                m_model.UnitManager.LengthUnit = CUnits.LengthUnits.KM
            ElseIf InStr(1, strAtom, "KIP") > 0 Then
                m_model.UnitManager.ForceUnit = CUnits.ForceUnits.KIP
            ElseIf InStr(1, strAtom, "POU") > 0 Then
                m_model.UnitManager.ForceUnit = CUnits.ForceUnits.POUND
            ElseIf InStr(1, strAtom, "KG") > 0 Then
                m_model.UnitManager.ForceUnit = CUnits.ForceUnits.KG
            ElseIf InStr(1, strAtom, "MTO") > 0 Then
                m_model.UnitManager.ForceUnit = CUnits.ForceUnits.MTON
            ElseIf InStr(1, strAtom, "NEW") > 0 Then
                m_model.UnitManager.ForceUnit = CUnits.ForceUnits.NEWTON
            ElseIf InStr(1, strAtom, "KNS") > 0 OrElse InStr(1, strAtom, "KN") > 0 Then
                m_model.UnitManager.ForceUnit = CUnits.ForceUnits.KNS
            ElseIf InStr(1, strAtom, "MNS") > 0 Then
                m_model.UnitManager.ForceUnit = CUnits.ForceUnits.MNS
            ElseIf InStr(1, strAtom, "DNS") > 0 Then
                m_model.UnitManager.ForceUnit = CUnits.ForceUnits.DNS
            Else
                ' Unit not recognized
                Return CParser.ParsingOutcomeTypes.ParseNotRecognized
            End If
        Next
        ' Reached only when every atom was recognised; an unrecognised atom returns
        ' ParseNotRecognized early, but units set by earlier atoms of the same command stay
        ' applied.
        Return CParser.ParsingOutcomeTypes.ParseOK
    End Function


    ''' <summary>
    ''' Only the coordinate form is handled; each ';'-separated record is read as 'id x y z', with
    ''' CInt and CSng throwing on non-numeric text and no Try to catch it here.
    ''' </summary>
    Public Function ProcessJoint(ByVal cmd As CParser.JOINT_COMMAND, ByVal input As String) As CParser.ParsingOutcomeTypes
        ' Process a JOINT command
        Select Case cmd.Type
            Case (CParser.JOINT_Options.Coordinates)
                ' Same cleaning pipeline used by every single-string command in this class: strip
                ' continuation tokens, condense whitespace runs, then split on ';' into records.
                Dim strRecords() As String = Split(TelreTia.CUtilities.CondenseWhiteSpace(m_parseUtil.StripContinuationTokens(input), 1), ";")
                For Each strRecord As String In strRecords
                    Dim strAtoms() As String = TelreTia.CUtilities.SplitAtoms(strRecord, " ")
                    ' Atoms past the fourth are ignored and a shorter record raises an index
                    ' exception; the coordinates are stored as read, without the LengthIn
                    ' conversion applied to offsets and thicknesses below.
                    m_model.AddCoordinate(CInt(strAtoms(0)), CSng(strAtoms(1)), CSng(strAtoms(2)), CSng(strAtoms(3)))
                Next
                Return CParser.ParsingOutcomeTypes.ParseOK
            Case Else
                ' Other JOINT options throw instead of returning an outcome, so the caller sees an
                ' exception rather than ParseNotRecognized.
                Throw New Exception("CCommandProcessor.ProcessJoint error: unknown type " & cmd.Type.ToString)
        End Select
    End Function

    ''' <summary>
    ''' Input that is Nothing or "" returns ParseOK before the option is examined, because VB string
    ''' equality treats Nothing and the empty string alike. The list-based options share one
    ''' pattern: expand the atoms ahead of a keyword into member ids, then act only on listed
    ''' elements of member types.
    ''' </summary>
    Public Function ProcessMember(ByVal cmd As CParser.MEMBER_COMMAND, input As String) As CParser.ParsingOutcomeTypes
        ' "pf" (PMember Factor) has a record too, but ignore
        If input = vbNullString Then
            ' Exit on empty input
            Return CParser.ParsingOutcomeTypes.ParseOK
        End If

        Select Case cmd.Type

            Case (CParser.MEMBER_Options.Incidences)

                Dim strRecords() As String = Split(TelreTia.CUtilities.CondenseWhiteSpace(m_parseUtil.StripContinuationTokens(input), 1), ";")
                For Each strRecord As String In strRecords
                    Dim strAtoms() As String = TelreTia.CUtilities.SplitAtoms(strRecord, " ")
                    ' Atom 0 is the element id and every later atom a joint id; no element type is
                    ' passed, only the id and the joint list.
                    Dim intID As Integer = CInt(strAtoms(0))

                    Dim intJoints As New List(Of Integer)
                    For i As Integer = 1 To strAtoms.Length - 1
                        intJoints.Add(CInt(strAtoms(i)))
                    Next

                    ' Never update existing verteces; always add element (member could be updated from PMEMBER)
                    m_model.AddElement(intID, intJoints)
                Next
                Return CParser.ParsingOutcomeTypes.ParseOK


            Case (CParser.MEMBER_Options.Offsets)
                ' MEMBER OFFSET
                ' e.g. - memb offs 1 5 sta 1.67 0, 2 4 sta 0 -.3

                ' "rs <ref> <value> ..." - actions referring to phantom members; not implemented
                Dim strRecords() As String = Split(TelreTia.CUtilities.CondenseWhiteSpace(m_parseUtil.StripContinuationTokens(input), 1), ";")
                For Each strRecord As String In strRecords

                    Dim strAtoms() As String = TelreTia.CUtilities.SplitAtoms(strRecord, " ")

                    Dim intAtom As Integer = 0
                    ' Collects member ids until a STA or END atom; afterwards intAtom is used as
                    ' that atom's index, and a value of 0 is taken to mean no such atom followed
                    ' the list.
                    Dim intMembers As List(Of Integer) = m_parseUtil.ExpandInputList(strAtoms, CGroup.EntityTypes.Member, New List(Of String)({"STA", "END"}), intAtom, True)
                    ' LOCAL is recognised only directly after STA/END and moves the three offset
                    ' values one atom to the right.
                    Dim blnIsLocal As Boolean = (InStr(1, strAtoms(intAtom + 1), "LOC") = 1)

                    Dim v As TelreTia.Vector3D
                    ' Worked example: for '1 5 STA 1.0 0 -0.5' intAtom is 2, so x, y and z come
                    ' from atoms 3, 4 and 5; with 'STA LOCAL' they come from atoms 4, 5 and 6.
                    If intAtom > 0 Then
                        ' Reference atom, now there is a vector
                        If blnIsLocal Then
                            ' Each component is converted from the current length unit by
                            ' LengthIn, so a UNIT command placed later does not affect offsets
                            ' already read; three numeric atoms must follow or a cast or index
                            ' exception propagates.
                            Dim fX As Single = m_model.UnitManager.LengthIn(CSng(strAtoms(intAtom + 2)))
                            Dim fY As Single = m_model.UnitManager.LengthIn(CSng(strAtoms(intAtom + 3)))
                            Dim fZ As Single = m_model.UnitManager.LengthIn(CSng(strAtoms(intAtom + 4)))
                            v = New TelreTia.Vector3D(fX, fY, fZ, False)
                        Else
                            Dim fX As Single = m_model.UnitManager.LengthIn(CSng(strAtoms(intAtom + 1)))
                            Dim fY As Single = m_model.UnitManager.LengthIn(CSng(strAtoms(intAtom + 2)))
                            Dim fZ As Single = m_model.UnitManager.LengthIn(CSng(strAtoms(intAtom + 3)))
                            v = New TelreTia.Vector3D(fX, fY, fZ, False)
                        End If
                    Else
                        ' no reference atom, no vector
                        v = Nothing
                    End If

                    ' Only Beam2 and Truss elements receive offsets; other element types in the
                    ' list are passed over without error. When intAtom is 0, atom 0 is tested for
                    ' STA/END instead, and a member id there fails that test.
                    For Each intID As Integer In intMembers
                        Select Case m_model.Elements(intID).ElementType
                            Case CElement.ElementTypes.Beam2, CElement.ElementTypes.Truss
                                Dim mbr As CMember = DirectCast(m_model.Elements(intID), CMember)

                                If InStr(1, strAtoms(intAtom), "STA") = 1 Then
                                    ' "start"
                                    mbr.AddEndOffset(blnIsLocal, CMember.EndOffsetTypes.AtStart, v)
                                ElseIf InStr(1, strAtoms(intAtom), "END") = 1 Then
                                    mbr.AddEndOffset(blnIsLocal, CMember.EndOffsetTypes.AtEnd, v)
                                Else
                                    ' Returning here abandons the remaining members and records,
                                    ' while offsets already added to earlier members stay in the
                                    ' model.
                                    Return CParser.ParsingOutcomeTypes.ParseFailed
                                End If
                        End Select
                    Next

                Next
                Return CParser.ParsingOutcomeTypes.ParseOK


            ' Every listed Beam2 or Truss member becomes a plain Truss, whatever follows the list.
            Case (CParser.MEMBER_Options.Truss)

                Dim strRecords() As String = Split(TelreTia.CUtilities.CondenseWhiteSpace(m_parseUtil.StripContinuationTokens(input), 1), ";")
                For Each strRecord As String In strRecords
                    Dim strAtoms() As String = TelreTia.CUtilities.SplitAtoms(strRecord, " ")
                    Dim intAtom As Integer = 0
                    ' The member list ends at a TEN atom; a non-zero intAtom afterwards means such
                    ' an atom followed the ids.
                    Dim intMembers As List(Of Integer) = m_parseUtil.ExpandInputList(strAtoms, CGroup.EntityTypes.Member, New List(Of String)({"TEN"}), intAtom, True)
                    For Each intID As Integer In intMembers
                        Select Case m_model.Elements(intID).ElementType
                            Case CElement.ElementTypes.Beam2, CElement.ElementTypes.Truss
                                Dim mbr As CMember = DirectCast(m_model.Elements(intID), CMember)
                                ' Default truss (don't know yet if member is in tension or compression so let postprocessing take care of this)
                                mbr.ElementType = CElement.ElementTypes.Truss
                        End Select
                    Next

                    ' This check runs after the members have been retyped, so they stay Truss even
                    ' though the outcome is ParseNotImplemented and later records are not
                    ' processed.
                    If intAtom > 0 Then
                        ' Uh oh, the TENSION or COMPRESSION command refers to phantom members
                        Return CParser.ParsingOutcomeTypes.ParseNotImplemented
                    End If
                Next
                Return CParser.ParsingOutcomeTypes.ParseOK


            ' Only Beam2 or Truss members are matched, so a member already marked TrussCompression
            ' or TrussTension keeps that type; a later TENSION does not override an earlier
            ' COMPRESSION.
            Case CParser.MEMBER_Options.Tension

                Dim strRecords() As String = Split(TelreTia.CUtilities.CondenseWhiteSpace(m_parseUtil.StripContinuationTokens(input), 1), ";")
                For Each strRecord As String In strRecords
                    Dim strAtoms() As String = TelreTia.CUtilities.SplitAtoms(strRecord, " ")
                    Dim intAtom As Integer = 0
                    ' Nothing as the keyword list means no keyword ends the expansion; intAtom is
                    ' not read afterwards in this branch.
                    Dim intMembers As List(Of Integer) = m_parseUtil.ExpandInputList(strAtoms, CGroup.EntityTypes.Member, Nothing, intAtom, True)
                    For Each intID As Integer In intMembers
                        Select Case m_model.Elements(intID).ElementType
                            Case CElement.ElementTypes.Beam2, CElement.ElementTypes.Truss
                                Dim mbr As CMember = DirectCast(m_model.Elements(intID), CMember)
                                ' Member is specified in tension
                                mbr.ElementType = CElement.ElementTypes.TrussTension
                        End Select
                    Next
                Next

                Return CParser.ParsingOutcomeTypes.ParseOK


            ' Mirror of the TENSION branch, setting TrussCompression on Beam2 or Truss members and
            ' leaving already-typed tension or compression members as they are.
            Case (CParser.MEMBER_Options.Compression)

                Dim strRecords() As String = Split(TelreTia.CUtilities.CondenseWhiteSpace(m_parseUtil.StripContinuationTokens(input), 1), ";")
                For Each strRecord As String In strRecords
                    Dim strAtoms() As String = TelreTia.CUtilities.SplitAtoms(strRecord, " ")

                    Dim intAtom As Integer = 0
                    Dim intMembers As List(Of Integer) = m_parseUtil.ExpandInputList(strAtoms, CGroup.EntityTypes.Member, Nothing, intAtom, True)
                    For Each intID As Integer In intMembers
                        Select Case m_model.Elements(intID).ElementType
                            Case CElement.ElementTypes.Beam2, CElement.ElementTypes.Truss
                                Dim mbr As CMember = DirectCast(m_model.Elements(intID), CMember)
                                ' Member is specified in compression
                                mbr.ElementType = CElement.ElementTypes.TrussCompression
                        End Select
                    Next

                Next

                Return CParser.ParsingOutcomeTypes.ParseOK


            ' Cables get the same TrussTension type as TENSION members, so afterwards the two
            ' cannot be told apart in the model.
            Case (CParser.MEMBER_Options.Cable)

                Dim strRecords() As String = Split(TelreTia.CUtilities.CondenseWhiteSpace(m_parseUtil.StripContinuationTokens(input), 1), ";")
                For Each strRecord As String In strRecords
                    Dim strAtoms() As String = TelreTia.CUtilities.SplitAtoms(strRecord, " ")

                    Dim intAtom As Integer = 0
                    Dim intMembers As List(Of Integer) = m_parseUtil.ExpandInputList(strAtoms, CGroup.EntityTypes.Member, Nothing, intAtom, True)
                    For Each intID As Integer In intMembers
                        Select Case m_model.Elements(intID).ElementType
                            Case CElement.ElementTypes.Beam2, CElement.ElementTypes.Truss
                                Dim mbr As CMember = DirectCast(m_model.Elements(intID), CMember)
                                ' According to STAAD doc, a cable has tensile capability and no bending stiffness
                                mbr.ElementType = CElement.ElementTypes.TrussTension
                        End Select
                    Next
                Next

                Return CParser.ParsingOutcomeTypes.ParseOK


            ' Worked example: '5 19 STA MZ FX' expands to members 5 and 19, intAtom is 2, er
            ' becomes AtStart and rf becomes ReleaseMZ Or ReleaseFX.
            Case (CParser.MEMBER_Options.Releases)
                ' e.g.: releases 5 19 sta mz fx
                Dim strRecords() As String = Split(TelreTia.CUtilities.CondenseWhiteSpace(m_parseUtil.StripContinuationTokens(input), 1), ";")
                For Each strRecord As String In strRecords
                    Dim strAtoms() As String = TelreTia.CUtilities.SplitAtoms(strRecord, " ")

                    Dim intAtom As Integer = 0
                    ' STA, END and BOTH end the id list; the atom at intAtom selects which end the
                    ' flags apply to.
                    Dim intMembers As List(Of Integer) = m_parseUtil.ExpandInputList(strAtoms, CGroup.EntityTypes.Member, New List(Of String)({"STA", "END", "BOTH"}), intAtom, True)

                    ' er starts as AtNone, but every path that would leave it there returns
                    ' ParseNotRecognized, so after this block it holds one of the three end
                    ' options.
                    Dim er As CMember.EndReleaseOptions = CMember.EndReleaseOptions.AtNone
                    If InStr(1, strAtoms(intAtom), "STA") = 1 Then
                        ' Release at start
                        er = CMember.EndReleaseOptions.AtStart
                    ElseIf InStr(1, strAtoms(intAtom), "END") = 1 Then
                        ' Release at end
                        er = CMember.EndReleaseOptions.AtEnd
                    ElseIf InStr(1, strAtoms(intAtom), "BOTH") = 1 Then
                        ' Release at both ends
                        er = CMember.EndReleaseOptions.AtBoth
                    Else
                        ' unrecognized
                        Return CParser.ParsingOutcomeTypes.ParseNotRecognized
                    End If

                    ' Process release options
                    Dim rf As CMember.ReleaseFlags = CMember.ReleaseFlags.None
                    ' Every atom after the end keyword must be a DOF code matched by prefix; the
                    ' flags are combined with Or, so order and repeats don't matter. An unknown
                    ' atom returns before any member of this record is changed.
                    For i As Integer = intAtom + 1 To strAtoms.Length - 1
                        If InStr(1, strAtoms(i), "FX") = 1 Then
                            ' Translation in X
                            rf = (rf Or CMember.ReleaseFlags.ReleaseFX)
                        ElseIf InStr(1, strAtoms(i), "FY") = 1 Then
                            ' Translation in Y
                            rf = (rf Or CMember.ReleaseFlags.ReleaseFY)
                        ElseIf InStr(1, strAtoms(i), "FZ") = 1 Then
                            ' Translation in Z
                            rf = (rf Or CMember.ReleaseFlags.ReleaseFZ)
                        ElseIf InStr(1, strAtoms(i), "MX") = 1 Then
                            ' Rotation about X
                            rf = (rf Or CMember.ReleaseFlags.ReleaseMX)
                        ElseIf InStr(1, strAtoms(i), "MY") = 1 Then
                            ' Rotation about Y
                            rf = (rf Or CMember.ReleaseFlags.ReleaseMY)
                        ElseIf InStr(1, strAtoms(i), "MZ") = 1 Then
                            ' Rotation about Z
                            rf = (rf Or CMember.ReleaseFlags.ReleaseMZ)
                        Else
                            ' Unrecognized
                            Return CParser.ParsingOutcomeTypes.ParseNotRecognized
                        End If
                    Next

                    ' Assign to member(s)
                    For Each intID As Integer In intMembers
                        ' Only Beam2 elements take end releases, so Truss members in the list are
                        ' skipped; BOTH writes the same flag set to the start and the end.
                        Select Case m_model.Elements(intID).ElementType
                            Case (CElement.ElementTypes.Beam2)
                                Dim mbr As CMember = DirectCast(m_model.Elements(intID), CMember)
                                Select Case er
                                    Case (CMember.EndReleaseOptions.AtStart)
                                        mbr.ReleaseAtStart = rf
                                    Case (CMember.EndReleaseOptions.AtEnd)
                                        mbr.ReleaseAtEnd = rf
                                    Case (CMember.EndReleaseOptions.AtBoth)
                                        mbr.ReleaseAtStart = rf
                                        mbr.ReleaseAtEnd = rf
                                    Case Else
                                        Return CParser.ParsingOutcomeTypes.ParseNotRecognized
                                End Select

                        End Select
                    Next

                Next
                Return CParser.ParsingOutcomeTypes.ParseOK

            ' Member properties are not converted into the model; the branch returns
            ' ParseNotRecognized without touching anything.
            Case (CParser.MEMBER_Options.Properties)
                ' just ignore
                Return CParser.ParsingOutcomeTypes.ParseNotRecognized

            Case Else
                ' As in ProcessJoint, an option with no branch here throws instead of returning an
                ' outcome.
                Throw New Exception("CCommandProcessor.ProcessMember error: unknown type " & cmd.Type.ToString)
        End Select

    End Function

    ''' <summary>
    ''' Shell commands use the same record and atom pipeline as ProcessMember, but with no early
    ''' return on empty input.
    ''' </summary>
    Public Function ProcessElement(ByVal cmd As CParser.ELEMENT_COMMAND, ByVal input As String) As CParser.ParsingOutcomeTypes
        ' Process an ELEMENT command
        Select Case cmd.Type
            Case (CParser.ELEMENT_Options.IncidencesShell)
                Dim strRecords() As String = Split(TelreTia.CUtilities.CondenseWhiteSpace(m_parseUtil.StripContinuationTokens(input), 1), ";")
                For Each strRecord As String In strRecords
                    Dim strAtoms() As String = TelreTia.CUtilities.SplitAtoms(strRecord, " ")
                    ' Same layout as member incidences, 'id j1 j2 ...'; every record is added
                    ' through AddElement, never merged into an existing element.
                    Dim intID As Integer = CInt(strAtoms(0))

                    Dim intJoints As New List(Of Integer)
                    For i As Integer = 1 To strAtoms.Length - 1
                        intJoints.Add(CInt(strAtoms(i)))
                    Next

                    ' Never update existing verteces; always add element (member could be updated from PMEMBER)
                    m_model.AddElement(intID, intJoints)

                Next
                Return CParser.ParsingOutcomeTypes.ParseOK

            ' Solid incidences add nothing and report ParseNotImplemented.
            Case (CParser.ELEMENT_Options.IncidencesSolid)
                Return CParser.ParsingOutcomeTypes.ParseNotImplemented

            Case (CParser.ELEMENT_Options.Properties)
                ' e.g. element prop 1-25 thick 25.0
                Dim strRecords() As String = Split(TelreTia.CUtilities.CondenseWhiteSpace(m_parseUtil.StripContinuationTokens(input), 1), ";")
                For Each strRecord As String In strRecords

                    Dim strAtoms() As String = TelreTia.CUtilities.SplitAtoms(strRecord, " ")

                    Dim intAtom As Integer
                    ' For '<ids> THICK 25.0' the list stops at the THICK atom, and atom intAtom+1
                    ' holds the thickness; it is converted once by LengthIn and applied to every
                    ' listed element. intAtom relies on VB's default of 0 for an unassigned
                    ' Integer.
                    Dim intElements As List(Of Integer) = m_parseUtil.ExpandInputList(strAtoms, CGroup.EntityTypes.Shell, New List(Of String)({"THI"}), intAtom, True)
                    Dim fThickness As Single = m_model.UnitManager.LengthIn(CSng(strAtoms(intAtom + 1)))

                    For Each intID As Integer In intElements
                        ' CType to CShell throws InvalidCastException if a listed id belongs to a
                        ' member, and nothing in this method catches it.
                        CType(m_model.Elements.Item(intID), CShell).Thickness = fThickness
                    Next

                Next
                Return CParser.ParsingOutcomeTypes.ParseOK

            Case (CParser.ELEMENT_Options.Releases)
                ' 7.3Ahum. Unsure that this really applies to shell elements, it smells like dynamic modelling...
                Dim strRecords() As String = Split(TelreTia.CUtilities.CondenseWhiteSpace(m_parseUtil.StripContinuationTokens(input), 1), ";")
                For Each strRecord As String In strRecords
                    Dim strAtoms() As String = TelreTia.CUtilities.SplitAtoms(strRecord, " ")

                    Dim intAtom As Integer = 0
                    ' The ids are expanded as EntityTypes.Member and the list ends at a J1–J4
                    ' atom; only Shell4 elements among them are changed below.
                    Dim intMembers As List(Of Integer) = m_parseUtil.ExpandInputList(strAtoms, CGroup.EntityTypes.Member, New List(Of String)({"J1", "J2", "J3", "J4"}), intAtom, True)

                    ' er has no explicit initial value, so if the atom matches none of J1–J4 it
                    ' keeps the enum's zero value and processing continues instead of returning.
                    Dim er As CShell.CornerReleaseIndexes
                    If InStr(1, strAtoms(intAtom), "J1") = 1 Then
                        ' Release at J1
                        er = CShell.CornerReleaseIndexes.AtJ1
                    ElseIf InStr(1, strAtoms(intAtom), "J2") = 1 Then
                        ' Release at J2
                        er = CShell.CornerReleaseIndexes.AtJ2
                    ElseIf InStr(1, strAtoms(intAtom), "J3") = 1 Then
                        ' Release at J3
                        er = CShell.CornerReleaseIndexes.AtJ3
                    ElseIf InStr(1, strAtoms(intAtom), "J4") = 1 Then
                        ' Release at J4
                        er = CShell.CornerReleaseIndexes.AtJ4
                    End If

                    ' Process release options
                    Dim sRF As CShell.ReleaseFlags = CShell.ReleaseFlags.None
                    ' Same prefix-matched DOF codes as member releases, built into
                    ' CShell.ReleaseFlags; an unknown code returns before any shell of this record
                    ' is touched.
                    For i As Integer = intAtom + 1 To strAtoms.Length - 1
                        If InStr(1, strAtoms(i), "FX") = 1 Then
                            ' Translation in X
                            sRF = (sRF Or CShell.ReleaseFlags.ReleaseFX)
                        ElseIf InStr(1, strAtoms(i), "FY") = 1 Then
                            ' Translation in Y
                            sRF = (sRF Or CShell.ReleaseFlags.ReleaseFY)
                        ElseIf InStr(1, strAtoms(i), "FZ") = 1 Then
                            ' Translation in Z
                            sRF = (sRF Or CShell.ReleaseFlags.ReleaseFZ)
                        ElseIf InStr(1, strAtoms(i), "MX") = 1 Then
                            ' Rotation about X
                            sRF = (sRF Or CShell.ReleaseFlags.ReleaseMX)
                        ElseIf InStr(1, strAtoms(i), "MY") = 1 Then
                            ' Rotation about Y
                            sRF = (sRF Or CShell.ReleaseFlags.ReleaseMY)
                        ElseIf InStr(1, strAtoms(i), "MZ") = 1 Then
                            ' Rotation about Z
                            sRF = (sRF Or CShell.ReleaseFlags.ReleaseMZ)
                        Else
                            ' Unrecognized
                            Return CParser.ParsingOutcomeTypes.ParseNotRecognized
                        End If
                    Next

                    ' Create CElementReleaseData object
                    Dim releaseData As New CShell.CElementReleaseData(sRF, er)

                    ' Assign to shell(s)
                    For Each intID As Integer In intMembers
                        ' Each Shell4 id in the list gets the release data built for this record,
                        ' one corner index plus its flags; other element types are skipped.
                        Select Case m_model.Elements(intID).ElementType
                            Case (CElement.ElementTypes.Shell4)
                                Dim shl As CShell = DirectCast(m_model.Elements(intID), CShell)
                                shl.ReleaseData = releaseData
                        End Select
                    Next

                Next
                Return CParser.ParsingOutcomeTypes.ParseOK

            Case Else
                ' As in the other dispatchers, an option with no branch here throws.
                Throw New Exception("CCommandProcessor.ProcessElement error: unknown type " & cmd.Type.ToString)
        End Select
    End Function

    ''' <summary>
    ''' Reads the CONSTANTS block record by record from the shared cursor rather than from a
    ''' pre-split string, and dispatches on atom 0: MAT assigns material names, E/G/POI/DEN/ALP/CDA
    ''' assign a property value, and BET assigns beta angles. Any other record ends the block. Every
    ''' exception inside, including the ones thrown on purpose below, is caught and returned as
    ''' ParseFailed, so their messages never reach the caller.
    ''' </summary>
    Public Function ProcessConstants(ByVal records As CFileRecords, ByRef boolReadPastEOB As Boolean) As CParser.ParsingOutcomeTypes
        ' Process CONSTANTS command; e and g coincide in STAAD and SESAM
        Dim strMaterial As String = vbNullString

        Try
            Do While Not records.IsEOF
                ' Saved so that the first record that is not a constant can be handed back by
                ' resetting the cursor to it.
                Dim intRecordIndex As Integer = records.Index

                ' The loop depends on ReadCompleteRecord moving records forward; uppercasing here
                ' lets all tests below compare against uppercase literals.
                Dim strRecord As String = TelreTia.CUtilities.CondenseWhiteSpace(m_model.Parser.ReadCompleteRecord(records).Trim.ToUpper, 1)
                ' Comment and blank records are skipped without updating the saved index, so they
                ' are consumed even when the next record ends the block.
                If m_model.Parser.ParseUtilities.IsCommentOrBlankRecord(strRecord) Then
                    Continue Do
                End If

                Dim strAtoms() As String = TelreTia.CUtilities.SplitAtoms(strRecord, " ")

                ' Example 'MATERIAL STEEL MEMBER 1 TO 5': atom 1 is the material name, atom 2 the
                ' target kind, and atoms 3 onwards the targets.
                If InStr(1, strAtoms(0), "MAT") = 1 Then
                    'CONSTANTS
                    'MATERIAL SM41_2024 MEMBER ALL

                    ' Assign active material
                    strMaterial = m_model.WashGenieName(strAtoms(1), "[A-Za-z0-9_@]", "_")

                    Dim etType As CGroup.EntityTypes
                    ' MEMBER selects both members and shells, so one material record covers
                    ' element ids of either kind.
                    If InStr(1, strAtoms(2), "MEM") = 1 Then
                        etType = CGroup.EntityTypes.Member Or CGroup.EntityTypes.Shell
                    Else
                        etType = CGroup.EntityTypes.None
                    End If


                    ' True only when atom 2 starts with MEM, because etType is otherwise None.
                    If (etType And CGroup.EntityTypes.Member) <> 0 OrElse (etType And CGroup.EntityTypes.Shell) <> 0 Then
                        ' First two and final two are for STAAD - may be multiple lists of items
                        Dim intEnd As Integer = strAtoms.Length - 4
                        ' intEnd = Length - 4 sizes v to Length - 3 atoms, and the copy starts at
                        ' atom 3, so v holds every atom after the MEMBER keyword; for 'MATERIAL
                        ' STEEL MEMBER 1 TO 5', Length is 6, intEnd is 2 and v is {1, TO, 5}.
                        Dim v(intEnd) As String
                        Array.Copy(strAtoms, 3, v, 0, intEnd + 1)
                        ' A literal -1 fills the index argument; with no keyword list, the
                        ' returned index is not needed.
                        For Each intID As Integer In m_parseUtil.ExpandInputList(v, etType, Nothing, -1, True)
                            m_model.Elements(intID).MaterialName = strMaterial
                        Next
                    ElseIf InStr(1, strAtoms(2), "ALL") = 1 Then
                        ' Assign material to all elements
                        For Each element As CElement In m_model.Elements.Values
                            element.MaterialName = strMaterial
                        Next
                        ' An ALL target clears boolReadPastEOB; it is set to True only when the
                        ' block ends by rewinding.
                        boolReadPastEOB = False
                    Else
                        ' Any other word after the material name stops the whole block with
                        ' ParseNotRecognized, with the cursor already past this record.
                        Return CParser.ParsingOutcomeTypes.ParseNotRecognized
                    End If
                ElseIf strAtoms(0) = "E" OrElse strAtoms(0) = "G" OrElse InStr(1, strAtoms(0), "POI") = 1 _
                        OrElse InStr(1, strAtoms(0), "DEN") = 1 OrElse InStr(1, strAtoms(0), "ALP") = 1 OrElse InStr(1, strAtoms(0), "CDA") = 1 Then
                    ' CONSTANTS
                    '  E 2.0E07
                    ' or
                    ' DENSITY STEEL MEMBER 1 TO 5

                    ' Constant

                    ' Get the right enum
                    Dim t As CElement.FlexiPropertyItems

                    ' E and G must match exactly; the other four are prefix matches, so POISSON,
                    ' DENSITY, ALPHA and CDAMP may be abbreviated to three letters.
                    If strAtoms(0) = "E" Then
                        t = CElement.FlexiPropertyItems.EModulus
                    ElseIf strAtoms(0) = "G" Then
                        t = CElement.FlexiPropertyItems.GModulus
                    ElseIf InStr(1, strAtoms(0), "POI") = 1 Then
                        t = CElement.FlexiPropertyItems.Poisson
                    ElseIf InStr(1, strAtoms(0), "DEN") = 1 Then
                        t = CElement.FlexiPropertyItems.Density
                    ElseIf InStr(1, strAtoms(0), "ALP") = 1 Then
                        t = CElement.FlexiPropertyItems.Alpha
                    ElseIf InStr(1, strAtoms(0), "CDA") = 1 Then
                        t = CElement.FlexiPropertyItems.CDamp
                    Else
                        Throw New Exception("CCommandProcessor.ProcessConstants error: property item " & strAtoms(0) & " not recognized")
                    End If

                    Dim sCalcValue As Single
                    ' A numeric atom 1 is a literal value: E and G go through StressIn and density
                    ' through DensityIn to convert from the current units, while Poisson, alpha
                    ' and damping are stored as written.
                    If IsNumeric(strAtoms(1)) Then
                        Select Case t
                            Case CElement.FlexiPropertyItems.EModulus, _
                                 CElement.FlexiPropertyItems.GModulus
                                sCalcValue = m_model.UnitManager.StressIn(CSng(strAtoms(1)))
                            Case CElement.FlexiPropertyItems.Alpha, _
                                 CElement.FlexiPropertyItems.Poisson, _
                                 CElement.FlexiPropertyItems.CDamp
                                sCalcValue = CSng(strAtoms(1))
                            Case (CElement.FlexiPropertyItems.Density)
                                sCalcValue = m_model.UnitManager.DensityIn(CSng(strAtoms(1)))
                            Case Else
                                ' Other values do not apply
                        End Select
                    Else
                        ' Refers to a material
                        If m_model.Materials.HasMaterial(strAtoms(1)) Then
                            ' A non-numeric atom 1 names a material already in m_model.Materials,
                            ' and its fields are copied without unit conversion; the lookup uses
                            ' the atom as read, not the WashGenieName form used for MATERIAL
                            ' records.
                            Dim mtrl As CMaterialBase = m_model.Materials.Materials(strAtoms(1))
                            Select Case mtrl.Type
                                Case (CMaterialBase.MaterialTypes.Isotropic)
                                    Dim mtrl_iso As CMaterialIsotropic = DirectCast(mtrl, CMaterialIsotropic)
                                    Select Case t
                                        Case (CElement.FlexiPropertyItems.EModulus)
                                            sCalcValue = mtrl_iso.E
                                        Case (CElement.FlexiPropertyItems.GModulus)
                                            sCalcValue = mtrl_iso.G
                                        Case (CElement.FlexiPropertyItems.Poisson)
                                            sCalcValue = mtrl_iso.Poisson
                                        Case (CElement.FlexiPropertyItems.Density)
                                            sCalcValue = mtrl_iso.Density
                                        Case (CElement.FlexiPropertyItems.Alpha)
                                            sCalcValue = mtrl_iso.Alpha
                                        Case (CElement.FlexiPropertyItems.CDamp)
                                            sCalcValue = mtrl_iso.CDamp
                                        Case Else
                                            ' Other values do not apply
                                    End Select
                                Case (CMaterialBase.MaterialTypes.OrthoTropic)
                                    ' Orthotropic materials and unknown names both throw, and the
                                    ' surrounding Catch reports either one as ParseFailed.
                                    Throw New Exception("CCommandProcessor.ProcessConstants error: 2DORTHOTROPIC material not supported")
                            End Select
                        Else
                            Throw New Exception("CCommandProcessor.ProcessConstants error: material " & strAtoms(1) & " not found")
                        End If
                    End If


                    ' Atom 2 must exist: 'E 2.0E07' on its own raises an index exception here and
                    ' the block returns ParseFailed. MEM selects list assignment; any other word
                    ' is resolved by AssignFlexiProperty from atom 2.
                    Dim egTarget As CGroup.EntityTypes = If(InStr(1, strAtoms(2), "MEM") = 1, CGroup.EntityTypes.Member, CGroup.EntityTypes.None)
                    AssignFlexiProperty(t, sCalcValue, egTarget, strAtoms, boolReadPastEOB)

                ElseIf InStr(1, strAtoms(0), "BET") = 1 Then
                    ' Check for members with beta angle specified
                    ' e.g. CONSTANTS
                    'BETA 15.0 MEMBER 1 3
                    Dim sAngle As Single = CSng(strAtoms(1))

                    ' Check how many target atoms we get
                    Dim egTarget As CGroup.EntityTypes
                    ' For 'BETA 15.0 MEMBER 1 3' the target keyword is atom 2; an ANGLE or RANGE
                    ' word in atom 2 moves it to atom 3.
                    Dim intAtomIndexBetaTarget As Integer
                    If InStr(1, strAtoms(2), "ANG") = 1 Then
                        intAtomIndexBetaTarget = 3
                    ElseIf InStr(1, strAtoms(2), "RAN") = 1 Then
                        intAtomIndexBetaTarget = 3
                    Else
                        intAtomIndexBetaTarget = 2
                    End If

                    ' Check target entity type
                    If InStr(1, strAtoms(intAtomIndexBetaTarget), "MEM") = 1 Then
                        egTarget = CGroup.EntityTypes.Member
                    Else
                        egTarget = CGroup.EntityTypes.None
                    End If

                    If egTarget = CGroup.EntityTypes.Member Then
                        ' intEnd = Length - target - 2 makes v hold every atom after the target
                        ' keyword; for 'BETA 15.0 MEMBER 1 3', Length is 5, the target is 2,
                        ' intEnd is 1 and v is {1, 3}.
                        Dim intEnd As Integer = strAtoms.Length - intAtomIndexBetaTarget - 2
                        Dim v(intEnd) As String
                        Array.Copy(strAtoms, intAtomIndexBetaTarget + 1, v, 0, intEnd + 1)
                        For Each intID As Integer In m_parseUtil.ExpandInputList(v, egTarget, Nothing, -1, True)
                            ' DirectCast throws if a listed id is not a CMember, ending the block
                            ' with ParseFailed; the angle is stored as written, with no unit
                            ' conversion.
                            DirectCast(m_model.Elements(intID), CMember).BetaAngle = sAngle
                        Next

                    ElseIf InStr(1, strAtoms(2), "ALL") = 1 Then
                        ' Assign beta angle to all apropriate elements
                        For Each element As CElement In m_model.Elements.Values
                            ' ALL is checked at atom 2 whether or not ANGLE/RANGE was present, and
                            ' it reaches only Truss and Beam2 elements.
                            Select Case element.ElementType
                                Case CElement.ElementTypes.Truss, CElement.ElementTypes.Beam2
                                    DirectCast(element, CMember).BetaAngle = sAngle
                            End Select
                        Next
                        boolReadPastEOB = False
                    Else
                        Return CParser.ParsingOutcomeTypes.ParseNotRecognized
                    End If

                Else
                    ' Any further records in the CONSTANTS block will be for other commands; rewind and return
                    records.Index = intRecordIndex
                    ' Resetting Index hands this record back unread, so the caller's next read
                    ' starts at it, and boolReadPastEOB = True records that the block ended this
                    ' way rather than at end of file.
                    boolReadPastEOB = True

                    Return CParser.ParsingOutcomeTypes.ParseOK
                End If
            Loop
            ' Reached only if the records run out while still inside the block.
            Return CParser.ParsingOutcomeTypes.ParseEOF

        Catch ex As Exception
            ' Failed conversions, missing atoms, the deliberate throws above and the SOL throw in
            ' AssignFlexiProperty all end here, with the cursor wherever the failing record left
            ' it.
            Return CParser.ParsingOutcomeTypes.ParseFailed
        End Try
    End Function

    ''' <summary>
    ''' Writes one FlexiProperty value to the targets chosen by atom 2: an explicit list after
    ''' MEMBER, or every element, beam or plate for ALL, BEA or PLA. SOL throws, and the caller's
    ''' Catch turns that into ParseFailed. When atom 2 matches none of these, nothing is assigned
    ''' and boolReadPastEOB is left as it was.
    ''' </summary>
    Private Sub AssignFlexiProperty(ByVal flexiPropertyItem As CElement.FlexiPropertyItems, ByVal value As Single, _
                                    ByVal qualifier As CGroup.EntityTypes, ByVal atoms() As String, ByRef boolReadPastEOB As Boolean)
        ' Assign FlexiProperty Value to elements in list or all elements 
        ' Determine which part of the atom array contains the targets: one list of srings (just for SESAM) followed by
        ' a set of lists of strings (for Staad)
        If qualifier = CGroup.EntityTypes.Member Then
            ' First two and final two are for STAAD - may be multiple lists of items
            Dim intEnd As Integer = atoms.Length - 4
            ' Same slicing as the MATERIAL branch: for 'DENSITY STEEL MEMBER 1 TO 5', Length is 6,
            ' intEnd is 2 and v is {1, TO, 5}.
            Dim v(intEnd) As String
            Array.Copy(atoms, 3, v, 0, intEnd + 1)
            ' Only EntityTypes.Member is passed here, whereas MATERIAL records also expand shell
            ' ids.
            For Each intID As Integer In m_parseUtil.ExpandInputList(v, qualifier, Nothing, -1, True)
                ' Assign value
                m_model.Elements(intID).FlexiProperty(flexiPropertyItem) = value
            Next
        ElseIf InStr(1, atoms(2), "ALL") = 1 Then
            ' Assign value to all elements
            For Each element As CElement In m_model.Elements.Values
                element.FlexiProperty(flexiPropertyItem) = value
            Next
            boolReadPastEOB = False
        ElseIf InStr(1, atoms(2), "BEA") = 1 Then
            ' Assign value to all beam elements
            For Each element As CElement In m_model.Elements.Values
                Select Case element.ElementType
                    ' Select Case compares by equality, so only elements whose ElementType equals
                    ' AnyBeams are matched.
                    Case (CElement.ElementTypes.AnyBeams)
                        element.FlexiProperty(flexiPropertyItem) = value
                End Select
            Next
            boolReadPastEOB = False
        ElseIf InStr(1, atoms(2), "PLA") = 1 Then
            ' Assign value to all shell elements
            For Each element As CElement In m_model.Elements.Values
                Select Case element.ElementType
                    ' Likewise matched by equality with AnyShells.
                    Case (CElement.ElementTypes.AnyShells)
                        element.FlexiProperty(flexiPropertyItem) = value
                End Select
            Next
            boolReadPastEOB = False
        ElseIf InStr(1, atoms(2), "SOL") = 1 Then
            ' Assign value to all solid elements
            ' Note: solids not implemented yet
            Throw New Exception("CCommandProcessor.ProcessConstants error: solid elements not supported")
        End If
    End Sub

    ''' <summary>
    ''' Reads the SUPPORTS block from the cursor. Each record lists joint ids followed by PINNED,
    ''' FIXED or ENFORCED, optionally with BUT and DOF codes, and the resulting code is written to
    ''' the Boundary of each listed coordinate. Unlike ProcessConstants, the block ends by looking
    ''' ahead at the next record rather than by rewinding, and boolReadPastEOB is never set.
    ''' </summary>
    Public Function ProcessSupports(ByVal records As CFileRecords, ByRef boolReadPastEOB As Boolean) As CParser.ParsingOutcomeTypes
        ' Process SUPPORTS command
        Dim etTarget As CGroup.EntityTypes = CGroup.EntityTypes.Joint

        Try
            Do While Not records.IsEOF
                Dim intRecordIndex As Integer = records.Index

                Dim strRecord As String = TelreTia.CUtilities.CondenseWhiteSpace(m_model.Parser.ReadCompleteRecord(records).Trim.ToUpper, 1)
                If Not m_model.Parser.ParseUtilities.IsCommentOrBlankRecord(strRecord) Then

                    Dim strAtoms() As String = TelreTia.CUtilities.SplitAtoms(strRecord, " ")
                    Dim atom As Integer = 0
                    ' The list stops at PINNED, FIXED or an ENF atom, and atom is then used as
                    ' that keyword's index.
                    Dim intTargets As List(Of Integer) = m_parseUtil.ExpandInputList(strAtoms, etTarget, New List(Of String)({"PINNED", "FIXED", "ENF"}), atom, True)

                    ' Check what release
                    Dim boundary As CModel.DOFCodes = CModel.DOFCodes.All
                    ' The keywords are compared exactly here, so only the full words PINNED, FIXED
                    ' and ENFORCED are accepted; an abbreviated ENF falls to the final Else and
                    ' returns ParseFailed.
                    If strAtoms(atom) = "PINNED" Then
                        boundary = CModel.DOFCodes.Pinned
                    ElseIf strAtoms(atom) = "FIXED" Then
                        boundary = CModel.DOFCodes.All
                        If strAtoms.Length > atom + 1 Then
                            ' BUT specified
                            If InStr(1, strAtoms(atom + 1), "BUT") = 1 Then
                                ' Example '1 2 FIXED BUT MZ': boundary starts as All and MZ is
                                ' toggled with Xor. Xor toggles rather than clears, so naming the
                                ' same code twice restores it, and atoms other than the six codes
                                ' are ignored.
                                For i As Integer = atom + 2 To strAtoms.Length - 1
                                    If strAtoms(i) = "FX" Then
                                        boundary = boundary Xor CModel.DOFCodes.DofFX
                                    ElseIf strAtoms(i) = "FY" Then
                                        boundary = boundary Xor CModel.DOFCodes.DofFY
                                    ElseIf strAtoms(i) = "FZ" Then
                                        boundary = boundary Xor CModel.DOFCodes.DofFZ
                                    ElseIf strAtoms(i) = "MX" Then
                                        boundary = boundary Xor CModel.DOFCodes.DofMX
                                    ElseIf strAtoms(i) = "MY" Then
                                        boundary = boundary Xor CModel.DOFCodes.DofMY
                                    ElseIf strAtoms(i) = "MZ" Then
                                        boundary = boundary Xor CModel.DOFCodes.DofMZ
                                    End If

                                Next
                            End If
                        End If
                    ElseIf strAtoms(atom) = "ENFORCED" Then
                        ' ENFORCED starts from EnforcedAll and uses the Enforced* codes, with the
                        ' same BUT handling as FIXED.
                        boundary = CModel.DOFCodes.EnforcedAll
                        If strAtoms.Length > atom + 1 Then
                            ' BUT specified
                            If InStr(1, strAtoms(atom + 1), "BUT") = 1 Then
                                For i As Integer = atom + 2 To strAtoms.Length - 1
                                    If strAtoms(i) = "FX" Then
                                        boundary = boundary Xor CModel.DOFCodes.EnforcedFX
                                    ElseIf strAtoms(i) = "FY" Then
                                        boundary = boundary Xor CModel.DOFCodes.EnforcedFY
                                    ElseIf strAtoms(i) = "FZ" Then
                                        boundary = boundary Xor CModel.DOFCodes.EnforcedFZ
                                    ElseIf strAtoms(i) = "MX" Then
                                        boundary = boundary Xor CModel.DOFCodes.EnforcedMX
                                    ElseIf strAtoms(i) = "MY" Then
                                        boundary = boundary Xor CModel.DOFCodes.EnforcedMY
                                    ElseIf strAtoms(i) = "MZ" Then
                                        boundary = boundary Xor CModel.DOFCodes.EnforcedMZ
                                    End If

                                Next
                            End If
                        End If
                    Else
                        ' Returns before any joint of this record is changed; joints set by
                        ' earlier records stay set.
                        Return CParser.ParsingOutcomeTypes.ParseFailed
                    End If

                    ' Assign release
                    For Each id As Integer In intTargets
                        ' Each target is looked up directly by id in m_model.Coordinates and gets
                        ' the same DOF code.
                        m_model.Coordinates(id).Boundary = boundary
                    Next
                End If

                ' Checked after every record, comment and blank ones included: the next record is
                ' inspected through records.Peek, and when IsNextCharacterACommand reports a
                ' command, the block ends with ParseOK before reading it.
                If m_parseUtil.IsNextCharacterACommand(records.Peek, "*") Then
                    Return CParser.ParsingOutcomeTypes.ParseOK
                End If
            Loop
            Return CParser.ParsingOutcomeTypes.ParseEOF

        Catch ex As Exception
        End Try

        ' Any exception is swallowed by the empty Catch and reported here as ParseFailed.
        Return CParser.ParsingOutcomeTypes.ParseFailed
    End Function

    ''' <summary>
    ''' Only Define changes the model; Load, Properties, Constants and any other option return
    ''' ParseNotImplemented.
    ''' </summary>
    Public Function ProcessPMember(ByVal cmd As CParser.PMEMBER_COMMAND, input As String) As CParser.ParsingOutcomeTypes
        Select Case cmd.Type
            Case (CParser.PMEMBER_Options.Define)
                Dim strRecords() As String = Split(TelreTia.CUtilities.CondenseWhiteSpace(m_parseUtil.StripContinuationTokens(input), 1), ";")
                For Each strRecord As String In strRecords

                    ' Parse atoms
                    Dim strAtoms() As String = TelreTia.CUtilities.SplitAtoms(strRecord, " ")

                    Dim atom As Integer = 0
                    ' Collects member ids up to the PMEMB atom; the last argument is False here,
                    ' while every other ExpandInputList call in this class passes True.
                    Dim intElementsInPMEMB As List(Of Integer) = m_parseUtil.ExpandInputList(strAtoms, CGroup.EntityTypes.Member, New List(Of String)({"PMEMB"}), atom, False)
                    ' The atom after PMEMB is the new PMEMBER's id; for '1 2 3 PMEMB 7' the index
                    ' is 3 and the id is 7.
                    Dim intPMembID As Integer = CInt(strAtoms(atom + 1))

                    ' Add this PMEMBER at the right index
                    m_model.PMembers.Add(intPMembID, New CPMember(m_model, intPMembID, intElementsInPMEMB))

                Next

                ' All records have been added by this point; the model's own Add and the CPMember
                ' constructor decide what happens to the listed members.
                Return CParser.ParsingOutcomeTypes.ParseOK

            Case (CParser.PMEMBER_Options.Load)
                ' Do nothing for now

                Return CParser.ParsingOutcomeTypes.ParseNotImplemented

            Case (CParser.PMEMBER_Options.Properties)
                ' Do nothing for now

                Return CParser.ParsingOutcomeTypes.ParseNotImplemented

            Case (CParser.PMEMBER_Options.Constants)
                ' Do nothing for now

                Return CParser.ParsingOutcomeTypes.ParseNotImplemented

            Case Else
                ' Do nothing
                Return CParser.ParsingOutcomeTypes.ParseNotImplemented
        End Select
    End Function
#End Region

End Class
