<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class sharedocumentconflict
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.Label1 = New System.Windows.Forms.Label
        Me.Buttonmerge = New System.Windows.Forms.Button
        Me.Buttonoverwrite = New System.Windows.Forms.Button
        Me.Buttoncancel = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(12, 12)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(316, 56)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "This document has been changed on Evdeza since you opened it. Do you want to merge or overwrite it?"
        '
        'Buttonmerge
        '
        Me.Buttonmerge.Location = New System.Drawing.Point(92, 80)
        Me.Buttonmerge.UseVisualStyleBackColor = True
        Me.Buttonmerge.Name = "Buttonmerge"
        Me.Buttonmerge.Size = New System.Drawing.Size(75, 24)
        Me.Buttonmerge.TabIndex = 1
        Me.Buttonmerge.Text = "Merge"
        '
        'Buttonoverwrite
        '
        Me.Buttonoverwrite.Location = New System.Drawing.Point(173, 80)
        Me.Buttonoverwrite.UseVisualStyleBackColor = True
        Me.Buttonoverwrite.Name = "Buttonoverwrite"
        Me.Buttonoverwrite.Size = New System.Drawing.Size(75, 24)
        Me.Buttonoverwrite.TabIndex = 2
        Me.Buttonoverwrite.Text = "Overwrite"
        '
        'Buttoncancel
        '
        Me.Buttoncancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Buttoncancel.Location = New System.Drawing.Point(254, 80)
        Me.Buttoncancel.UseVisualStyleBackColor = True
        Me.Buttoncancel.Name = "Buttoncancel"
        Me.Buttoncancel.Size = New System.Drawing.Size(75, 24)
        Me.Buttoncancel.TabIndex = 3
        Me.Buttoncancel.Text = "Cancel"
        '
        'sharedocumentconflict
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Buttoncancel
        Me.ClientSize = New System.Drawing.Size(340, 116)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.Buttonmerge)
        Me.Controls.Add(Me.Buttonoverwrite)
        Me.Controls.Add(Me.Buttoncancel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "sharedocumentconflict"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Evdeza"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Buttonmerge As System.Windows.Forms.Button
    Friend WithEvents Buttonoverwrite As System.Windows.Forms.Button
    Friend WithEvents Buttoncancel As System.Windows.Forms.Button
End Class
