<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class login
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
        Me.Labelsignininfo = New System.Windows.Forms.Label
        Me.Labelusername = New System.Windows.Forms.Label
        Me.TextBoxusername = New System.Windows.Forms.TextBox
        Me.Labelpassword = New System.Windows.Forms.Label
        Me.TextBoxpassword = New System.Windows.Forms.TextBox
        Me.CheckBoxremember = New System.Windows.Forms.CheckBox
        Me.Buttonsignin = New System.Windows.Forms.Button
        Me.Buttoncancel = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'Labelsignininfo
        '
        Me.Labelsignininfo.AutoSize = True
        Me.Labelsignininfo.Location = New System.Drawing.Point(12, 12)
        Me.Labelsignininfo.Name = "Labelsignininfo"
        Me.Labelsignininfo.TabIndex = 0
        Me.Labelsignininfo.Text = "Sign in to Evdeza"
        '
        'Labelusername
        '
        Me.Labelusername.AutoSize = True
        Me.Labelusername.Location = New System.Drawing.Point(12, 40)
        Me.Labelusername.Name = "Labelusername"
        Me.Labelusername.TabIndex = 1
        Me.Labelusername.Text = "User Name"
        '
        'TextBoxusername
        '
        Me.TextBoxusername.Location = New System.Drawing.Point(100, 37)
        Me.TextBoxusername.Name = "TextBoxusername"
        Me.TextBoxusername.Size = New System.Drawing.Size(180, 20)
        Me.TextBoxusername.TabIndex = 2
        '
        'Labelpassword
        '
        Me.Labelpassword.AutoSize = True
        Me.Labelpassword.Location = New System.Drawing.Point(12, 68)
        Me.Labelpassword.Name = "Labelpassword"
        Me.Labelpassword.TabIndex = 3
        Me.Labelpassword.Text = "Password"
        '
        'TextBoxpassword
        '
        Me.TextBoxpassword.UseSystemPasswordChar = True
        Me.TextBoxpassword.Location = New System.Drawing.Point(100, 65)
        Me.TextBoxpassword.Name = "TextBoxpassword"
        Me.TextBoxpassword.Size = New System.Drawing.Size(180, 20)
        Me.TextBoxpassword.TabIndex = 4
        '
        'CheckBoxremember
        '
        Me.CheckBoxremember.AutoSize = True
        Me.CheckBoxremember.Location = New System.Drawing.Point(100, 93)
        Me.CheckBoxremember.Name = "CheckBoxremember"
        Me.CheckBoxremember.TabIndex = 5
        Me.CheckBoxremember.Text = "Remember me"
        '
        'Buttonsignin
        '
        Me.Buttonsignin.Location = New System.Drawing.Point(124, 122)
        Me.Buttonsignin.UseVisualStyleBackColor = True
        Me.Buttonsignin.Name = "Buttonsignin"
        Me.Buttonsignin.Size = New System.Drawing.Size(75, 24)
        Me.Buttonsignin.TabIndex = 6
        Me.Buttonsignin.Text = "Sign In"
        '
        'Buttoncancel
        '
        Me.Buttoncancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Buttoncancel.Location = New System.Drawing.Point(205, 122)
        Me.Buttoncancel.UseVisualStyleBackColor = True
        Me.Buttoncancel.Name = "Buttoncancel"
        Me.Buttoncancel.Size = New System.Drawing.Size(75, 24)
        Me.Buttoncancel.TabIndex = 7
        Me.Buttoncancel.Text = "Cancel"
        '
        'login
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AcceptButton = Me.Buttonsignin
        Me.CancelButton = Me.Buttoncancel
        Me.ClientSize = New System.Drawing.Size(292, 158)
        Me.Controls.Add(Me.Labelsignininfo)
        Me.Controls.Add(Me.Labelusername)
        Me.Controls.Add(Me.TextBoxusername)
        Me.Controls.Add(Me.Labelpassword)
        Me.Controls.Add(Me.TextBoxpassword)
        Me.Controls.Add(Me.CheckBoxremember)
        Me.Controls.Add(Me.Buttonsignin)
        Me.Controls.Add(Me.Buttoncancel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "login"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Sign In"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Labelsignininfo As System.Windows.Forms.Label
    Friend WithEvents Labelusername As System.Windows.Forms.Label
    Friend WithEvents TextBoxusername As System.Windows.Forms.TextBox
    Friend WithEvents Labelpassword As System.Windows.Forms.Label
    Friend WithEvents TextBoxpassword As System.Windows.Forms.TextBox
    Friend WithEvents CheckBoxremember As System.Windows.Forms.CheckBox
    Friend WithEvents Buttonsignin As System.Windows.Forms.Button
    Friend WithEvents Buttoncancel As System.Windows.Forms.Button
End Class
