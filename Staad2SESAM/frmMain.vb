Imports System.IO
Imports System.Reflection
Imports Staad2SESAMlib

Public Class frmMain

    Private m_2D_elements As List(Of CElement)
    ''' <summary>
    ''' Shown in the tolerance box on load and passed to the script as PointTolerance.
    ''' </summary>
    Private m_defaultTolerance As Single = 0.001F

    Private Sub frmMain_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        SetTitles()
        txtGenieTolerance.Text = m_defaultTolerance.ToString

        ' Environment.Exit ends the process at once with code 1, so none of the following setup
        ' runs.
        If CheckValidLicense() = False Then
            MsgBox("License check failed!", MsgBoxStyle.Critical)
            Environment.Exit(1)
        End If


        txtStaadModelFile.AllowDrop = True
        ' Both buttons stay disabled until TextChanged finds an existing file.
        btnParse.Enabled = False
        btnSections.Enabled = False

        ' Extract command line arguments
        Dim args As System.Collections.ObjectModel.ReadOnlyCollection(Of String) = My.Application.CommandLineArgs

        Dim cnt As Integer = args.Count
        Dim close_silent_flag As Boolean = False

        If (cnt > 0) Then
            ' Setting Text raises TextChanged, which enables Convert if the file exists.
            txtStaadModelFile.Text = args(0)
            If (cnt > 1) Then
                ' Accept a single argument /exit for OPTI connectivity
                Dim str As String = args(1)
                ' Only the second argument is read, and it is compared case-insensitively; any
                ' further arguments are ignored.
                If (str.ToUpperInvariant().Equals("/EXIT")) Then
                    close_silent_flag = True
                End If
            End If
        End If

        ' If filename specified on the command line, parse immediately
        If txtStaadModelFile.Text.Length > 0 Then
            ' With /EXIT no Notepad window is opened, but a failed parse still shows a message box
            ' that waits for the user before the application exits.
            Convert(sender, e, close_silent_flag)
            If (close_silent_flag) Then
                Application.Exit()
            End If
        End If

    End Sub

    Private Sub SetTitles()
        Dim fvi As FileVersionInfo = FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly().Location)
        Me.Text = "Staad2Sesam " + fvi.ProductVersion

        VersionLabel.Text = fvi.FileVersion

    End Sub

    Private Function CheckValidLicense() As Boolean
        Dim licenceHandlerInstance As DNVS.BRIX.Win.Toolbox.LicenceHandler = DNVS.BRIX.Win.Toolbox.LicenceHandler.LicenceHandlerInstance
        Dim resultString As String = Nothing
        ' GENIE is tried first; GeniE_LITE is tried only when no GENIE licence was checked out.
        Dim numberOfLicencesCheckedOut As Long = licenceHandlerInstance.CheckOut("GENIE", 1, resultString)
        If numberOfLicencesCheckedOut = 0 Then
            numberOfLicencesCheckedOut = licenceHandlerInstance.CheckOut("GeniE_LITE", 1, resultString)
        End If
        Return numberOfLicencesCheckedOut > 0
    End Function

    Private Sub txtStaadModelFile_DragEnter(ByVal sender As Object, ByVal e As DragEventArgs) Handles txtStaadModelFile.DragEnter

        Dim FileList() As String     'Create a data structure to store the items to be dragged
        Dim fileExt As String     ' STAAD model file extension


        If e.Data.GetDataPresent(DataFormats.FileDrop) Then 'Get the dragged data()

            FileList = e.Data.GetData(DataFormats.FileDrop) 'Step through those dragged items

            'If more than one file is dragged/dropped, cannot continue.
            If FileList.Length = 1 Then
                fileExt = System.IO.Path.GetExtension(FileList(0))
                ' The comparison ignores case, so a file ending in ".STD" is taken too.
                If String.Equals(fileExt, ".std", StringComparison.OrdinalIgnoreCase) Then
                    e.Effect = DragDropEffects.Copy 'Dragged file is a ".std" file, so copy it
                Else
                    e.Effect = DragDropEffects.None
                End If
            Else
                ' This box appears on every drag of several files over the box, before any drop.
                MsgBox("Only a single input file can be specified!", MsgBoxStyle.Exclamation)
                e.Effect = DragDropEffects.None
            End If
        Else
            e.Effect = DragDropEffects.None 'If the data is anything other than a filename, do not allow the drop.
        End If

    End Sub

    Private Sub txtStaadModelFile_DragDrop(ByVal sender As Object, ByVal e As DragEventArgs) Handles txtStaadModelFile.DragDrop

        Dim FileList() As String     'Create a data structure to store the items to be dragged
        Dim nextFile As String      'Create a variable that will be used to store the next filename.
        Dim y As Integer           'used to create the OUT index in the FOR loop.

        If e.Data.GetDataPresent(DataFormats.FileDrop) Then 'Get the dragged data

            FileList = e.Data.GetData(DataFormats.FileDrop) 'Step through those dragged items()

            ' Only the first dropped file is used; the loop exits after one pass.
            For y = 0 To FileList.Length - 1

                nextFile = FileList(y)
                txtStaadModelFile.Text = nextFile
                Exit For

            Next y

        Else
            MsgBox("No data.", MsgBoxStyle.Exclamation)
        End If

    End Sub

    Private Sub btnStaadModelFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnStaadModelFile.Click
        txtStaadModelFile.Text = TelreTia.CUtilities.GetInputFile(CurDir, "Staad Model File", "", "Staad model files *.std|*.std")

    End Sub

    Private Sub txtStaadModelFile_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtStaadModelFile.TextChanged

        ' If file exists, enable convert button
        btnParse.Enabled = File.Exists(txtStaadModelFile.Text)
        ' Any change of path disables Sections, so elements from an earlier model cannot be opened
        ' against a new file.
        btnSections.Enabled = False

    End Sub

    Private Sub btnParse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnParse.Click
        Convert(sender, e, False)
    End Sub

    Private Sub Convert(ByVal sender As System.Object, ByVal e As System.EventArgs, ByVal force_exit As Boolean)

        ' The path is checked again here because a command-line path reaches this point without
        ' the button.
        If (My.Computer.FileSystem.FileExists(txtStaadModelFile.Text)) Then

            rtModelSummary.Clear()

            Dim staadmodel As New CModel
            Dim model_file As New System.IO.FileInfo(txtStaadModelFile.Text)
            ' Create logfile name (in the same folder as the Staad model file)
            Dim logfilename As String = model_file.DirectoryName & "\" & Path.GetFileNameWithoutExtension(model_file.Name) & ".lis"
            Dim opt As CParser.ParseOptions
            opt.ParsePMember = chkIncludePMember.Checked
            ' Populate GeniE options
            Dim genie_opt As CModel.GenieOptions
            ' CType uses the current culture. A non-numeric tolerance is refused here, before the
            ' wait cursor is set and before any file is written.
            If Not IsNumeric(txtGenieTolerance.Text) Then
                MsgBox("Tolerance " & txtGenieTolerance.Text & " is not a number!", MsgBoxStyle.Exclamation)
                Exit Sub
            End If
            genie_opt.PointTolerance = CType(txtGenieTolerance.Text, Single)
            genie_opt.UseTolerantModeling = chkUseTolerantModelling.Checked
            genie_opt.RotateZUp = chkRotateZUp.Checked


            ' set wait cursor, since processing may be lengthy
            Cursor = Cursors.WaitCursor

            Try
                If (staadmodel.Parse(model_file.FullName, logfilename, opt) = True) Then

                    ' rebuild and print summary for all the model elements
                    staadmodel.PrintSummary(rtModelSummary, chkIncludeSummaryDetails.Checked)
                    ' Collect 2D elements
                    m_2D_elements = staadmodel.GetBeamElements
                    rtModelSummary.AppendText(vbCrLf)
                    rtModelSummary.AppendText("There are " & m_2D_elements.Count.ToString & " 2D elements in the model.")
                    ' Write Genie source file (.js)

                    staadmodel.WriteGenieFile(model_file.DirectoryName & "\" & Path.GetFileNameWithoutExtension(model_file.Name) & ".js", opt, genie_opt)


                    ' Show logfile contents
                    If Not force_exit Then Shell("Notepad " & logfilename, AppWinStyle.NormalFocus, False)
                    ' Sections is enabled only here, because m_2D_elements is filled only after a
                    ' successful parse.
                    btnSections.Enabled = True
                    ' restore cursor
                    Cursor = Cursors.Default
                    Exit Sub

                Else
                    ' restore cursor
                    Cursor = Cursors.Default
                    ' Show model file contents
                    If Not force_exit Then Shell("Notepad " & txtStaadModelFile.Text, AppWinStyle.NormalFocus, False)
                    ' Show message
                    MsgBox("Parsing failed in line " & (staadmodel.Parser.InputLinesProcessed + 1).ToString, MsgBoxStyle.Exclamation)
                    ' The .js script is written in both branches, so a failed parse still produces
                    ' one.
                    staadmodel.WriteGenieFile(model_file.DirectoryName & "\" & Path.GetFileNameWithoutExtension(model_file.Name) & ".js", opt, genie_opt)


                End If
            Finally
                ' The cursor is restored also when the conversion throws.
                Cursor = Cursors.Default
            End Try

        Else
            MsgBox("File " & txtStaadModelFile.Text & " not found!", MsgBoxStyle.Exclamation)
        End If
    End Sub

    Private Sub txtStaadModelFile_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles txtStaadModelFile.MouseDoubleClick

        If Len(txtStaadModelFile.Text.Trim) > 0 Then
            Dim model_file As New System.IO.FileInfo(txtStaadModelFile.Text.Trim)
            If model_file.Exists Then
                Shell("Notepad " & model_file.FullName, AppWinStyle.NormalFocus, False)
            Else
                MsgBox("Not a valid file name.", MsgBoxStyle.Exclamation)
            End If
        End If

    End Sub

    Private Sub txtStaadModelFile_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles txtStaadModelFile.MouseMove
        If Len(txtStaadModelFile.Text.Trim) > 0 Then
            If File.Exists(txtStaadModelFile.Text.Trim) Then
                txtStaadModelFile.Cursor = Cursors.Hand
            Else
                txtStaadModelFile.Cursor = Cursors.Default
            End If
        Else
            txtStaadModelFile.Cursor = Cursors.Default
        End If
    End Sub

    Private Sub btnSections_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSections.Click
        Dim fSections As New SectionManagerStaad.frmSectionManager()
        fSections.LoadAndShow(Me, m_2D_elements)
    End Sub
End Class
