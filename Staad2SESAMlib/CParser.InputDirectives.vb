Option Explicit On
Option Strict On

Imports System.Text
Imports TelreTia
'--------------------------
' CParser: Input Directives
'--------------------------
Partial Public Class CParser

	Public Enum Commands
		None = 0
		JointCoordinates
		MemberIncidences
	End Enum

	Public Enum CONSTANTS_Options
		None = 0
		Material = 1
		BetaInfo = 2
		General = 3
	End Enum

	Public Enum ELEMENT_Options
		None = 0
		IncidencesShell = 1
		IncidencesSolid = 2
		Properties = 3
		Releases = 4
	End Enum

	Public Enum JOINT_Options
		None = 0
		Coordinates = 1
	End Enum

	Public Enum MEMBER_Options
		None = 0
		Incidences = 1
		Offsets = 2
		Truss = 3
		Tension = 4
		Compression = 5
		Cable = 6
		Releases = 7
		Properties = 8
	End Enum

	''' <summary>
	''' None must stay 0: ProcessSingleRecord tests Type &gt; 0 to see whether a PMEMBER
	''' sub-command matched.
	''' </summary>
	Public Enum PMEMBER_Options
		None = 0
		Define = 1
		Load = 2
		Properties = 3
		Constants = 4
	End Enum

	Public Structure ParseOptions
		Public ParsePMember As Boolean
	End Structure


	Private m_options As ParseOptions
	Private m_inputMode As InputModes
	Private m_inputRecords As New CFileRecords
	Private m_model As CModel

	Private m_blockParser As CBlockParser

	Private m_parseUtilities As CParseUtilities
	Private m_cmdProc As CCommandProcessor

	'This one is important and poses a challenge in the current implementaton
	Friend Property CurInputLineFirst As Integer
		Get
			Return m_curInputLineFirst
		End Get
		Set(value As Integer)
			m_curInputLineFirst = value
		End Set
	End Property
	''' <summary>
	''' CurInputLineLast is the number of the last input line consumed. CurInputLineFirst is its
	''' value before the current command, so a one-line command gives Last - First = 1.
	''' Processors that read ahead reset both so the log shows the command's line range.
	''' </summary>
	Private m_curInputLineFirst As Integer
	Friend Property CurInputLineLast As Integer
		Get
			Return m_curInputLineLast
		End Get
		Set(value As Integer)
			m_curInputLineLast = value
		End Set
	End Property
	Private m_curInputLineLast As Integer

	''' <summary>
	''' Once a record starting with PER is seen, the mode stays Ignore for the rest of the file.
	''' That test comes after the ALU to MEM branches in ProcessSingleRecord, so those commands
	''' are still processed in Ignore mode. Later commands and comments go to UnparsedRecords.
	''' </summary>
	Private Enum InputModes
		Process = 1
		Ignore
	End Enum

	Public Enum ItemTypes
		TypeMember = 1
		TypeElement
	End Enum

	''' <summary>
	''' Ignored, comment and EOF lines also use the OK! prefix. Block outcomes other than OK,
	''' not recognized and failed use ZZZ.
	''' </summary>
	Private Const m_TOKEN_OK As String = "OK!"
	Private Const m_TOKEN_NOT_RECOGNIZED As String = "???"
	Private Const m_TOKEN_NOT_IMPLEMENTED As String = "!!!"
	Private Const m_TOKEN_FAILED As String = "ERR"
	Private Const m_TOKEN_OTHER As String = "ZZZ"

	Public Enum ParsingOutcomeTypes
		ParseOK = 1
		ParseFailed
		ParseIgnored
		ParseNotRecognized
		ParseNotImplemented
		ParseEOF
	End Enum

	''' <summary>
	''' Instantiates the CParser class
	''' </summary>
	Public Sub New(model As CModel)
		MyBase.New()

		Me.m_model = model
		Me.m_blockParser = New CBlockParser(Me)

		' The command processor receives this same CParseUtilities instance, so it must be
		' created first.
		If (Me.m_parseUtilities Is Nothing) Then Me.m_parseUtilities = New CParseUtilities(model)
		Me.m_cmdProc = New CCommandProcessor(Me.m_model, Me.m_parseUtilities)
	End Sub

	''' <summary>
	''' Main routine for parsing the input file
	''' </summary>
	Public Function Parse(inputFileName As String, outputFile As String, options As ParseOptions) As Boolean
		' Returns False on any exception or when a block yields no records. The log file is
		' closed in every case.
		Me.m_options = options
		m_model.SourceFile = inputFileName
		Me.m_inputMode = InputModes.Process
		Me.m_inputRecords.ReadFileRecords(inputFileName)

		Dim strmOutput As New System.IO.StreamWriter(outputFile)

		Me.m_curInputLineLast = 0
		Dim retStr As String
		Dim isSpecialCase As Boolean

		'------------------
		' Parse input file
		'------------------
		Try
			' Each pass consumes one block. FIN stops the loop even if more records follow.
			While Not (m_inputRecords.IsEOF)

				Select Case m_blockParser.ReadBlock(m_inputRecords)
					Case CBlockParser.BlockTypes.SingleLine

						retStr = m_blockParser.Text

						'Cases where input does not start with a regular command, but a comment or a blank line...
						If Not (m_parseUtilities.IsCommentOrBlankRecord(retStr)) Then

							retStr = CUtilities.CondenseWhiteSpace(retStr, 1)

							Select Case ProcessSingleRecord(m_inputRecords, retStr, m_model, isSpecialCase)
								Case ParsingOutcomeTypes.ParseOK
									' One consumed line logs a single number, e.g. "OK! 00012
									' OK: JOINT COORDINATES". More lines, or a flagged
									' isSpecialCase, log a range such as "OK! 00010-00014  OK:
									' ...".
									If Me.m_curInputLineLast - Me.m_curInputLineFirst = 1 Then
										If Not isSpecialCase Then
											strmOutput.WriteLine(m_TOKEN_OK & " " & m_parseUtilities.FormattedLineIndex(m_curInputLineLast) & " OK: " & retStr)
										Else
											strmOutput.WriteLine(m_TOKEN_OK & " " & m_parseUtilities.FormattedLineIndex(m_curInputLineFirst, 5, "") & "-" & m_parseUtilities.FormattedLineIndex(m_curInputLineLast) & " OK: " & retStr)
										End If
									Else
										strmOutput.WriteLine(m_TOKEN_OK & " " & m_parseUtilities.FormattedLineIndex(m_curInputLineFirst, 5, "") & "-" & m_parseUtilities.FormattedLineIndex(m_curInputLineLast) & " OK: " & retStr)
									End If

								Case ParsingOutcomeTypes.ParseNotRecognized
									strmOutput.WriteLine(m_TOKEN_NOT_RECOGNIZED & " " & m_parseUtilities.FormattedLineIndex(m_curInputLineLast) & " Not recognized: " & retStr)
								Case ParsingOutcomeTypes.ParseFailed
									strmOutput.WriteLine(m_TOKEN_FAILED & " " & m_parseUtilities.FormattedLineIndex(m_curInputLineLast) & " Failed: " & retStr)

								Case ParsingOutcomeTypes.ParseIgnored
									strmOutput.WriteLine(m_TOKEN_OK & " " & m_parseUtilities.FormattedLineIndex(m_curInputLineLast) & " Ignored: " & retStr)

								Case ParsingOutcomeTypes.ParseNotImplemented
									If Me.m_curInputLineLast - Me.m_curInputLineFirst = 1 Then
										If Not isSpecialCase Then
											strmOutput.WriteLine(m_TOKEN_NOT_IMPLEMENTED & " " & m_parseUtilities.FormattedLineIndex(m_curInputLineLast) & " Not implemented: " & retStr)
										Else
											strmOutput.WriteLine(m_TOKEN_NOT_IMPLEMENTED & " " & m_parseUtilities.FormattedLineIndex(m_curInputLineFirst, 5, "") & "-" & m_parseUtilities.FormattedLineIndex(m_curInputLineLast) & " Not implemented: " & retStr)
										End If
									Else
										strmOutput.WriteLine(m_TOKEN_NOT_IMPLEMENTED & " " & m_parseUtilities.FormattedLineIndex(m_curInputLineFirst, 5, "") & "-" & m_parseUtilities.FormattedLineIndex(m_curInputLineLast) & " Not implemented: " & retStr)
									End If

								Case ParsingOutcomeTypes.ParseEOF
									strmOutput.WriteLine(m_TOKEN_OK & " " & m_parseUtilities.FormattedLineIndex(m_curInputLineLast) & " EOF: " & retStr)
									Exit While

							End Select

						Else
							strmOutput.WriteLine(m_TOKEN_OK & " " & m_parseUtilities.FormattedLineIndex(m_curInputLineLast) & " Comment: " & retStr)
							' In Ignore mode, comments are kept with the unparsed records too.
							If Me.m_inputMode = InputModes.Ignore Then m_model.UnparsedRecords.Add(retStr)

						End If


					Case CBlockParser.BlockTypes.MultiLine
						Dim resParse As ParsingOutcomeTypes = ProcessBlockRecords(m_blockParser.Records, m_model)
						Dim msgToken As String
						Select Case resParse
							Case ParsingOutcomeTypes.ParseOK
								msgToken = m_TOKEN_OK
							Case ParsingOutcomeTypes.ParseNotRecognized
								msgToken = m_TOKEN_NOT_RECOGNIZED
							Case ParsingOutcomeTypes.ParseFailed
								msgToken = m_TOKEN_FAILED
							Case Else
								msgToken = m_TOKEN_OTHER
						End Select

						Dim count As Integer = m_curInputLineLast - Me.m_blockParser.Records.Count
						For ii As Integer = 0 To Me.m_blockParser.Records.Count - 1
							count += 1

							If (ii = 0) Then
								strmOutput.WriteLine(msgToken & " " & m_parseUtilities.FormattedLineIndex(count) & "Block start: " & Me.m_blockParser.Records(ii))
							ElseIf (ii = Me.m_blockParser.Records.Count - 1) Then
								strmOutput.WriteLine(msgToken & " " & m_parseUtilities.FormattedLineIndex(count) & "Block end: " & Me.m_blockParser.Records(ii))
							Else
								strmOutput.WriteLine(msgToken & " " & m_parseUtilities.FormattedLineIndex(count) & vbTab & "Block item: " & Me.m_blockParser.Records(ii))
							End If

						Next       'ii

					Case CBlockParser.BlockTypes.Undefined
						' Undefined arises only when ReadBlock stored no records.
						Return False		      'TEMP:   EOF excceeded, this should not happen...

				End Select
			End While
			Return True

		Catch ex As Exception
			Return False

		Finally
			strmOutput.Close()

		End Try

	End Function

	''' <summary>
	''' On a read error, the lines read so far are returned. The reader is closed either way.
	''' </summary>
	Private Function ReadInputRecords(fileName As String) As List(Of String)
		Dim records As New List(Of String)
		Dim sr As System.IO.StreamReader = New System.IO.StreamReader(fileName)
		Try
			Do Until sr.EndOfStream
				records.Add(sr.ReadLine)
			Loop

			Return records

		Catch ex As Exception
			Return records

		Finally
			sr.Close()

		End Try

	End Function

	''' <summary>
	''' Dispatches on uppercase prefixes of the leading atoms, e.g. "JOINT COORDINATES" matches
	''' JOI, then COO. Many processors read their data records from records themselves, which
	''' moves the line counters. Branches that do so restore CurInputLineFirst from first and
	''' set isSpecialCase, so the log shows a range.
	''' </summary>
	Private Function ProcessSingleRecord(records As CFileRecords,
															 rec As String, model As CModel,
															 ByRef boolIsASpecialCase As Boolean) As ParsingOutcomeTypes

		'--------------------
		' Process a record/s
		'--------------------

		boolIsASpecialCase = False

		'Need a local atoms array for this routine
		Dim atoms() As String = Split(rec.ToUpper, " ")

		If (InStr(1, atoms(0), "ALU") = 1) Then
			If InStr(1, atoms(1), "MEM") = 1 Then
				If InStr(1, atoms(2), "TAK") = 1 Then Return ParsingOutcomeTypes.ParseIgnored
			ElseIf InStr(1, atoms(1), "TAK") = 1 Then
				Return ParsingOutcomeTypes.ParseIgnored
			End If
		ElseIf (InStr(1, atoms(0), "CON") = 1) Then
			' ProcessConstants reads its own records. On success, First is restored to the
			' command's line, and a single-line result steps Last back by one instead of
			' logging a range.
			Dim first As Integer = Me.m_curInputLineLast
			Dim boolIsSingleLine As Boolean
			Dim resParse As ParsingOutcomeTypes = Me.m_cmdProc.ProcessConstants(records, boolIsSingleLine)

			If (resParse = ParsingOutcomeTypes.ParseOK) Then
				Me.m_curInputLineFirst = first

				If (boolIsSingleLine) Then
					Me.m_curInputLineLast -= 1
				Else
					boolIsASpecialCase = True
				End If
			End If

			Return resParse

		ElseIf (InStr(1, atoms(0), "DEF") = 1) Then
			If InStr(1, atoms(1), "PME") = 1 Then
				Dim cmd As PMEMBER_COMMAND
				cmd.Type = PMEMBER_Options.Define
				Dim first As Integer = Me.m_curInputLineLast
				' The PMEMBER data is read and processed whether or not ParsePMember is set,
				' so the reader stays aligned. Only the reported outcome depends on the
				' option.
				Dim result As ParsingOutcomeTypes = Me.m_cmdProc.ProcessPMember(cmd, ReadRelatedRecords(records, ";"))
				Me.m_curInputLineFirst = first
				' ReadRelatedRecords overwrote First, and Last is brought back in step with
				' the reader's position.
				Me.m_curInputLineLast = records.Index + 1
				boolIsASpecialCase = True

				If (Me.m_options.ParsePMember) Then
					Return result
				Else
					Return ParsingOutcomeTypes.ParseNotImplemented
				End If
			End If

		ElseIf (InStr(1, atoms(0), "ELE") = 1) Then

			Dim elem As ELEMENT_COMMAND
			If InStr(1, atoms(1), "INC") = 1 Then
				If InStr(1, atoms(2), "SHE") = 1 Then
					elem.Type = ELEMENT_Options.IncidencesShell
				ElseIf InStr(1, atoms(2), "SOL") = 1 Then
					elem.Type = ELEMENT_Options.IncidencesSolid
				Else
					Return ParsingOutcomeTypes.ParseNotRecognized
				End If
			ElseIf InStr(1, atoms(1), "PRO") = 1 Then
				elem.Type = ELEMENT_Options.Properties
			ElseIf (InStr(1, atoms(1), "REL") = 1) Then
				elem.Type = ELEMENT_Options.Releases
			Else
				Return ParsingOutcomeTypes.ParseNotRecognized
			End If

			Return m_cmdProc.ProcessElement(elem, ReadRelatedRecords(records, ";"))

		ElseIf (InStr(1, atoms(0), "FIN") = 1) Then
			Return ParsingOutcomeTypes.ParseEOF

		ElseIf (InStr(1, atoms(0), "INP") = 1) Then
			If (InStr(1, atoms(1), "WID") = 1) Then Return ParsingOutcomeTypes.ParseIgnored

			Return ParsingOutcomeTypes.ParseNotRecognized

		ElseIf InStr(1, atoms(0), "JOI") = 1 Then
			Dim jt As JOINT_COMMAND
			If (InStr(1, atoms(1), "COO") = 1) Then
				jt.Type = JOINT_Options.Coordinates
			Else
				Return ParsingOutcomeTypes.ParseNotRecognized
			End If

			' Options may appear in any order after the second atom. Unknown atoms are
			' skipped.
			For ii As Integer = 2 To atoms.Length - 1
				If (InStr(1, atoms(ii), "CYL") = 1) Then
					jt.Cylindrical = True
				ElseIf (InStr(1, atoms(ii), "REV") = 1) Then
					jt.Reverse = True
				ElseIf (InStr(1, atoms(ii), "NOC") = 1) Then
					jt.NoCheck = True
				End If
			Next	 'ii

			Return m_cmdProc.ProcessJoint(jt, ReadRelatedRecords(records, ";"))

		ElseIf InStr(1, atoms(0), "LOA") = 1 Then
			' Only LOAD COM... goes to combinations. Any other LOAD record, e.g. "LOAD 1", is
			' taken as a basic load.
			If InStr(1, atoms(1), "COM") = 1 Then
				Dim first As Integer = Me.m_curInputLineLast
				Dim resultProcess As ParsingOutcomeTypes

				resultProcess = m_model.LoadManager.ProcessLoadCombinations(records)
				If (resultProcess = ParsingOutcomeTypes.ParseOK) Then
					Me.m_curInputLineFirst = first
					Me.m_curInputLineLast = records.Index + 1
					boolIsASpecialCase = True
				End If

				Return resultProcess

			Else
				Dim first As Integer = Me.m_curInputLineLast
				Dim resultProcess As ParsingOutcomeTypes

				resultProcess = m_model.LoadManager.ProcessBasicLoads(records)
				If (resultProcess = ParsingOutcomeTypes.ParseOK) Then
					Me.m_curInputLineFirst = first
					Me.m_curInputLineLast = records.Index + 1
					boolIsASpecialCase = True
				End If

				Return resultProcess

			End If

		ElseIf InStr(1, atoms(0), "MEM") = 1 Then
			Dim mb As MEMBER_COMMAND
			Dim first As Integer

			' INC, OFF and REL fall through to the common call below. TRU, TEN, COM and CAB
			' return their own result with a line range.
			If InStr(1, atoms(1), "INC") = 1 Then
				mb.Type = MEMBER_Options.Incidences


			ElseIf InStr(1, atoms(1), "OFF") = 1 Then
				mb.Type = MEMBER_Options.Offsets

			ElseIf InStr(1, atoms(1), "TRU") = 1 Then
				first = Me.m_curInputLineLast
				mb.Type = MEMBER_Options.Truss

				Dim result As ParsingOutcomeTypes = Me.m_cmdProc.ProcessMember(mb, ReadRelatedRecords(records, ";"))
				Me.m_curInputLineFirst = first
				Me.m_curInputLineLast = records.Index + 1
				boolIsASpecialCase = True
				Return result

			ElseIf InStr(1, atoms(1), "TEN") = 1 Then
				first = Me.m_curInputLineLast
				mb.Type = MEMBER_Options.Tension

				Dim result As ParsingOutcomeTypes = Me.m_cmdProc.ProcessMember(mb, ReadRelatedRecords(records, ";"))
				Me.m_curInputLineFirst = first
				Me.m_curInputLineLast = records.Index + 1
				boolIsASpecialCase = True
				Return result

			ElseIf InStr(1, atoms(1), "COM") = 1 Then
				first = Me.m_curInputLineLast
				mb.Type = MEMBER_Options.Compression

				Dim result As ParsingOutcomeTypes = Me.m_cmdProc.ProcessMember(mb, ReadRelatedRecords(records, ";"))
				Me.m_curInputLineFirst = first
				Me.m_curInputLineLast = records.Index + 1
				boolIsASpecialCase = True
				Return result

			ElseIf InStr(1, atoms(1), "CAB") = 1 Then
				first = Me.m_curInputLineLast
				mb.Type = MEMBER_Options.Cable

				Dim result As ParsingOutcomeTypes = Me.m_cmdProc.ProcessMember(mb, ReadRelatedRecords(records, ";"))
				Me.m_curInputLineFirst = first
				Me.m_curInputLineLast = records.Index + 1
				boolIsASpecialCase = True
				Return result

			ElseIf InStr(1, atoms(1), "REL") = 1 Then
				mb.Type = MEMBER_Options.Releases

			ElseIf InStr(1, atoms(1), "PRO") = 1 Then
				mb.Type = MEMBER_Options.Properties
				Return Me.m_model.Sections.ProcessStandardTableInput(rec, ReadRelatedRecords(records, ";"))

			Else
				Return ParsingOutcomeTypes.ParseNotRecognized
			End If

			Return m_cmdProc.ProcessMember(mb, ReadRelatedRecords(records, ";"))

		ElseIf (InStr(1, atoms(0), "PER") = 1) OrElse (Me.m_inputMode = InputModes.Ignore) Then
			' Entering Ignore mode is permanent; see InputModes.
			Me.m_inputMode = InputModes.Ignore
			m_model.UnparsedRecords.Add(rec)
			Return ParsingOutcomeTypes.ParseNotRecognized

		ElseIf (InStr(1, atoms(0), "PME") = 1) Then
			Dim cmd As PMEMBER_COMMAND
			If (InStr(1, atoms(1), "LOA") = 1) Then
				cmd.Type = PMEMBER_Options.Load
			ElseIf InStr(1, atoms(1), "PRO") = 1 Then
				cmd.Type = PMEMBER_Options.Properties
			ElseIf InStr(1, atoms(1), "CON") = 1 Then
				cmd.Type = PMEMBER_Options.Constants
			End If

			' No matching sub-command leaves Type at None (0) and falls through to
			' NotRecognized at the end. With the option off, the outcome here is Ignored,
			' unlike DEFINE PMEMBER, which reports NotImplemented.
			If (cmd.Type > 0) Then
				Dim first As Integer = Me.m_curInputLineLast
				Dim result As ParsingOutcomeTypes = Me.m_cmdProc.ProcessPMember(cmd, ReadRelatedRecords(records, ";"))
				Me.m_curInputLineFirst = first
				Me.m_curInputLineLast = records.Index + 1
				boolIsASpecialCase = True

				If (Me.m_options.ParsePMember) Then
					Return result
				Else
					Return ParsingOutcomeTypes.ParseIgnored
				End If
			End If


		ElseIf (InStr(1, atoms(0), "STA") = 1) Then
			' Only the first STA record sets the model type; later ones are reported not
			' recognized. The title joins the remaining uppercase atoms without spaces: "STAAD
			' SPACE MY FRAME" gives "MYFRAME".
			If Not model.HasType Then
				If (atoms.Length >= 2) Then


					If (InStr(1, atoms(1), "PLA") = 1) Then
						model.ModelType = CModel.ModelTypes.PLANE
					ElseIf (InStr(1, atoms(1), "SPA") = 1) Then
						model.ModelType = CModel.ModelTypes.SPACE
					ElseIf (InStr(1, atoms(1), "TRU") = 1) Then
						model.ModelType = CModel.ModelTypes.TRUSS
					ElseIf (InStr(1, atoms(1), "FLO") = 1) Then
						model.ModelType = CModel.ModelTypes.FLOOR
					Else
						Return ParsingOutcomeTypes.ParseFailed
					End If

					If atoms.Length > 2 Then
						Dim sb As New StringBuilder
						For ii As Integer = 2 To atoms.Length - 1
							sb.Append(atoms(ii))
						Next 'ii
						model.Title = sb.ToString
					Else
						model.Title = "No title"
					End If

					Return ParsingOutcomeTypes.ParseOK

				Else
					Return ParsingOutcomeTypes.ParseFailed
				End If

			Else
				Return ParsingOutcomeTypes.ParseNotRecognized
			End If

		ElseIf (InStr(1, atoms(0), "SET") = 1) AndAlso (InStr(1, atoms(1), "Z") = 1) Then
			' Only SET Z UP is handled here; other SET records go to the next branch.
			If (InStr(1, atoms(2), "UP") = 1) Then
				m_model.ZUp = True
				Return ParsingOutcomeTypes.ParseOK

			End If
		ElseIf (InStr(1, atoms(0), "SET") = 1) Then
			If InStr(1, atoms(1), "MEM") = 1 Then
				If InStr(1, atoms(2), "TAK") = 1 Then
					Return ParsingOutcomeTypes.ParseIgnored
				End If
			ElseIf (InStr(1, atoms(1), "TAK") = 1) Then
				Return ParsingOutcomeTypes.ParseIgnored
			End If
		ElseIf InStr(1, atoms(0), "SUP") = 1 Then
			Dim first As Integer = Me.m_curInputLineLast
			Dim boolIsSingleLine As Boolean
			' Same line handling as CONSTANTS.
			Dim resParse As ParsingOutcomeTypes = Me.m_cmdProc.ProcessSupports(records, boolIsSingleLine)

			If (resParse = ParsingOutcomeTypes.ParseOK) Then
				Me.m_curInputLineFirst = first

				If (boolIsSingleLine) Then
					Me.m_curInputLineLast -= 1
				Else
					boolIsASpecialCase = True
				End If
			End If

			Return resParse

		ElseIf InStr(1, atoms(0), "UNI") = 1 Then
			Return Me.m_cmdProc.ProcessUnits(atoms)
		Else
			Return ParsingOutcomeTypes.ParseNotRecognized

		End If

		' Reached when the first atom matched but no sub-command branch returned.
		Return ParsingOutcomeTypes.ParseNotRecognized

	End Function

	''' <summary>
	''' records(0) is split as read, not uppercased, so the START and DEFINE prefixes are
	''' matched case-sensitively here.
	''' </summary>
	Private Function ProcessBlockRecords(records As List(Of String), model As CModel) As ParsingOutcomeTypes
		'Returns the fistcommand record type
		Dim atoms() As String = Split(records(0), " ")

		If InStr(1, atoms(0), "START") = 1 Then
			If InStr(1, atoms(1), "JOB") > 0 AndAlso InStr(1, atoms(2), "INF") > 0 Then
				' Job information excludes the start and END records: a five-record block adds
				' the three in between.
				For ii As Integer = 1 To records.Count - 2
					model.JobInfo.Add(records(ii))
				Next       'ii
				Return ParsingOutcomeTypes.ParseOK

			ElseIf InStr(1, atoms(1), "GRO") > 0 AndAlso InStr(1, atoms(2), "DEF") > 0 Then
				Return m_model.Groups.ProcessInput(records)

			ElseIf InStr(1, atoms(1), "USE") > 0 AndAlso InStr(1, atoms(2), "TAB") > 0 Then
				Return m_model.Sections.ProcessUserTableInput(RemoveCommentRecords(records, CParseUtilities.TOKEN_COMMENT))

			Else
				Return ParsingOutcomeTypes.ParseNotRecognized

			End If

		ElseIf (InStr(1, atoms(0), "DEF") = 1) Then
			If (InStr(1, atoms(1), "MAT") = 1) Then
				Return m_model.Materials.ProcessInput(records)

			Else
				Return ParsingOutcomeTypes.ParseNotRecognized

			End If

		Else
			Return ParsingOutcomeTypes.ParseNotRecognized

		End If

	End Function

	Private Function RemoveCommentRecords(records As List(Of String), Optional commentCh As String = CParseUtilities.TOKEN_COMMENT) As List(Of String)
		Dim retRecords As New List(Of String)
		For Each rec As String In records
			' A record is dropped when the comment character appears anywhere in it, not only
			' at its start.
			If InStr(1, rec, commentCh) = 0 Then retRecords.Add(rec)
		Next   'rec
		Return retRecords

	End Function

	''' <summary>
	''' Reads the data records after a command and joins them with delim. It stops before the
	''' next record whose first character, as given by Peek, is a letter, unless a hyphen
	''' continuation is pending. "1 0 0 0" and "2 5 0 0" give "1 0 0 0;2 5 0 0", while "1 2 3 -"
	''' followed by "4 5" gives "1 2 3 4 5". Comment and blank records are skipped but counted.
	''' </summary>
	Private Function ReadRelatedRecords(records As CFileRecords, Optional delim As String = ";") As String
		Dim sb As New System.Text.StringBuilder
		'Reads continuous line in input: single records can end with "\", as indicated by CBlock.ReadBlock
		'In this one record is "read " at the time and the record condenses
		'Then any leading and trailing whitspaces are trimmed off
		'line index is increased
		'then tests if whithspace Then
		'If line is empty (not only blank)
		'	tests if comment or not
		'	if not
		'		tests for line continuation char at line end
		'If no cont. char:  text is completed 
		'	-> line count is returned
		'	-> line index is set to last read input line

		'remember: line check and output is in the calling procesrd

		Dim continueRecord As Boolean
		' First is set to Last on entry, so callers that need the command's own line save it
		' beforehand.
		Try
			'problems with the indexes...
			Me.m_curInputLineFirst = Me.m_curInputLineLast

			'TEMP:  handle line conts here - only handles blank comment lines there after...
			Do
				If (continueRecord OrElse Not ParseUtilities.IsNextCharacterACommand(records.Peek, CParseUtilities.TOKEN_COMMENT)) Then
					Dim rec As String = CUtilities.CondenseWhiteSpace(records.GetRecord.Trim, 1)
					m_curInputLineLast += 1

					'special case - cannot return Nothing, must return a string (empty) that will be understood...
					If (Len(rec) > 0) AndAlso Not (ParseUtilities.IsCommentOrBlankRecord(rec)) Then

						Dim contToken As String = ParseUtilities.HasContinuationToken(rec)
						If (contToken <> Nothing) Then
							rec = ParseUtilities.StripContinuationTokens(rec)

							'special case:
							''' Staad line continuation token is a semicolon:  "*;".  To preserve consistency everywhere, replace "*;" by "*" + delim
							'Currently; changed to A;B;C;D;E		A and B known OK!, depends on line ending (hyphen or semicolon)
							'												  where, for semicolon, there shall always be a delimiter between parts ("Semicolon Case 1")
							'												  For hyphen when not active flag, there are no delimiters
							'												  For hyphen when active flag, there should be a ";" in between (only to be able to tokenize...)
							Select Case (contToken)
								Case CParseUtilities.TOKEN_CONTINUATION_SEMI_COLON
									' Semicolon-continued parts are always separated by delim.
									If (sb.Length > 0) Then sb.Append(delim)

									sb.Append(rec)
								Case CParseUtilities.TOKEN_CONTINUATION_HYPHEN
									' A hyphen continuation that starts a new record gets
									' delim before it. One continuing an already continued
									' line joins with a space.
									If Not continueRecord Then
										If (sb.Length > 0) AndAlso Not (sb.ToString.EndsWith(delim)) Then sb.Append(delim)
									Else
										If (sb.Length > 0) Then sb.Append(" ")
									End If

									continueRecord = True

									sb.Append(rec)
								Case Else
									continueRecord = False
							End Select
						Else
							If continueRecord Then
								If (sb.Length > 0) Then sb.Append(" ")
								sb.Append(rec)
								continueRecord = False
							Else
								If (sb.Length > 0) Then sb.Append(delim)
								sb.Append(rec)
							End If
						End If

					End If

				Else
					' Only semicolons are trimmed here, whatever delim is.
					Return sb.ToString.TrimEnd(";"c)		 'only semicolons added in the above function, and only hyphens removed in the same function (otherwise the record error limtis error handling...
				End If

			Loop

		Catch ex As Exception
			' On an exception, the text gathered so far is returned.
			Return sb.ToString
		End Try

	End Function

	''' <summary>
	''' Reads one record and joins any continuation lines with spaces. Comment records are
	''' returned as read and blank ones as "". First is set to the previous Last, and Last
	''' counts every line consumed, skipped comments included.
	''' </summary>
	Public Function ReadCompleteRecord(records As CFileRecords) As String
		Dim sb As New System.Text.StringBuilder
		Dim rec As String = CUtilities.CondenseWhiteSpace(records.GetRecord.Trim, 1)

		Me.m_curInputLineFirst = Me.m_curInputLineLast
		Me.m_curInputLineLast += 1

		If (Len(Trim(rec)) > 0) Then		   'not a fully blank line
			rec = rec.Trim

			If (Not Me.m_parseUtilities.IsCommentOrBlankRecord(rec)) Then
				Dim contToken As String = Me.m_parseUtilities.HasContinuationToken(rec)
				If (contToken <> Nothing) Then
					sb.Append(Me.m_parseUtilities.StripContinuationTokens(rec))

					Dim continuationLines As Integer = 0
					Do While (Me.m_parseUtilities.HasContinuationToken(rec) <> Nothing)
						Do
							rec = CUtilities.CondenseWhiteSpace(records.GetRecord.Trim, 1)
							continuationLines += 1
						Loop While (Me.m_parseUtilities.IsCommentOrBlankRecord(rec))

						'do not count the start record for the block, only the lines
						sb.Append(" ")
						sb.Append(Me.m_parseUtilities.StripContinuationTokens(rec))
					Loop

					'just for the record: Don't need to count the number of continuation lines (the record internally retunrs the proper number of lines it has 
					'traversed in its current implementation)
					m_curInputLineLast += continuationLines

					Return sb.ToString

				Else
					Return rec

				End If		'contToken is nothing
			Else
				Return rec

			End If	  'not comment or blank rec
		Else

			Return "" 'record is blank

		End If	  'rec can be blank

	End Function

	Public ReadOnly Property ParseUtilities As CParseUtilities
		Get
			Return Me.m_parseUtilities
		End Get
	End Property
	Public ReadOnly Property CommandProcessor As CCommandProcessor
		Get
			Return Me.m_cmdProc
		End Get
	End Property

	Public ReadOnly Property InputLinesProcessed As Integer
		Get
			Return Me.m_curInputLineLast
		End Get
	End Property

End Class

#Region "CParser Outlines, in approximately hierartchical order..."
'JOINT
'		jointType: {Coordinates} jointProperties        [#if (jointType == Coordinates)]
'				jointProperties: {Cylindrical, Reverse, NoCheck}*

'CONSTANTS
'		constants_type: {Material,   BetaAngle,   General}        [variable number on inout - use GET_ITEM!]
'		constants_properties:[[constants_type==Material] [steelProperties]] 
'		[[constants_type==BetaAngle] [FirstJointId, Angle, SecondJointId]] 
'		[[constants_type==General] [PropertyId, Value, JointList, columnName1, columnName2, ...]]
'		steelProperties: {TYPE, STEEL, Id, Value, Id, Value, Id, Value, ...}
'		coreAlluminiumProperties: {TYPE, ALLU, Id, Id, Value, Id, Value, ...}
'		propertyId [E, POIS, ALPHA, G, RHO, TOLER]*: {Value ...}
'		firstJInt, secondJoint [!#!LISTOrJOINTID!#!]: {Value ...}   (angle)
'		jointList [!#!LISTOrJOINTID!#!]:                            (= {...}
'		columnNameX [PX, MX, PY, MY, PZ, MZ, WT, FX, FY]:           (= (columnNameX up to line end or "= ";""; "= *"")}?

'ELEMENT - Includes UNDOCUMENTD but KNOWN Staad items!
'		elementType: {Incidences, Properties, Releases}                    
'				elementIncidences := elementType == Incidences
'																									beamImperfectionComponents:   [variable number on input - use GET_ITEM!]
'																									groupName:                    [name-string]
'																									zSmallOption:                 [name-string]
'																									ngOnly:                       {NGOnly}*:  can be used any number of times in any order....
'				element_properties: {{BEAM(UNDOCUMENTED, treat as GENERAL) | GENERAL} OBJ_GRP} #Aused? = """ ,BEAM"
'				element_releases:   {{BEAM(UNDOCUMENTED, treat as GENERAL) | GENERAL} OBJ_GRP} #Aused? = """ ,BEAM"

'SUPPORTS - PINNED, INDEPENDENT, FIXED_BUT, FIXED, MULTILINEAR
'		supports_data:[[supportType==FIXED_BUT] [DOF]]+ #Aused?
'				DOF: {FX,    FY,   FZ,   MX,   MY,   MZ} #Aused?

#End Region
