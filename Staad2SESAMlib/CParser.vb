Option Strict On
Option Explicit On

Imports System.Text
Imports TelreTia

Partial Public Class CParser

#Region "CParser.CSV Outlines, in approximately hierartchical order..."
	'JOINT
	'    jointType: {Coordinates} jointProperties        [#if (jointType == Coordinates)]
	'        jointProperties: {Cylindrical, Reverse, NoCheck}*
	'
	'CONSTANTS
	'    constants_type: {Material,   BetaAngle,   General}        [variable number on inout - use GET_ITEM!]
	'    constants_properties:[[constants_type==Material] [steelProperties]] 
	'        [[constants_type==BetaAngle] [FirstJointId, Angle, SecondJointId]] 
	'        [[constants_type==General] [PropertyId, Value, JointList, columnName1, columnName2, ...]]
	'        steelProperties: {TYPE, STEEL, Id, Value, Id, Value, Id, Value, ...}
	'        coreAlluminiumProperties: {TYPE, ALLU, Id, Id, Value, Id, Value, ...}
	'        propertyId [E, POIS, ALPHA, G, RHO, TOLER]*: {Value ...}
	'        firstJInt, secondJoint [!#!LISTOrJOINTID!#!]: {Value ...}   (angle)
	'        jointList [!#!LISTOrJOINTID!#!]:                            (= {...}
	'        columnNameX [PX, MX, PY, MY, PZ, MZ, WT, FX, FY]:           (= (columnNameX up to line end or "= ";""; "= *"")}?
	'
	'ELEMENT - Includes UNDOCUMENTD but KNOWN Staad items!
	'    elementType: {Incidences, Properties, Releases}                    
	'        elementIncidences := elementType == Incidences
	'                             beamImperfectionComponents:   [variable number on input - use GET_ITEM!]
	'                             groupName:                    [name-string]
	'                             zSmallOption:                 [name-string]
	'                             ngOnly:                       {NGOnly}*:  can be used any number of times in any order....
	'         element_properties: {{BEAM(UNDOCUMENTED, treat as GENERAL) | GENERAL} OBJ_GRP} #Aused? = """ ,BEAM"
	'         element_releases:   {{BEAM(UNDOCUMENTED, treat as GENERAL) | GENERAL} OBJ_GRP} #Aused? = """ ,BEAM"
	'
	'SUPPORTS - PINNED, INDEPENDENT, FIXED_BUT, FIXED, MULTILINEAR
	'    supports_data:[[supportType==FIXED_BUT] [DOF]]+ #Aused?
	'        DOF: {FX,    FY,   FZ,   MX,   MY,   MZ} #Aused?
	'

