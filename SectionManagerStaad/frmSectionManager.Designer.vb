<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSectionManager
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmSectionManager))
        Me.lvwDBNames = New System.Windows.Forms.ListView()
        Me.ToolTips = New System.Windows.Forms.ToolTip(Me.components)
        Me.btnDBLocation = New System.Windows.Forms.Button()
        Me.btnProcessSections = New System.Windows.Forms.Button()
        Me.txtDBLocation = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.rtInfo = New System.Windows.Forms.RichTextBox()
        Me.lblDBInfo = New System.Windows.Forms.Label()
        Me.lvwItemNames = New System.Windows.Forms.ListView()
        Me.lvwItemDetails = New System.Windows.Forms.ListView()
        Me.lblItemDetails = New System.Windows.Forms.Label()
        Me.lvwTableNames = New System.Windows.Forms.ListView()
        Me.lblTableNames = New System.Windows.Forms.Label()
        Me.lblTableItems = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'lvwDBNames
        '
        Me.lvwDBNames.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.lvwDBNames.Location = New System.Drawing.Point(49, 77)
        Me.lvwDBNames.Name = "lvwDBNames"
        Me.lvwDBNames.Size = New System.Drawing.Size(326, 309)
        Me.lvwDBNames.TabIndex = 9
        Me.lvwDBNames.UseCompatibleStateImageBehavior = False
        '
        'btnDBLocation
        '
        Me.btnDBLocation.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnDBLocation.Location = New System.Drawing.Point(980, 23)
        Me.btnDBLocation.Name = "btnDBLocation"
        Me.btnDBLocation.Size = New System.Drawing.Size(24, 21)
        Me.btnDBLocation.TabIndex = 7
        Me.btnDBLocation.Text = "..."
        Me.ToolTips.SetToolTip(Me.btnDBLocation, "Locate folder where Access database (mdb) files are stored")
        Me.btnDBLocation.UseVisualStyleBackColor = True
        '
        'btnProcessSections
        '
        Me.btnProcessSections.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnProcessSections.Location = New System.Drawing.Point(980, 77)
        Me.btnProcessSections.Name = "btnProcessSections"
        Me.btnProcessSections.Size = New System.Drawing.Size(86, 43)
        Me.btnProcessSections.TabIndex = 22
        Me.btnProcessSections.Text = "Process sections"
        Me.ToolTips.SetToolTip(Me.btnProcessSections, "Map model sections to section database items")
        Me.btnProcessSections.UseVisualStyleBackColor = True
        '
        'txtDBLocation
        '
        Me.txtDBLocation.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtDBLocation.Location = New System.Drawing.Point(148, 23)
        Me.txtDBLocation.Name = "txtDBLocation"
        Me.txtDBLocation.Size = New System.Drawing.Size(826, 20)
        Me.txtDBLocation.TabIndex = 6
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(46, 26)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(96, 13)
        Me.Label1.TabIndex = 5
        Me.Label1.Text = "Database location:"
        '
        'rtInfo
        '
        Me.rtInfo.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.rtInfo.Location = New System.Drawing.Point(49, 392)
        Me.rtInfo.Name = "rtInfo"
        Me.rtInfo.Size = New System.Drawing.Size(925, 117)
        Me.rtInfo.TabIndex = 13
        Me.rtInfo.Text = ""
        '
        'lblDBInfo
        '
        Me.lblDBInfo.AutoSize = True
        Me.lblDBInfo.Location = New System.Drawing.Point(46, 61)
        Me.lblDBInfo.Name = "lblDBInfo"
        Me.lblDBInfo.Size = New System.Drawing.Size(76, 13)
        Me.lblDBInfo.TabIndex = 14
        Me.lblDBInfo.Text = "Databases (0):"
        '
        'lvwItemNames
        '
        Me.lvwItemNames.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lvwItemNames.Location = New System.Drawing.Point(493, 77)
        Me.lvwItemNames.Name = "lvwItemNames"
        Me.lvwItemNames.Size = New System.Drawing.Size(106, 309)
        Me.lvwItemNames.TabIndex = 15
        Me.lvwItemNames.UseCompatibleStateImageBehavior = False
        '
        'lvwItemDetails
        '
        Me.lvwItemDetails.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lvwItemDetails.Location = New System.Drawing.Point(605, 77)
        Me.lvwItemDetails.Name = "lvwItemDetails"
        Me.lvwItemDetails.Size = New System.Drawing.Size(369, 309)
        Me.lvwItemDetails.TabIndex = 17
        Me.lvwItemDetails.UseCompatibleStateImageBehavior = False
        '
        'lblItemDetails
        '
        Me.lblItemDetails.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblItemDetails.AutoSize = True
        Me.lblItemDetails.Location = New System.Drawing.Point(602, 61)
        Me.lblItemDetails.Name = "lblItemDetails"
        Me.lblItemDetails.Size = New System.Drawing.Size(78, 13)
        Me.lblItemDetails.TabIndex = 18
        Me.lblItemDetails.Text = "Item details (0):"
        '
        'lvwTableNames
        '
        Me.lvwTableNames.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lvwTableNames.Location = New System.Drawing.Point(381, 77)
        Me.lvwTableNames.Name = "lvwTableNames"
        Me.lvwTableNames.Size = New System.Drawing.Size(106, 309)
        Me.lvwTableNames.TabIndex = 19
        Me.lvwTableNames.UseCompatibleStateImageBehavior = False
        '
        'lblTableNames
        '
        Me.lblTableNames.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblTableNames.AutoSize = True
        Me.lblTableNames.Location = New System.Drawing.Point(378, 61)
        Me.lblTableNames.Name = "lblTableNames"
        Me.lblTableNames.Size = New System.Drawing.Size(57, 13)
        Me.lblTableNames.TabIndex = 20
        Me.lblTableNames.Text = "Tables (0):"
        '
        'lblTableItems
        '
        Me.lblTableItems.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblTableItems.AutoSize = True
        Me.lblTableItems.Location = New System.Drawing.Point(490, 61)
        Me.lblTableItems.Name = "lblTableItems"
        Me.lblTableItems.Size = New System.Drawing.Size(47, 13)
        Me.lblTableItems.TabIndex = 21
        Me.lblTableItems.Text = "Items(0):"
        '
        'frmSectionManager
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1078, 521)
        Me.Controls.Add(Me.btnProcessSections)
        Me.Controls.Add(Me.lblTableItems)
        Me.Controls.Add(Me.lblTableNames)
        Me.Controls.Add(Me.lvwTableNames)
        Me.Controls.Add(Me.lblItemDetails)
        Me.Controls.Add(Me.lvwItemDetails)
        Me.Controls.Add(Me.lvwItemNames)
        Me.Controls.Add(Me.lblDBInfo)
        Me.Controls.Add(Me.rtInfo)
        Me.Controls.Add(Me.lvwDBNames)
        Me.Controls.Add(Me.btnDBLocation)
        Me.Controls.Add(Me.txtDBLocation)
        Me.Controls.Add(Me.Label1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmSectionManager"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Staad2Sesam Section DB Manager"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lvwDBNames As System.Windows.Forms.ListView
    Friend WithEvents ToolTips As System.Windows.Forms.ToolTip
    Friend WithEvents btnDBLocation As System.Windows.Forms.Button
    Friend WithEvents txtDBLocation As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents rtInfo As System.Windows.Forms.RichTextBox
    Friend WithEvents lblDBInfo As System.Windows.Forms.Label
    Friend WithEvents lvwItemNames As System.Windows.Forms.ListView
    Friend WithEvents lvwItemDetails As System.Windows.Forms.ListView
    Friend WithEvents lblItemDetails As System.Windows.Forms.Label
    Friend WithEvents lvwTableNames As System.Windows.Forms.ListView
    Friend WithEvents lblTableNames As System.Windows.Forms.Label
    Friend WithEvents lblTableItems As System.Windows.Forms.Label
    Friend WithEvents btnProcessSections As System.Windows.Forms.Button
End Class
