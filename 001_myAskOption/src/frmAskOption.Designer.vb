<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmAskOption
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
        Me.cmdOk = New System.Windows.Forms.Button
        Me.lblPrompt = New System.Windows.Forms.Label
        Me.Option0 = New System.Windows.Forms.RadioButton
        Me.Label0 = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'cmdOk
        '
        Me.cmdOk.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdOk.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdOk.Location = New System.Drawing.Point(154, 33)
        Me.cmdOk.Name = "cmdOk"
        Me.cmdOk.Size = New System.Drawing.Size(75, 23)
        Me.cmdOk.TabIndex = 0
        Me.cmdOk.TabStop = False
        Me.cmdOk.Text = "Ok"
        Me.cmdOk.UseVisualStyleBackColor = True
        '
        'lblPrompt
        '
        Me.lblPrompt.AutoSize = True
        Me.lblPrompt.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.lblPrompt.Location = New System.Drawing.Point(3, 3)
        Me.lblPrompt.Name = "lblPrompt"
        Me.lblPrompt.Size = New System.Drawing.Size(228, 13)
        Me.lblPrompt.TabIndex = 1
        Me.lblPrompt.Text = "Please select from one of the following options:"
        '
        'Option0
        '
        Me.Option0.CheckAlign = System.Drawing.ContentAlignment.TopLeft
        Me.Option0.Checked = True
        Me.Option0.Location = New System.Drawing.Point(3, 16)
        Me.Option0.Name = "Option0"
        Me.Option0.Size = New System.Drawing.Size(16, 17)
        Me.Option0.TabIndex = 2
        Me.Option0.TabStop = True
        Me.Option0.Text = " "
        Me.Option0.UseVisualStyleBackColor = True
        '
        'Label0
        '
        Me.Label0.AutoSize = True
        Me.Label0.Location = New System.Drawing.Point(20, 18)
        Me.Label0.Name = "Label0"
        Me.Label0.Size = New System.Drawing.Size(51, 13)
        Me.Label0.TabIndex = 3
        Me.Label0.Text = "Answer 1"
        '
        'frmAskOption
        '
        Me.AcceptButton = Me.cmdOk
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdOk
        Me.ClientSize = New System.Drawing.Size(230, 58)
        Me.Controls.Add(Me.Option0)
        Me.Controls.Add(Me.lblPrompt)
        Me.Controls.Add(Me.cmdOk)
        Me.Controls.Add(Me.Label0)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmAskOption"
        Me.Padding = New System.Windows.Forms.Padding(3)
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "Select Option"
        Me.TopMost = True
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents cmdOk As System.Windows.Forms.Button
    Friend WithEvents lblPrompt As System.Windows.Forms.Label
    Friend WithEvents Option0 As System.Windows.Forms.RadioButton
    Friend WithEvents Label0 As System.Windows.Forms.Label
End Class
