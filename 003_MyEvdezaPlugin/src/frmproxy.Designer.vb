<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmproxy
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
        Me.Labelproxy = New System.Windows.Forms.Label
        Me.Labelserver = New System.Windows.Forms.Label
        Me.TextBoxserver = New System.Windows.Forms.TextBox
        Me.Labelport = New System.Windows.Forms.Label
        Me.TextBoxport = New System.Windows.Forms.TextBox
        Me.Labelauth = New System.Windows.Forms.Label
        Me.Labelusername = New System.Windows.Forms.Label
        Me.TextBoxusername = New System.Windows.Forms.TextBox
        Me.Labelpassword = New System.Windows.Forms.Label
        Me.TextBoxpassword = New System.Windows.Forms.TextBox
        Me.Buttonok = New System.Windows.Forms.Button
        Me.Buttoncancel = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'Labelproxy
        '
        Me.Labelproxy.AutoSize = True
        Me.Labelproxy.Location = New System.Drawing.Point(12, 12)
        Me.Labelproxy.Name = "Labelproxy"
        Me.Labelproxy.TabIndex = 0
        Me.Labelproxy.Text = "Proxy"
        '
        'Labelserver
        '
        Me.Labelserver.AutoSize = True
        Me.Labelserver.Location = New System.Drawing.Point(12, 40)
        Me.Labelserver.Name = "Labelserver"
        Me.Labelserver.TabIndex = 1
        Me.Labelserver.Text = "Server"
        '
        'TextBoxserver
        '
        Me.TextBoxserver.Location = New System.Drawing.Point(100, 37)
        Me.TextBoxserver.Name = "TextBoxserver"
        Me.TextBoxserver.Size = New System.Drawing.Size(180, 20)
        Me.TextBoxserver.TabIndex = 2
        '
        'Labelport
        '
        Me.Labelport.AutoSize = True
        Me.Labelport.Location = New System.Drawing.Point(12, 68)
        Me.Labelport.Name = "Labelport"
        Me.Labelport.TabIndex = 3
        Me.Labelport.Text = "Port"
        '
        'TextBoxport
        '
        Me.TextBoxport.Location = New System.Drawing.Point(100, 65)
        Me.TextBoxport.Name = "TextBoxport"
        Me.TextBoxport.Size = New System.Drawing.Size(60, 20)
        Me.TextBoxport.TabIndex = 4
        '
        'Labelauth
        '
        Me.Labelauth.AutoSize = True
        Me.Labelauth.Location = New System.Drawing.Point(12, 96)
        Me.Labelauth.Name = "Labelauth"
        Me.Labelauth.TabIndex = 5
        Me.Labelauth.Text = "Authentication"
        '
        'Labelusername
        '
        Me.Labelusername.AutoSize = True
        Me.Labelusername.Location = New System.Drawing.Point(12, 124)
        Me.Labelusername.Name = "Labelusername"
        Me.Labelusername.TabIndex = 6
        Me.Labelusername.Text = "User Name"
        '
        'TextBoxusername
        '
        Me.TextBoxusername.Location = New System.Drawing.Point(100, 121)
        Me.TextBoxusername.Name = "TextBoxusername"
        Me.TextBoxusername.Size = New System.Drawing.Size(180, 20)
        Me.TextBoxusername.TabIndex = 7
        '
        'Labelpassword
        '
        Me.Labelpassword.AutoSize = True
        Me.Labelpassword.Location = New System.Drawing.Point(12, 152)
        Me.Labelpassword.Name = "Labelpassword"
        Me.Labelpassword.TabIndex = 8
        Me.Labelpassword.Text = "Password"
        '
        'TextBoxpassword
        '
        Me.TextBoxpassword.UseSystemPasswordChar = True
        Me.TextBoxpassword.Location = New System.Drawing.Point(100, 149)
        Me.TextBoxpassword.Name = "TextBoxpassword"
        Me.TextBoxpassword.Size = New System.Drawing.Size(180, 20)
        Me.TextBoxpassword.TabIndex = 9
        '
        'Buttonok
        '
        Me.Buttonok.Location = New System.Drawing.Point(124, 182)
        Me.Buttonok.UseVisualStyleBackColor = True
        Me.Buttonok.Name = "Buttonok"
        Me.Buttonok.Size = New System.Drawing.Size(75, 24)
        Me.Buttonok.TabIndex = 10
        Me.Buttonok.Text = "OK"
        '
        'Buttoncancel
        '
        Me.Buttoncancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Buttoncancel.Location = New System.Drawing.Point(205, 182)
        Me.Buttoncancel.UseVisualStyleBackColor = True
        Me.Buttoncancel.Name = "Buttoncancel"
        Me.Buttoncancel.Size = New System.Drawing.Size(75, 24)
        Me.Buttoncancel.TabIndex = 11
        Me.Buttoncancel.Text = "Cancel"
        '
        'frmproxy
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AcceptButton = Me.Buttonok
        Me.CancelButton = Me.Buttoncancel
        Me.ClientSize = New System.Drawing.Size(292, 218)
        Me.Controls.Add(Me.Labelproxy)
        Me.Controls.Add(Me.Labelserver)
        Me.Controls.Add(Me.TextBoxserver)
        Me.Controls.Add(Me.Labelport)
        Me.Controls.Add(Me.TextBoxport)
        Me.Controls.Add(Me.Labelauth)
        Me.Controls.Add(Me.Labelusername)
        Me.Controls.Add(Me.TextBoxusername)
        Me.Controls.Add(Me.Labelpassword)
        Me.Controls.Add(Me.TextBoxpassword)
        Me.Controls.Add(Me.Buttonok)
        Me.Controls.Add(Me.Buttoncancel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmproxy"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Proxy Settings"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Labelproxy As System.Windows.Forms.Label
    Friend WithEvents Labelserver As System.Windows.Forms.Label
    Friend WithEvents TextBoxserver As System.Windows.Forms.TextBox
    Friend WithEvents Labelport As System.Windows.Forms.Label
    Friend WithEvents TextBoxport As System.Windows.Forms.TextBox
    Friend WithEvents Labelauth As System.Windows.Forms.Label
    Friend WithEvents Labelusername As System.Windows.Forms.Label
    Friend WithEvents TextBoxusername As System.Windows.Forms.TextBox
    Friend WithEvents Labelpassword As System.Windows.Forms.Label
    Friend WithEvents TextBoxpassword As System.Windows.Forms.TextBox
    Friend WithEvents Buttonok As System.Windows.Forms.Button
    Friend WithEvents Buttoncancel As System.Windows.Forms.Button
End Class
