' Shared helpers for a Windows Forms program: parsing number lists from text, wrapping file and
' folder dialogs, checking numeric input, changing window Z-order through SetWindowPos, and
' copying a picture box to the clipboard. ResolveNumberList is the main text path. It calls
' CondenseWhiteSpace, then ExpandSequence once for each dash, then RemoveDuplicates.
' ResolveNumberListSteps builds a list from start, end and step values and uses
' CountSubstringsInString to pick its delimiter. No member keeps state between calls.
Option Strict On
Imports System.Math
Imports System.Drawing
Imports System.Windows.Forms
Imports TelreTia.basWin32API

Public Class CUtilities

	''' <summary>
	''' These values are passed as hWndInsertAfter and are widened to Integer, so -1 and -2 stay
	''' negative. The SWP flags are ORed together so the zero position and size arguments are
	''' ignored.
	''' </summary>
	Private Const HWND_TOPMOST As Short = -1
	Private Const HWND_NOTOPMOST As Short = -2
	Private Const SWP_NOMOVE As Short = &H2
	Private Const SWP_NOSIZE As Short = &H1

	Private Declare Function SetWindowPos Lib "user32" (ByVal hwnd As Integer, ByVal _
		hWndInsertAfter As Integer, ByVal X As Integer, ByVal Y As Integer, ByVal cx As Integer, _
		ByVal cy As Integer, ByVal wFlags As Integer) As Integer
	
	Public Shared Function AppVersionStamp() As String
		Dim sb As New System.Text.StringBuilder
		With My.Application.Info
			sb.Append(.ProductName)
			sb.Append(" ")
			sb.Append(.Version.Major)
			sb.Append(".")
			sb.Append(.Version.Minor)
			sb.Append(".")
			sb.Append(.Version.Revision)
		End With
		Return sb.ToString
	End Function

	''' <summary>
	''' Only the first "(" and first ")" are used. InStr is 1-based and Substring is 0-based, so for
	''' "f(1,x,3)" iParen1=2 and iParen2=8, and Substring(2,5) gives "1,x,3". With forcing on, Val
	''' turns "x" into "0". Nothing is returned when either bracket is absent.
	''' </summary>
	Public Shared Function GetItemsWithinBraces(ByVal rec As String, Optional ByVal boolForceNumeric As Boolean = True) As String()
		Dim iParen1 As Int32 = InStr(1, rec, "(")
		Dim iParen2 As Int32 = InStr(1, rec, ")")
		If iParen1 > 0 AndAlso iParen2 > 0 Then
			Dim s As String = rec.Substring(iParen1, iParen2 - iParen1 - 1)
			Dim sa() As String = s.Split(","c)
			If boolForceNumeric Then
				For i As Int32 = 0 To sa.Length - 1
					sa(i) = Val(sa(i)).ToString
				Next
			End If
			GetItemsWithinBraces = sa
		Else
			Return Nothing
		End If
	End Function

	Public Shared Function ResolveNumberList(ByVal s As String) As String
		'Convert any comma-delimited lists to space-delimited lists
		'expand number sequences
		If Trim(s) <> "N/A" Then
			s = s.Trim
			' A list in parentheses is returned without its brackets and is otherwise left as
			' written: no range expansion and no de-duplication.
			If Mid$(s, 1, 1) = "(" And Mid$(s, Len(s), 1) = ")" Then
				s = Mid$(s, 2, Len(s))
				s = Mid$(s, 1, Len(s) - 1)
			Else
				' With NBlanks 0, every blank is removed, so items must be separated by commas.
				' Commas then become the only separators.
				s = CondenseWhiteSpace(s, 0)
				s = Replace(s, ",", " ")
				' Each expansion shifts positions, so the search restarts from the beginning. A
				' dash at the very start, as in a negative number, makes ExpandSequence throw.
				' Example: "1-3,5" becomes "1-3 5", then " 1 2 3 5", and finally "1,2,3,5".
				Dim sequencePos As Integer = InStr(1, s, "-")
				Do Until sequencePos = 0
					s = ExpandSequence(s, sequencePos)
					sequencePos = InStr(1, s, "-")
				Loop
				s = Trim(s)
				s = CondenseWhiteSpace(s)
				s = Replace(s, " ", ",")
				s = RemoveDuplicates(s)
			End If
		Else
			s = Nothing
		End If
		Return s
	End Function
	''' <summary>
	''' Runs of blanks are first reduced to one. A comma is the delimiter only when exactly two
	''' commas are present. IsNumeric accepts the leading blanks left by ", ".
	''' </summary>
	Public Shared Function ResolveNumberListSteps(ByVal s As String) As String
		'accepts a number list in the form of
		' StartValue, EndValue, Step
		' or
		' SingleValue
		'resolves to a comma-delimited number list
		s = CondenseWhiteSpace(s.Trim, 1)
		Dim delim As String = " "
		If CountSubstringsInString(",", s) = 2 Then
			delim = ","
		ElseIf CountSubstringsInString(" ", s) = 2 Then
			delim = " "
		End If
		Dim sa() As String = Split(s, delim)
		For Each ss As String In sa
			If Not IsNumeric(ss) Then Throw New Exception("CUtilities.ResolveNumberListSteps error: number list format = START END STEP (optionally comma delimited) OR single value")
		Next
		If sa.Length = 3 Then
			'range of numbers
			Dim sb As New System.Text.StringBuilder
			Dim vStepValue As Double = CDbl(sa(2))
			Dim vEndValue As Double = CDbl(sa(1))
			Dim vStartValue As Double = CDbl(sa(0))
			Dim v As Double = vStartValue
			' Start and end must both be positive, end must exceed start, and the step must be
			' positive. Anything else throws.
			If vStartValue > 0 AndAlso vEndValue > 0 AndAlso vEndValue > vStartValue AndAlso vStepValue > 0 Then
				' The loop body runs before the test, so the start value is always emitted. The
				' 0.001 slack keeps an end value from being lost to rounding in repeated
				' additions. Example: "1 2 0.5" gives "1,1.5,2".
				Do
					If sb.Length > 0 Then sb.Append(",")
					sb.Append(v.ToString)
					v += vStepValue
				Loop While v <= vEndValue + 0.001F
				Return sb.ToString
			Else
				Throw New Exception("CUtilities.ResolveNumberListSteps error: number list format = START END STEP (optionally comma delimited) OR single value")
			End If
		ElseIf sa.Length = 1 Then
			'single value
			Return sa(0).ToString
		Else
			Throw New Exception("CUtilities.ResolveNumberListSteps error: number list format = START END STEP (optionally comma delimited) OR single value")
		End If
	End Function

	''' <summary>
	''' iPos1 is the last blank before the dash and iPos2 is the first blank after it. Either is 0
	''' when the token is at the start or end of the string. The "a-b" token is replaced by " a a+1
	''' ... b ", and the caller trims and condenses the spare blanks. CInt rounds non-integers.
	''' Equal ends such as "3-3" throw.
	''' </summary>
	Public Shared Function ExpandSequence(ByVal sInString As String, ByVal iPos As Integer) As String
		'sInString contains a number-range of the form "#-#"
		'iPos = position of the dash
		'returns a space-delimited string containing all of the numbers between the two numbers
		Try
			If iPos > 1 And iPos < Len(sInString) Then
				Dim i As Integer
				Dim iPos1 As Integer = InStrRev(sInString, " ", iPos)
				Dim iPos2 As Integer = InStr(iPos, sInString, " ")
				Dim str1 As String = Mid$(sInString, iPos1 + 1, iPos - iPos1 - 1)
				Dim str2 As String
				If iPos2 > 0 Then
					str2 = Mid$(sInString, iPos + 1, iPos2 - iPos - 1)
				Else
					'pos2 = 0, which means str2 is the last element in the number list.
					str2 = Mid$(sInString, iPos + 1, Len(sInString))
				End If
				If IsNumeric(str1) And IsNumeric(str2) Then
					Dim startVal As Integer = CInt(str1)
					Dim endVal As Integer = CInt(str2)
					If startVal < endVal Then
						Dim sb As New System.Text.StringBuilder
						sb.Append(" ")
						For i = startVal To endVal
							sb.Append(CStr(i) & " ")
						Next i
						If iPos1 > 0 And iPos2 > 0 Then
							' Both surrounding blanks are replaced, because the expanded block
							' carries its own leading and trailing blanks.
							sInString = Mid$(sInString, 1, iPos1 - 1) & sb.ToString & Mid$(sInString, iPos2 + 1)
						ElseIf iPos1 = 0 And iPos2 > 0 Then
							sInString = sb.ToString & Mid$(sInString, iPos2 + 1, Len(sInString))
						ElseIf iPos1 > 0 And iPos2 = 0 Then
							sInString = Mid$(sInString, 1, iPos1 - 1) & sb.ToString
						Else
							sInString = sb.ToString
						End If
					Else
						Throw New Exception("frmLoadPlanEditor.ExpandSequence error: Number-sequence out of order")
					End If
				Else
					Throw New Exception("frmLoadPlanEditor.ExpandSequence error: Non-numeric number-sequence")
				End If
			Else
				Throw New Exception("frmLoadPlanEditor.ExpandSequence error: Error expanding number-sequence")
			End If
			Return sInString
		Catch ex As Exception
			Throw ex
		End Try
	End Function

	''' <summary>
	''' Builds a new list with every occurrence replaced in each entry. The passed list is read
	''' only.
	''' </summary>
	Public Shared Function ReplaceInList(ByRef list As List(Of String), ByVal source As String, ByVal target As String) As List(Of String)
		Dim pl As New List(Of String)
		For Each rec As String In list
			pl.Add(rec.Replace(source, target))
		Next
		Return pl
	End Function

	''' <summary>
	''' Replace works on non-overlapping pairs, so the loop is needed. With NBlanks=1, four blanks
	''' become two on the first pass and one on the second. Only the space character is handled.
	''' </summary>
	Public Shared Function CondenseWhiteSpace(ByVal sInString As String, Optional ByVal NBlanks As Integer = 1) As String
		'finds contiguous strings of blanks, reduces to NBlanks
		Dim sOneBlank As String = New String(" "c, NBlanks)
		Dim sNBlanks As String = New String(" "c, NBlanks + 1)
		Do
			sInString = Replace(sInString, sNBlanks, sOneBlank)
		Loop While InStr(1, sInString, sNBlanks) > 0
		Return sInString
	End Function
	Public Shared Function GetAppRegName() As String
		Return My.Application.Info.AssemblyName & "_" & My.Application.Info.Version.Major
	End Function

	''' <summary>
	''' Accepts any IEnumerable, and CType throws if arr is not one. Commas are keyed on builder
	''' length, so an empty first item leaves no comma: {"", "a"} gives "a".
	''' </summary>
	Public Shared Function ArrayToCommaSeparatedString(ByVal arr As Object) As String
		Dim sb As New System.Text.StringBuilder
		For Each o As Object In CType(arr, IEnumerable)
			If sb.Length > 0 Then sb.Append(",")
			sb.Append(o.ToString)
		Next
		Return sb.ToString
	End Function

	''' <summary>
	''' Counts non-overlapping matches. After a hit, pos is moved to the match's last character, so
	''' the next search starts just past it: "aa" occurs twice in "aaaa".
	''' </summary>
	Public Shared Function CountSubstringsInString(ByVal subStr As String, ByVal str As String) As Integer
		Dim count As Integer
		Dim pos As Int32 = 0
		Do
			pos = InStr(pos + 1, str, subStr)
			If pos > 0 Then
				count += 1
				pos += Len(subStr) - 1
			Else
				Return count
			End If
		Loop
	End Function

	''' <summary>
	''' Later copies of each value are blanked to " " and skipped on rebuild. The first element is
	''' always kept. The comparison is an exact string match, so "1,2,1,3" gives "1,2,3" but "01"
	''' and "1" both stay.
	''' </summary>
	Public Shared Function RemoveDuplicates(ByVal s As String) As String
		Dim testString As String
		Dim sb As New System.Text.StringBuilder
		Dim v() As String = Split(s, ",")
		For i As Int32 = 0 To UBound(v) - 1
			testString = v(i)
			For j As Int32 = i + 1 To UBound(v)
				If v(j) = testString Then v(j) = " "
			Next j
		Next i
		sb.Append(v(0))
		For i As Int32 = 1 To UBound(v)
			If v(i) <> " " Then sb.Append("," & v(i))
		Next i
		Return sb.ToString
	End Function

	''' <summary>
	''' Matches by reference against the hit item's sub-items and returns -1 when the hit is not on
	''' any of them.
	''' </summary>
	Public Shared Function GetListViewSubItemIndex(ByVal lvhti As ListViewHitTestInfo) As Integer
		For i As Int32 = 0 To lvhti.Item.SubItems.Count - 1
			If lvhti.SubItem Is lvhti.Item.SubItems(i) Then
				Return i
			End If
		Next
		Return -1
	End Function

	''' <summary>
	''' Returns "" when the dialog is cancelled.
	''' </summary>
	Public Shared Function GetFolder(ByVal initialPath As String, Optional ByVal boolShowCreateNewButton As Boolean = False, _
		Optional ByVal rootFolder As Environment.SpecialFolder = Environment.SpecialFolder.MyComputer, _
		Optional ByVal description As String = "") As String
		Dim folderBrowser As New FolderBrowserDialog
		With folderBrowser
			.RootFolder = rootFolder
			.SelectedPath = initialPath
			.Description = description
			.ShowNewFolderButton = boolShowCreateNewButton
			If .ShowDialog = Windows.Forms.DialogResult.OK Then
				Return .SelectedPath
			Else
				Return ""
			End If
		End With
	End Function

	Public Shared Function GetInputFile(ByVal initialDirectory As String, ByVal title As String, Optional ByVal defaultFileName As String = "", _
		Optional ByVal filter As String = "All files *.*|*.*") As String
		Dim fdlg As New OpenFileDialog
		With fdlg
			.Title = title
			.Filter = filter
			.FileName = defaultFileName
			.InitialDirectory = initialDirectory
			If .ShowDialog = Windows.Forms.DialogResult.OK Then
				Return .FileName
			Else
				Return ""
			End If
		End With
	End Function

	''' <summary>
	''' Returns Nothing on cancel rather than an empty array, so callers must test for Nothing.
	''' </summary>
	Public Shared Function GetInputFiles(ByVal initialDirectory As String, ByVal title As String, Optional ByVal defaultFileName As String = "", _
		Optional ByVal filter As String = "All files *.*|*.*") As String()
		Dim fdlg As New OpenFileDialog
		With fdlg
			.Title = title
			.Filter = filter
			.FileName = defaultFileName
			.InitialDirectory = initialDirectory
			.Multiselect = True
			If .ShowDialog = Windows.Forms.DialogResult.OK Then
				Return .FileNames
			Else
				Return Nothing
			End If
		End With
	End Function

	Public Shared Function GetOutputFile(ByVal initialDirectory As String, ByVal title As String, Optional ByVal defaultFileName As String = "", _
		Optional ByVal filter As String = "All files *.*|*.*", Optional ByVal boolOverWritePrompt As Boolean = True) As String
		Dim fdlg As New SaveFileDialog
		With fdlg
			.Title = title
			.Filter = filter
			.FileName = defaultFileName
			.OverwritePrompt = boolOverWritePrompt
			.InitialDirectory = initialDirectory
			If .ShowDialog = Windows.Forms.DialogResult.OK Then
				Return .FileName
			Else
				Return ""
			End If
		End With
	End Function

	Public Shared Function ValidateFloat(ByVal input As String) As Single
		If IsNumeric(input) Then
			Return CSng(input)
		Else
			Throw New Exception("Value " & input & " is not numeric.")
		End If
	End Function
	''' <summary>
	''' CInt rounds to even, so "2.5" gives 2 and "3.5" gives 4. Values outside Integer range raise
	''' OverflowException.
	''' </summary>
	Public Shared Function ValidateInteger(ByVal input As String) As Integer
		If IsNumeric(input) Then
			Return CInt(input)
		Else
			Throw New Exception("Value " & input & " is not numeric.")
		End If
	End Function

	Public Shared Sub SetTopMost(ByVal hwnd As Int32, Optional ByVal boolSetTopMost As Boolean = True)
		'sets window/dialog to be always on top
		If boolSetTopMost = True Then
			SetWindowPos(hwnd, HWND_TOPMOST, 0, 0, 0, 0, SWP_NOMOVE Or SWP_NOSIZE)
		Else
			SetWindowPos(hwnd, HWND_NOTOPMOST, 0, 0, 0, 0, SWP_NOMOVE Or SWP_NOSIZE)
		End If
	End Sub
	''' <summary>
	''' SetWindowPos places hwndInFront immediately after hwndBehind in the Z-order list, leaving
	''' position and size unchanged.
	''' </summary>
	Public Shared Sub SetInFrontOf(ByVal hwndInFront As Int32, ByVal hwndBehind As Integer)
		SetWindowPos(hwndInFront, hwndBehind, 0, 0, 0, 0, SWP_NOMOVE Or SWP_NOSIZE)
	End Sub

	''' <summary>
	''' Builds a bitmap of the client area, compatible with the control's Graphics, and draws the
	''' captured image into it. A 4-pixel black border is drawn around the client rectangle. The
	''' bitmap goes to the clipboard with copy set to True before it is disposed.
	''' </summary>
	Public Shared Sub CopyToClipBoardAsBitmap(ByVal pic As PictureBox)
		Dim dimInner As Size = GetWindowBorderWidths(pic.BorderStyle)
		Dim nWidthClient As Integer = pic.ClientSize.Width
		Dim nHeightClient As Integer = pic.ClientSize.Height
		Dim gPic As Graphics = pic.CreateGraphics
		Dim b As New Bitmap(nWidthClient, nHeightClient, gPic)
		gPic.Dispose()
		Dim g As Graphics = Graphics.FromImage(b)
		Dim picToBitmap As New CPicToBitmap
		With g
			Dim dest As New System.Drawing.Rectangle(0, 0, nWidthClient, nHeightClient)
			Dim bm As System.Drawing.Bitmap = picToBitmap.copyRect(pic, dest)
			Dim pt As New Point(0, 0)
			.DrawImage(bm, pt)
			bm.Dispose()
			Dim r As Rectangle = pic.ClientRectangle
			r.Offset(-1, -1)
			Using myPen As New Pen(Color.Black, 4.0F)
				g.DrawRectangle(myPen, pic.ClientRectangle)
			End Using
			System.Windows.Forms.Clipboard.SetDataObject(b, True)
			.Dispose()
			b.Dispose()
			Beep()
		End With
	End Sub

	''' <summary>
	''' Only the first character of delim is used, and adjacent delimiters give empty entries.
	''' </summary>
	Public Shared Function SplitAtoms(ByVal rec As String, Optional ByVal delim As String = " ") As String()
		Return rec.Trim.Split(CChar(delim))
	End Function

	''' <summary>
	''' Returns the 1-based position of the first argument found, in argument order, not the
	''' earliest match in the string: InstrMulti("a,b;c", ";", ",") gives 4. Returning Nothing
	''' yields 0 when none is found.
	''' </summary>
	Public Shared Function InstrMulti(ByVal str As String, ByVal ParamArray args() As String) As Int32
		Dim nPos As Int32
		For Each s As String In args
			nPos = InStr(1, str, s) 'Case-sensitive search
			If nPos > 0 Then Return nPos
		Next
		Return Nothing
	End Function

End Class
