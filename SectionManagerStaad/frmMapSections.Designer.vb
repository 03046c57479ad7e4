<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMapSections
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMapSections))
        Me.rtInfo = New System.Windows.Forms.RichTextBox
        Me.lvwModelDetails = New System.Windows.Forms.ListView
        Me.SuspendLayout()
        '
        'rtInfo
        '
        Me.rtInfo.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.rtInfo.Location = New System.Drawing.Point(12, 245)
        Me.rtInfo.Name = "rtInfo"
        Me.rtInfo.Size = New System.Drawing.Size(896, 222)
        Me.rtInfo.TabIndex = 14
        Me.rtInfo.Text = ""
        '
        'lvwModelDetails
        '
        Me.lvwModelDetails.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.lvwModelDetails.Location = New System.Drawing.Point(12, 12)
        Me.lvwModelDetails.Name = "lvwModelDetails"
        Me.lvwModelDetails.Size = New System.Drawing.Size(896, 227)
        Me.lvwModelDetails.TabIndex = 15
        Me.lvwModelDetails.UseCompatibleStateImageBehavior = False
        '
        'frmMapSections
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(920, 479)
        Me.Controls.Add(Me.lvwModelDetails)
        Me.Controls.Add(Me.rtInfo)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmMapSections"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "frmModelDetails"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents rtInfo As System.Windows.Forms.RichTextBox
    Friend WithEvents lvwModelDetails As System.Windows.Forms.ListView
End Class