#End Region
	Public Structure JOINT_COMMAND
		Public Type As JOINT_Options
		Public Cylindrical As Boolean
		Public Reverse As Boolean
		Public NoCheck As Boolean
		''' <summary>
		''' Assigning Nothing to these value-type fields sets their defaults: Type becomes None
		''' (0) and every flag False.
		''' </summary>
		Public Sub Reset()
			Me.Type = Nothing

			Me.Cylindrical = Nothing
			Me.Reverse = Nothing
			Me.NoCheck = Nothing

		End Sub
	End Structure
	Public Structure ELEMENT_COMMAND
		Public Type As ELEMENT_Options
	End Structure
	Public Structure MEMBER_COMMAND
		Public Type As MEMBER_Options
	End Structure
	Public Structure PMEMBER_COMMAND
		Public Type As PMEMBER_Options
	End Structure

	''' <summary>
	''' Same fields and Reset as JOINT_COMMAND, with Type taken from CONSTANTS_Options.
	''' </summary>
	Public Structure CONSTANTS_COMMAND
		Public Type As CONSTANTS_Options
		Public Cylindrical As Boolean
		Public Reverse As Boolean
		Public NoCheck As Boolean
		Public Sub Reset()
			Me.Type = Nothing

			Me.Cylindrical = Nothing
			Me.Reverse = Nothing
			Me.NoCheck = Nothing

		End Sub
	End Structure

	''' <summary>
	''' Splits the input into blocks: either one record, possibly joined from continuation
	''' lines, or a START/DEFINE block running to a record that begins with END. While reading,
	''' it advances the parent's CurInputLineFirst and CurInputLineLast.
	''' </summary>
	Private Class CBlockParser
		Private m_parent As CParser
		Private m_blockRecords As List(Of String)

		Public Enum BlockTypes
			Undefined
			SingleLine
			MultiLine
		End Enum

		Public Sub New(parent As CParser)
			Me.m_parent = parent
			Me.m_blockRecords = New List(Of String)
		End Sub

		Public Function ReadBlock(records As CFileRecords) As BlockTypes
			' The new command starts where the previous one stopped. Last is then advanced for
			' the record just read, so a one-line command leaves Last - First = 1.
			m_parent.CurInputLineFirst = m_parent.CurInputLineLast

			'clear the block records
			Me.m_blockRecords.Clear()

			Dim rec As String = CUtilities.CondenseWhiteSpace(records.GetRecord.Trim(), 1)
			m_parent.CurInputLineLast += 1

			'single line continuation record? A comment is never continued.
			If (Not m_parent.ParseUtilities.IsCommentOrBlankRecord(rec)) AndAlso (m_parent.ParseUtilities.HasContinuationToken(rec) <> Nothing) Then

				Me.m_blockRecords.Add(Me.GetContinuationLines(records, rec))

				Return BlockTypes.SingleLine

				'block command?
			ElseIf (Me.IsBlockCommand(rec)) Then
				Me.m_blockRecords = Me.GetBlockLines(records, rec)
				Return BlockTypes.MultiLine

				'single line?
			Else
				Me.m_blockRecords.Add(CUtilities.CondenseWhiteSpace(rec, 1))
				Return BlockTypes.SingleLine

			End If

		End Function

		''' <summary>
		''' The first atom only needs to contain STA or DEF, and the second one of the listed
		''' prefixes. So "START JOB INFORMATION" and "DEFINE MATERIAL START" both open a block.
		''' START blocks with DEC, PAN or SHE are still read through to END, but
		''' ProcessBlockRecords reports them as not recognized.
		''' </summary>
		Private Function IsBlockCommand(rec As String) As Boolean
			'enters with no leading or trailing blanks, but may contain multiple whitespaces within line
			If (rec <> Nothing) Then
				Dim atoms As String() = Split(rec.ToUpper, " ")
				If (atoms.Length > 1) Then
					If (InStr(1, atoms(0), "STA") <> 0) Then
						If (InStr(1, atoms(1), "JOB") > 0) Then Return True
						If (InStr(1, atoms(1), "DEC") > 0) Then Return True
						If (InStr(1, atoms(1), "GRO") > 0) Then Return True
						If (InStr(1, atoms(1), "PAN") > 0) Then Return True
						If (InStr(1, atoms(1), "SHE") > 0) Then Return True
						If (InStr(1, atoms(1), "USE") > 0) Then Return True

						Return False
					ElseIf (InStr(1, atoms(0), "DEF") <> 0) Then
						If (InStr(1, atoms(1), "MAT") > 0) Then Return True

						Return False
					Else
						Return False
					End If
				Else
					Return False
				End If
			Else
				Return False
			End If
		End Function

		''' <summary>
		''' Joins the record and every following continuation line into one space-separated
		''' string, skipping comment and blank lines in between. Every record read, skipped ones
		''' included, is added to CurInputLineLast. For example, "JOINT COORDINATES -", "*
		''' note", "1 0 0 0" adds 2 lines.
		''' </summary>
		Private Function GetContinuationLines(records As CFileRecords, rec As String) As String
			Dim sb As New StringBuilder
			sb.Append(m_parent.ParseUtilities.StripContinuationTokens(rec))

			If (m_parent.ParseUtilities.HasContinuationToken(rec) <> Nothing) Then
				Dim continuationLines As Integer = 0
				Do While (m_parent.ParseUtilities.HasContinuationToken(rec) <> Nothing)
					Do
						rec = CUtilities.CondenseWhiteSpace(records.GetRecord.Trim, 1)
						continuationLines += 1
					Loop While (m_parent.ParseUtilities.IsCommentOrBlankRecord(rec))

					'do not count the start record for the block, only the lines
					sb.Append(" ")
					sb.Append(m_parent.ParseUtilities.StripContinuationTokens(rec))
				Loop

				'just for the record: Don't need to count the number of continuation lines (the record internally retunrs the proper number of lines it has 
				'traversed in its current implementation)
				m_parent.CurInputLineLast += continuationLines

				Return sb.ToString


			Else
				Return sb.ToString

			End If

		End Function

		''' <summary>
		''' Collects the start record and every following record up to and including the first
		''' one that begins with END, in any case. Comment records are kept as read and blank
		''' ones as "". Continued lines arrive already joined by ReadCompleteRecord.
		''' </summary>
		Private Function GetBlockLines(records As CFileRecords, rec As String) As List(Of String)
			Dim blockRecords As New List(Of String)
			blockRecords.Add(rec)

			Do
				rec = m_parent.ReadCompleteRecord(records)
				blockRecords.Add(rec)
			Loop While InStr(1, rec.ToUpper, "END") <> 1

			Return blockRecords

		End Function

		''' <summary>
		''' Derived from the record count. A block always holds at least its start and END
		''' records, so MultiLine means two or more.
		''' </summary>
		Public ReadOnly Property BlockType() As BlockTypes
			Get
				Select Case Me.m_blockRecords.Count
					Case 0
						Return BlockTypes.Undefined
					Case 1
						Return BlockTypes.SingleLine
					Case Else
						Return BlockTypes.MultiLine
				End Select
			End Get
		End Property

		''' <summary>
		''' Multi-line text has a line break after every record, the last one included.
		''' </summary>
		Public ReadOnly Property Text As String
			Get
				If (Me.m_blockRecords.Count = 1) Then
					Return Me.m_blockRecords(0)

				Else
					Dim sb As New StringBuilder

					For Each sTmp As String In Me.m_blockRecords
						sb.AppendLine(sTmp)
					Next       'sTmp

					Return sb.ToString

				End If

			End Get
		End Property

		''' <summary>
		''' This is the live list, not a copy. The next ReadBlock clears or replaces it, so
		''' consume it before reading on.
		''' </summary>
		Public ReadOnly Property Records As List(Of String)
			Get
				Return Me.m_blockRecords
			End Get
		End Property

	End Class

	Public Class CParseUtilities
		Public Const TOKEN_COMMENT As String = "*"

		''' <summary>
		''' The leading space matters: only a hyphen set apart from the preceding text ends a
		''' continued line. A trailing "A-" is not a continuation.
		''' </summary>
		Public Const TOKEN_CONTINUATION_HYPHEN As String = " -"
		Public Const TOKEN_CONTINUATION_SEMI_COLON As String = ";"
		Private m_model As CModel

		''' <summary>
		''' Shared: each constructor rebuilds the one list seen by all instances. The hyphen
		''' token is tested before the semicolon.
		''' </summary>
		Public Shared m_contChars As List(Of Char())

		Public Sub New(model As CModel)
			Me.m_model = model
			m_contChars = New List(Of Char())

			With m_contChars
				.Add(CParseUtilities.TOKEN_CONTINUATION_HYPHEN.ToCharArray)
				.Add(CParseUtilities.TOKEN_CONTINUATION_SEMI_COLON.ToCharArray)
			End With
		End Sub

		''' <summary>
		''' Returns the items before the first one that contains any break token anywhere in it,
		''' and sets breakAtIndex to that item's position. For example, {"1","2","PRIS"} with
		''' token "PRI" gives {"1","2"} and 2. Throws when no item contains a token.
		''' </summary>
		Public Function GetBeamItems(items() As String, ByRef breakAtIndex As Integer, ParamArray breakTokens() As String) As List(Of String)
			Dim retList As New List(Of String)
			For ii As Integer = 0 To items.Length - 1
				For Each s As String In breakTokens
					If InStr(1, items(ii), s) > 0 Then
						breakAtIndex = ii
						Return retList
					End If
				Next       's
				retList.Add(items(ii))
			Next
			Throw New Exception("CParser.CParseUtilities.GetBeamItems error: no break token found.")
		End Function

		''' <summary>
		''' Returns the token that ends the record, or Nothing. The record must be longer than
		''' the token, so a record made only of ";" or " -" does not count.
		''' </summary>
		Public Function HasContinuationToken(rec As String) As String
			'Can be reworked to use member hash and count array values (chars)
			For Each c As Char() In m_contChars
				Dim token As String = New String(c)
				If (Len(rec) > token.Length) Then
					If (rec.Substring(rec.Length - token.Length) = token) Then
						Return token

					End If
				End If
			Next
			Return Nothing
		End Function

		''' <summary>
		''' TrimEnd removes any trailing run of the token's characters, not just one token. The
		''' hyphen set trims all trailing spaces and hyphens, then trailing semicolons go. So "1
		''' 2 3 -" gives "1 2 3" and "4 5;;" gives "4 5".
		''' </summary>
		Public Function StripContinuationTokens(s As String) As String
			For Each c As Char() In m_contChars
				s = s.TrimEnd(c)
			Next

			Return s
		End Function

		''' <summary>
		''' A negative code means there is no next character, and gives False.
		''' </summary>
		Public Function IsNextCharacterNumeric(code As Integer) As Boolean
			'special handling of numbers is required since, for example, 1 m and 1E+3 N/mm2 are different, while m and E are the same.
			'hence, verify that neither the next character nor the next two characters are numeric (i.e. +/-/./0-9 etc.) para. 6.1.2 STAAD manual
			If (code < 0) Then Return False

			Return IsNumeric(Chr(code))
		End Function

		''' <summary>
		''' True only for an ASCII letter. Digits, signs, "*", blanks, a carriage return and a
		''' negative code all give False.
		''' </summary>
		Public Function IsNextCharacterACommand(code As Integer, Optional ignore As String = TOKEN_COMMENT) As Boolean
			'Is only made for STAAD, all commands are images of alpha chars (a..Z). We only peek at the next character in a records.
			If (code < 0) Then Return False
			Dim ch As Char = Chr(code)
			Return (Not (Not (ch Like "[A-Za-z]") OrElse ch Like "[" & TOKEN_COMMENT & "]" OrElse code = 13))
		End Function

		''' <summary>
		''' Zero-pads to at least width digits: 42 gives "00042 ". Longer numbers keep all their
		''' digits.
		''' </summary>
		Public Function FormattedLineIndex(index As Integer, Optional width As Integer = 5, Optional spacing As String = " ") As String
			Return Format(index, New String("0"c, width)) & spacing
		End Function

		''' <summary>
		''' Accepted atoms are n, n TO m, n TO m BY p and _group, plus n TO m GEN when break
		''' tokens are given. For example, {"1","TO","7","BY","3","12"} gives 1, 4, 7, 12.
		''' Returns Nothing when an atom is neither numeric nor starts with "_", or when TO or
		''' BY is not followed by a number. A range with n &gt; m and no BY adds nothing.
		''' </summary>
		Public Function ExpandInputList(atoms() As String, requiredType As CGroup.EntityTypes,
														Optional breakTokens As List(Of String) = Nothing,
														Optional ByRef breakAtIndex As Integer = -1,
														Optional boolSort As Boolean = True) As List(Of Integer)
			'Expand a STAAD input list as follows:
			' item:          n
			' interval:      n to m [by p]
			' sub-interval:  n to m [gen]
			'No other lists of items are acceptable - the list will be truncated on the first such item.
			' note: we must allow the case of n = m
			' note: if there is no"by" sub-interval, it is implicitly 1 (ste para. 11.46 STAAD manual)

			'For this method to work, atoms() must contain only the entities in question
			'enterprise:
			'	- identify underscore prepared group names
			'	- build a groupname list
			'	- retrieve the members of each named group in the list and return
			'	- this list shall only contain integers
			'	- Exception has to be thrown if a single member is encountered and while it is asserted that all group names
			'	  begin with underscore, all underscore prepared names are not necessarily group names!
			'the group name are likely to be strings. If no underscores are present, then do a mapping in order to be able to track source data
			'consistency. This is not mandatory since it might violate some STTAD input rules  and must be placed elsewhere in the code

			'Return nothing if testing for break tokens and the first atom is a break token. Return values are (Node or Element) indexes.
			'boolSort is typically always true. Only false if deemed appropriate (currently used when converting STAAD member objGrps to SESAM element CURVEAXIS)

			Dim retList As New List(Of Integer)

			Dim atom As Integer = 0
			Dim iFrom As Integer = -1
			Dim iTo As Integer = -1
			Dim iBy As Integer = -1

			' Without break tokens, every atom must belong to the list.
			If (breakTokens Is Nothing) Then

				'parse without seeking break tokens

				'items only (old stuff):
				Do
					'must make sure that first atome is a numeric string, if not abort
					If (IsNumeric(atoms(atom))) Then

						iFrom = CInt(atoms(atom))


						'interval ?????
						If (atom + 1 < atoms.Length AndAlso (atoms(atom + 1).ToUpper = "TO")) Then
							atom += 2
							If (IsNumeric(atoms(atom))) Then
								iTo = CInt(atoms(atom))

								If ((atom + 1 < atoms.Length) AndAlso (atoms(atom + 1).ToUpper = "BY")) Then
									atom += 2
									If (IsNumeric(atoms(atom))) Then
										iBy = CInt(atoms(atom))
										For ii As Integer = iFrom To iTo Step iBy
											If (Not retList.Contains(ii)) Then retList.Add(ii)
										Next       'ii
									Else
										Return Nothing
									End If

								Else
									For ii As Integer = iFrom To iTo
										If (Not retList.Contains(ii)) Then retList.Add(ii)
									Next       'ii
								End If

							Else
								Return Nothing
							End If

							'isolated item
						Else
							If (Not retList.Contains(iFrom)) Then retList.Add(iFrom)
						End If		'end interval

					ElseIf (atoms(atom).Substring(0, 1) = "_") Then
						'group name
						For Each item As CGroup.GroupItem In m_model.Groups.Groups(m_model.WashGenieName(atoms(atom), "[A-Za-z0-9_@]", "_")).Items
							' Group members skip the duplicate check used for numbers, so
							' repeats are possible. An item is kept when its type shares a bit
							' with requiredType or Geometry.
							If ((item.Type And (requiredType Or CGroup.EntityTypes.Geometry)) <> 0) Then
								retList.Add(item.Index)
							End If			 'legal type and geom
						Next		'item

					Else
						'LIST is required to start with a numeric cfg or a config name. If this is not the case, no reliable parsing results can be produced by reading the list
						Return Nothing
					End If

					atom += 1

				Loop While (atom <= atoms.Length - 1)

			Else
				'Parse with result cut at one of the break command tokens. 

				'First identify index for the break token
				Dim tokenFound As Boolean = False
				' Only an atom that starts with a token ends the list, unlike GetBeamItems,
				' which matches anywhere. atoms is cut to the atoms before it. When the token
				' is the first atom, Math.Max keeps that single atom; unless it is numeric or
				' starts with "_", the method then returns Nothing. If no token is found,
				' breakAtIndex keeps the caller's value and all atoms are parsed.
				For ii As Integer = 0 To atoms.Length - 1
					For Each token As String In breakTokens
						If (InStr(1, atoms(ii), token) = 1) Then
							breakAtIndex = ii
							ReDim Preserve atoms(Math.Max(breakAtIndex - 1, 0))
							tokenFound = True
							Exit For
						End If	'First char in this atom is a command char, can break here
					Next		'token
					If tokenFound Then Exit For
				Next	'ii

				'then parse up to break token position:
				Do
					'immediately set iFrom and iTo to same value: even though it's likely to change, pass through from&to to list - where appicable - may lead to indexing problems
					'must make sure that first atome is a numeric string, if not abort
					If (IsNumeric(atoms(atom))) Then

						iFrom = CInt(atoms(atom))

						If ((atom + 1 < atoms.Length) AndAlso (atoms(atom + 1).ToUpper = "TO")) Then
							atom += 2
							If (IsNumeric(atoms(atom))) Then
								iTo = CInt(atoms(atom))

								If ((atom + 1 < atoms.Length) AndAlso (atoms(atom + 1).ToUpper = "BY")) Then
									atom += 2
									If (IsNumeric(atoms(atom))) Then
										iBy = CInt(atoms(atom))
										For ii As Integer = iFrom To iTo Step iBy
											If (Not retList.Contains(ii)) Then retList.Add(ii)
										Next       'ii
									Else
										Return Nothing
									End If

								ElseIf ((atom + 1 < atoms.Length) AndAlso (InStr(1, atoms(atom + 1).ToUpper, "GEN") = 1)) Then
									'General type interval
									'this routine must evaluate intermediate items by testing if their coord. is within the spanning line between the NODEs that define the interval. 
									'This will all be easier to accomplish if we use coordinates for all nodes, but for now we can use member searching and for checking distance 
									'between point and interval line/segment.
									'Just to be on the safe side, do not use the number indexes that are identifiers in STAAD, but rather map these to internal identifiers of randomly assigned numbers
									'so that also 0 can easily be handled...
									'For now, we will do a primitive version based on the distance between the points only, as these items as of now (2017-02-13) are only used against nodes

									Dim pNod0 As Point3D = m_model.Coordinates.Item(iFrom).Coord
									Dim pNod1 As Point3D = m_model.Coordinates.Item(iTo).Coord
									Dim vecSpan As New Vector3D(pNod0, pNod1, False)
									Dim spanLength As Single = vecSpan.Length
									vecSpan.Normalize()
									' The two end nodes belong to the list. Every other node
									' is tested against the segment between them, with
									' tolerance 0.001. Both end indexes must be present in
									' Coordinates.
									If (Not retList.Contains(iFrom)) Then retList.Add(iFrom)
									If (Not retList.Contains(iTo)) Then retList.Add(iTo)
									For Each nod As CNode In m_model.Coordinates.Values
										If (nod.ExternalIndex <> iFrom AndAlso nod.ExternalIndex <> iTo) Then
											If (CLinAlg3D.PointWithinSegment(nod.Coord, pNod0, pNod1, spanLength, 0.001F)) Then
												If (Not retList.Contains(nod.ExternalIndex)) Then retList.Add(nod.ExternalIndex)
											End If	'Coord within span
										End If	'not defining points
									Next	'nod
									' GEN is part of the interval
									atom += 1


								Else
									'revert to include all, not sure if and how this can work consistently with group definition coming later in the records...
									For ii As Integer = iFrom To iTo
										If (Not retList.Contains(ii)) Then retList.Add(ii)
									Next       'ii
								End If

							Else
								Return Nothing
							End If

							'isolated item
						Else
							If (Not retList.Contains(iFrom)) Then retList.Add(iFrom)
						End If		'end interval

					ElseIf (atoms(atom).Substring(0, 1) = "_") Then
						'group name
						For Each item As CGroup.GroupItem In m_model.Groups.Groups(m_model.WashGenieName(atoms(atom), "[A-Za-z0-9_@]", "_")).Items
							If ((item.Type And (requiredType Or CGroup.EntityTypes.Geometry)) <> 0) Then
								retList.Add(item.Index)
							End If			 'legal type and geom
						Next		'item

					Else
						'LIST is required to start with a numeric cfg or a config name. If this is not the case, no reliable parsing results can be produced by reading the list
						Return Nothing
					End If


					'!No! item/group can not be followed by the beam list continuation char...
					'  expect a candidate for exit at this stage: The next atoms are most likely part of another input list.
					'  note: due to STTAD input, each atome element is a node list item, so the check for parameters should take place here.

					atom += 1

				Loop While (atom <= atoms.Length - 1)

			End If

			'must be sorted to produce a meaningful result, process only if the original value of breakAtIndex has not been modified by the above processing
			'always sort the list to make sure consistency
			If boolSort Then retList.Sort()

			' retList is ascending unless boolSort is False; then entries keep the order in
			' which the atoms listed them.
			Return retList

		End Function

		Public Function IsCommentRecord(rec As String) As Boolean
			'assuming that the comment is placed at the very beginning(from element zero) of a rec
			Return rec.StartsWith(TOKEN_COMMENT)
		End Function
		''' <summary>
		''' Len(Nothing) is 0, so Nothing counts as blank. Only the first character is tested,
		''' so callers trim before calling.
		''' </summary>
		Public Function IsCommentOrBlankRecord(rec As String) As Boolean
			If Len(rec) = 0 Then Return True

			'test for "*" at first element, if first element is NULL then the length of the rec was zero, so the test against a NULL character seems redundant...
			Return rec.StartsWith(TOKEN_COMMENT)

		End Function

		''' <summary>
		''' A comment record never counts as continued, even if it ends with the token. The
		''' default is the hyphen form, so semicolon continuation must be asked for explicitly.
		''' </summary>
		Public Function IsContinuationRecord(rec As String, Optional continuationToken As String = TOKEN_CONTINUATION_HYPHEN) As Boolean
			'assuming that the comment is placed at the very beginning(from element zero) of a rec
			If rec.StartsWith(TOKEN_COMMENT) Then Return False
			Return rec.EndsWith(continuationToken)
		End Function


	End Class

End Class
