<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMain
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMain))
        Me.Label1 = New System.Windows.Forms.Label()
        Me.txtStaadModelFile = New System.Windows.Forms.TextBox()
        Me.btnStaadModelFile = New System.Windows.Forms.Button()
        Me.ToolTips = New System.Windows.Forms.ToolTip(Me.components)
        Me.btnParse = New System.Windows.Forms.Button()
        Me.rtModelSummary = New System.Windows.Forms.RichTextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.txtGenieTolerance = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.chkUseTolerantModelling = New System.Windows.Forms.CheckBox()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.chkRotateZUp = New System.Windows.Forms.CheckBox()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.chkIncludeSummaryDetails = New System.Windows.Forms.CheckBox()
        Me.chkIncludePMember = New System.Windows.Forms.CheckBox()
        Me.btnSections = New System.Windows.Forms.Button()
        Me.VersionLabel = New System.Windows.Forms.Label()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(17, 26)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(93, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "STAAD model file:"
        '
        'txtStaadModelFile
        '
        Me.txtStaadModelFile.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtStaadModelFile.Location = New System.Drawing.Point(116, 22)
        Me.txtStaadModelFile.Name = "txtStaadModelFile"
        Me.txtStaadModelFile.Size = New System.Drawing.Size(488, 20)
        Me.txtStaadModelFile.TabIndex = 1
        '
        'btnStaadModelFile
        '
        Me.btnStaadModelFile.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnStaadModelFile.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnStaadModelFile.Location = New System.Drawing.Point(610, 22)
        Me.btnStaadModelFile.Name = "btnStaadModelFile"
        Me.btnStaadModelFile.Size = New System.Drawing.Size(27, 20)
        Me.btnStaadModelFile.TabIndex = 2
        Me.btnStaadModelFile.Text = "..."
        Me.btnStaadModelFile.TextAlign = System.Drawing.ContentAlignment.TopCenter
        Me.ToolTips.SetToolTip(Me.btnStaadModelFile, "Specify Staad model file to be converted")
        Me.btnStaadModelFile.UseVisualStyleBackColor = True
        '
        'btnParse
        '
        Me.btnParse.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnParse.Location = New System.Drawing.Point(572, 69)
        Me.btnParse.Name = "btnParse"
        Me.btnParse.Size = New System.Drawing.Size(65, 32)
        Me.btnParse.TabIndex = 3
        Me.btnParse.Text = "&Convert"
        Me.btnParse.UseVisualStyleBackColor = True
        '
        'rtModelSummary
        '
        Me.rtModelSummary.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.rtModelSummary.Location = New System.Drawing.Point(18, 168)
        Me.rtModelSummary.Name = "rtModelSummary"
        Me.rtModelSummary.Size = New System.Drawing.Size(619, 320)
        Me.rtModelSummary.TabIndex = 4
        Me.rtModelSummary.Text = ""
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(17, 152)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(83, 13)
        Me.Label2.TabIndex = 0
        Me.Label2.Text = "Model summary:"
        '
        'txtGenieTolerance
        '
        Me.txtGenieTolerance.Location = New System.Drawing.Point(128, 20)
        Me.txtGenieTolerance.Name = "txtGenieTolerance"
        Me.txtGenieTolerance.Size = New System.Drawing.Size(55, 20)
        Me.txtGenieTolerance.TabIndex = 6
        Me.txtGenieTolerance.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(14, 23)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(108, 13)
        Me.Label3.TabIndex = 5
        Me.Label3.Text = "Coordinate tolerance:"
        '
        'chkUseTolerantModelling
        '
        Me.chkUseTolerantModelling.AutoSize = True
        Me.chkUseTolerantModelling.Checked = True
        Me.chkUseTolerantModelling.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkUseTolerantModelling.Location = New System.Drawing.Point(50, 46)
        Me.chkUseTolerantModelling.Name = "chkUseTolerantModelling"
        Me.chkUseTolerantModelling.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.chkUseTolerantModelling.Size = New System.Drawing.Size(130, 17)
        Me.chkUseTolerantModelling.TabIndex = 7
        Me.chkUseTolerantModelling.Text = "Use tolerant modelling"
        Me.chkUseTolerantModelling.UseVisualStyleBackColor = True
        '
        'GroupBox1
        '
        Me.GroupBox1.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox1.Controls.Add(Me.chkRotateZUp)
        Me.GroupBox1.Controls.Add(Me.chkUseTolerantModelling)
        Me.GroupBox1.Controls.Add(Me.Label3)
        Me.GroupBox1.Controls.Add(Me.txtGenieTolerance)
        Me.GroupBox1.Location = New System.Drawing.Point(370, 61)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(195, 89)
        Me.GroupBox1.TabIndex = 8
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "GeniE Options"
        '
        'chkRotateZUp
        '
        Me.chkRotateZUp.AutoSize = True
        Me.chkRotateZUp.Checked = True
        Me.chkRotateZUp.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkRotateZUp.Location = New System.Drawing.Point(97, 66)
        Me.chkRotateZUp.Name = "chkRotateZUp"
        Me.chkRotateZUp.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.chkRotateZUp.Size = New System.Drawing.Size(83, 17)
        Me.chkRotateZUp.TabIndex = 8
        Me.chkRotateZUp.Text = "Rotate Z up"
        Me.chkRotateZUp.UseVisualStyleBackColor = True
        '
        'GroupBox2
        '
        Me.GroupBox2.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox2.Controls.Add(Me.chkIncludeSummaryDetails)
        Me.GroupBox2.Controls.Add(Me.chkIncludePMember)
        Me.GroupBox2.Location = New System.Drawing.Point(187, 61)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(177, 89)
        Me.GroupBox2.TabIndex = 9
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Converter Options"
        '
        'chkIncludeSummaryDetails
        '
        Me.chkIncludeSummaryDetails.AutoSize = True
        Me.chkIncludeSummaryDetails.Location = New System.Drawing.Point(23, 46)
        Me.chkIncludeSummaryDetails.Name = "chkIncludeSummaryDetails"
        Me.chkIncludeSummaryDetails.Size = New System.Drawing.Size(138, 17)
        Me.chkIncludeSummaryDetails.TabIndex = 1
        Me.chkIncludeSummaryDetails.Text = "Include summary details"
        Me.chkIncludeSummaryDetails.UseVisualStyleBackColor = True
        '
        'chkIncludePMember
        '
        Me.chkIncludePMember.AutoSize = True
        Me.chkIncludePMember.Location = New System.Drawing.Point(23, 23)
        Me.chkIncludePMember.Name = "chkIncludePMember"
        Me.chkIncludePMember.Size = New System.Drawing.Size(118, 17)
        Me.chkIncludePMember.TabIndex = 0
        Me.chkIncludePMember.Text = "Include PMEMBER"
        Me.chkIncludePMember.UseVisualStyleBackColor = True
        '
        'btnSections
        '
        Me.btnSections.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnSections.Location = New System.Drawing.Point(571, 112)
        Me.btnSections.Name = "btnSections"
        Me.btnSections.Size = New System.Drawing.Size(65, 32)
        Me.btnSections.TabIndex = 10
        Me.btnSections.Text = "&Sections"
        Me.btnSections.UseVisualStyleBackColor = True
        '
        'VersionLabel
        '
        Me.VersionLabel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.VersionLabel.AutoSize = True
        Me.VersionLabel.Location = New System.Drawing.Point(597, 495)
        Me.VersionLabel.Name = "VersionLabel"
        Me.VersionLabel.Size = New System.Drawing.Size(39, 13)
        Me.VersionLabel.TabIndex = 11
        Me.VersionLabel.Text = "Label4"
        '
        'frmMain
        '
        Me.AcceptButton = Me.btnParse
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(659, 514)
        Me.Controls.Add(Me.VersionLabel)
        Me.Controls.Add(Me.btnSections)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.rtModelSummary)
        Me.Controls.Add(Me.btnParse)
        Me.Controls.Add(Me.btnStaadModelFile)
        Me.Controls.Add(Me.txtStaadModelFile)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximumSize = New System.Drawing.Size(10000, 10000)
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(550, 473)
        Me.Name = "frmMain"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Form1"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtStaadModelFile As System.Windows.Forms.TextBox
    Friend WithEvents btnStaadModelFile As System.Windows.Forms.Button
    Friend WithEvents ToolTips As System.Windows.Forms.ToolTip
    Friend WithEvents btnParse As System.Windows.Forms.Button
    Friend WithEvents rtModelSummary As System.Windows.Forms.RichTextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtGenieTolerance As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents chkUseTolerantModelling As System.Windows.Forms.CheckBox
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents chkIncludePMember As System.Windows.Forms.CheckBox
    Friend WithEvents chkRotateZUp As System.Windows.Forms.CheckBox
    Friend WithEvents btnSections As System.Windows.Forms.Button
    Friend WithEvents chkIncludeSummaryDetails As System.Windows.Forms.CheckBox
    Friend WithEvents VersionLabel As System.Windows.Forms.Label
End Class
