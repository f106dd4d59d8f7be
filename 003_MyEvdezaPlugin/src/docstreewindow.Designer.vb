<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class docstreewindow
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
        Me.Labelhead = New System.Windows.Forms.Label
        Me.TreeView1 = New System.Windows.Forms.TreeView
        Me.Labeldest = New System.Windows.Forms.Label
        Me.labelfilename = New System.Windows.Forms.Label
        Me.TextBox1 = New System.Windows.Forms.TextBox
        Me.Button1 = New System.Windows.Forms.Button
        Me.Button2 = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'Labelhead
        '
        Me.Labelhead.AutoSize = True
        Me.Labelhead.Location = New System.Drawing.Point(12, 12)
        Me.Labelhead.Name = "Labelhead"
        Me.Labelhead.TabIndex = 0
        Me.Labelhead.Text = "Evdeza Documents"
        '
        'TreeView1
        '
        Me.TreeView1.Location = New System.Drawing.Point(12, 32)
        Me.TreeView1.Name = "TreeView1"
        Me.TreeView1.Size = New System.Drawing.Size(360, 260)
        Me.TreeView1.TabIndex = 1
        '
        'Labeldest
        '
        Me.Labeldest.AutoSize = True
        Me.Labeldest.Location = New System.Drawing.Point(12, 300)
        Me.Labeldest.Name = "Labeldest"
        Me.Labeldest.TabIndex = 2
        Me.Labeldest.Text = "Select the destination folder"
        Me.Labeldest.Visible = False
        '
        'labelfilename
        '
        Me.labelfilename.AutoSize = True
        Me.labelfilename.Location = New System.Drawing.Point(12, 324)
        Me.labelfilename.Name = "labelfilename"
        Me.labelfilename.TabIndex = 3
        Me.labelfilename.Text = "File Name"
        Me.labelfilename.Visible = False
        '
        'TextBox1
        '
        Me.TextBox1.Location = New System.Drawing.Point(100, 321)
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.Size = New System.Drawing.Size(272, 20)
        Me.TextBox1.TabIndex = 4
        Me.TextBox1.Visible = False
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(216, 352)
        Me.Button1.UseVisualStyleBackColor = True
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(75, 24)
        Me.Button1.TabIndex = 5
        Me.Button1.Text = "Open"
        Me.Button1.Enabled = False
        '
        'Button2
        '
        Me.Button2.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Button2.Location = New System.Drawing.Point(297, 352)
        Me.Button2.UseVisualStyleBackColor = True
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(75, 24)
        Me.Button2.TabIndex = 6
        Me.Button2.Text = "Close"
        '
        'docstreewindow
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AcceptButton = Me.Button1
        Me.CancelButton = Me.Button2
        Me.ClientSize = New System.Drawing.Size(384, 388)
        Me.Controls.Add(Me.Labelhead)
        Me.Controls.Add(Me.TreeView1)
        Me.Controls.Add(Me.Labeldest)
        Me.Controls.Add(Me.labelfilename)
        Me.Controls.Add(Me.TextBox1)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.Button2)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "docstreewindow"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Evdeza Documents"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Labelhead As System.Windows.Forms.Label
    Friend WithEvents TreeView1 As System.Windows.Forms.TreeView
    Friend WithEvents Labeldest As System.Windows.Forms.Label
    Friend WithEvents labelfilename As System.Windows.Forms.Label
    Friend WithEvents TextBox1 As System.Windows.Forms.TextBox
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents Button2 As System.Windows.Forms.Button
End Class
