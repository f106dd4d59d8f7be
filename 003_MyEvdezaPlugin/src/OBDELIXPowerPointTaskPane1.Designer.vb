<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class OBDELIXPowerPointTaskPane1
    Inherits ObroVik.PP.OBDELIXPowerPointTaskPane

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
        Me.components = New System.ComponentModel.Container
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.Labellogout = New System.Windows.Forms.Label
        Me.Labelproxysettings = New System.Windows.Forms.Label
        Me.Panellogininfo = New System.Windows.Forms.Panel
        Me.Labelsignininfo = New System.Windows.Forms.Label
        Me.Labelusername = New System.Windows.Forms.Label
        Me.TextBoxusername = New System.Windows.Forms.TextBox
        Me.Labelpassword = New System.Windows.Forms.Label
        Me.TextBoxpassword = New System.Windows.Forms.TextBox
        Me.CheckBoxremember = New System.Windows.Forms.CheckBox
        Me.Buttonsignin = New System.Windows.Forms.Button
        Me.Panelworkbookinfo = New System.Windows.Forms.Panel
        Me.labelwbookinfo = New System.Windows.Forms.Label
        Me.Labelwbname = New System.Windows.Forms.Label
        Me.Labelwbnamevalue = New System.Windows.Forms.Label
        Me.Labelauthor = New System.Windows.Forms.Label
        Me.Labelauthorvalue = New System.Windows.Forms.Label
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.Panelshareinfo = New System.Windows.Forms.Panel
        Me.DataGridView1 = New System.Windows.Forms.DataGridView
        Me.Panelrecentdoc = New System.Windows.Forms.Panel
        Me.Labelrecentdoc = New System.Windows.Forms.Label
        Me.DataGridView2 = New System.Windows.Forms.DataGridView
        Me.Panelbigrecent = New System.Windows.Forms.Panel
        Me.Labelbigrecent = New System.Windows.Forms.Label
        Me.DataGridView3 = New System.Windows.Forms.DataGridView
        Me.ProgressBar1 = New System.Windows.Forms.ProgressBar
        Me.shareusericon = New System.Windows.Forms.DataGridViewImageColumn
        Me.shareuser = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.sharepermission = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.sharedeleteicon = New System.Windows.Forms.DataGridViewImageColumn
        Me.sharebookid = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.shareservicetype = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.recenticon = New System.Windows.Forms.DataGridViewImageColumn
        Me.recentname = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.recentdocid = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.recentservicetype = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.bigrecenticon = New System.Windows.Forms.DataGridViewImageColumn
        Me.bigrecentname = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.bigrecentdocid = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.bigrecentservicetype = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.Panellogininfo.SuspendLayout()
        Me.Panelworkbookinfo.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.Panelshareinfo.SuspendLayout()
        CType(Me.DataGridView1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panelrecentdoc.SuspendLayout()
        CType(Me.DataGridView2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panelbigrecent.SuspendLayout()
        CType(Me.DataGridView3, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Labellogout
        '
        Me.Labellogout.AutoSize = True
        Me.Labellogout.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Labellogout.ForeColor = System.Drawing.Color.Blue
        Me.Labellogout.Location = New System.Drawing.Point(230, 6)
        Me.Labellogout.Name = "Labellogout"
        Me.Labellogout.TabIndex = 0
        Me.Labellogout.Text = "Sign Out"
        Me.Labellogout.Visible = False
        '
        'Labelproxysettings
        '
        Me.Labelproxysettings.AutoSize = True
        Me.Labelproxysettings.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Labelproxysettings.ForeColor = System.Drawing.Color.Blue
        Me.Labelproxysettings.Location = New System.Drawing.Point(8, 6)
        Me.Labelproxysettings.Name = "Labelproxysettings"
        Me.Labelproxysettings.TabIndex = 1
        Me.Labelproxysettings.Text = "Proxy Settings"
        '
        'Panellogininfo
        '
        Me.Panellogininfo.Controls.Add(Me.Labelsignininfo)
        Me.Panellogininfo.Controls.Add(Me.Labelusername)
        Me.Panellogininfo.Controls.Add(Me.TextBoxusername)
        Me.Panellogininfo.Controls.Add(Me.Labelpassword)
        Me.Panellogininfo.Controls.Add(Me.TextBoxpassword)
        Me.Panellogininfo.Controls.Add(Me.CheckBoxremember)
        Me.Panellogininfo.Controls.Add(Me.Buttonsignin)
        Me.Panellogininfo.Location = New System.Drawing.Point(4, 28)
        Me.Panellogininfo.Name = "Panellogininfo"
        Me.Panellogininfo.Size = New System.Drawing.Size(280, 200)
        Me.Panellogininfo.TabIndex = 2
        '
        'Labelsignininfo
        '
        Me.Labelsignininfo.AutoSize = True
        Me.Labelsignininfo.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Labelsignininfo.Location = New System.Drawing.Point(8, 8)
        Me.Labelsignininfo.Name = "Labelsignininfo"
        Me.Labelsignininfo.TabIndex = 3
        Me.Labelsignininfo.Text = "Sign in to Evdeza"
        '
        'Labelusername
        '
        Me.Labelusername.AutoSize = True
        Me.Labelusername.Location = New System.Drawing.Point(8, 36)
        Me.Labelusername.Name = "Labelusername"
        Me.Labelusername.TabIndex = 4
        Me.Labelusername.Text = "User Name"
        '
        'TextBoxusername
        '
        Me.TextBoxusername.Location = New System.Drawing.Point(8, 54)
        Me.TextBoxusername.Name = "TextBoxusername"
        Me.TextBoxusername.Size = New System.Drawing.Size(260, 20)
        Me.TextBoxusername.TabIndex = 5
        '
        'Labelpassword
        '
        Me.Labelpassword.AutoSize = True
        Me.Labelpassword.Location = New System.Drawing.Point(8, 82)
        Me.Labelpassword.Name = "Labelpassword"
        Me.Labelpassword.TabIndex = 6
        Me.Labelpassword.Text = "Password"
        '
        'TextBoxpassword
        '
        Me.TextBoxpassword.UseSystemPasswordChar = True
        Me.TextBoxpassword.Location = New System.Drawing.Point(8, 100)
        Me.TextBoxpassword.Name = "TextBoxpassword"
        Me.TextBoxpassword.Size = New System.Drawing.Size(260, 20)
        Me.TextBoxpassword.TabIndex = 7
        '
        'CheckBoxremember
        '
        Me.CheckBoxremember.AutoSize = True
        Me.CheckBoxremember.Location = New System.Drawing.Point(8, 130)
        Me.CheckBoxremember.Name = "CheckBoxremember"
        Me.CheckBoxremember.TabIndex = 8
        Me.CheckBoxremember.Text = "Remember me"
        '
        'Buttonsignin
        '
        Me.Buttonsignin.UseVisualStyleBackColor = True
        Me.Buttonsignin.Location = New System.Drawing.Point(188, 160)
        Me.Buttonsignin.Name = "Buttonsignin"
        Me.Buttonsignin.Size = New System.Drawing.Size(80, 24)
        Me.Buttonsignin.TabIndex = 9
        Me.Buttonsignin.Text = "Sign In"
        '
        'Panelworkbookinfo
        '
        Me.Panelworkbookinfo.Controls.Add(Me.labelwbookinfo)
        Me.Panelworkbookinfo.Controls.Add(Me.Labelwbname)
        Me.Panelworkbookinfo.Controls.Add(Me.Labelwbnamevalue)
        Me.Panelworkbookinfo.Controls.Add(Me.Labelauthor)
        Me.Panelworkbookinfo.Controls.Add(Me.Labelauthorvalue)
        Me.Panelworkbookinfo.Location = New System.Drawing.Point(4, 28)
        Me.Panelworkbookinfo.Name = "Panelworkbookinfo"
        Me.Panelworkbookinfo.Size = New System.Drawing.Size(280, 110)
        Me.Panelworkbookinfo.TabIndex = 10
        Me.Panelworkbookinfo.Visible = False
        '
        'labelwbookinfo
        '
        Me.labelwbookinfo.AutoSize = True
        Me.labelwbookinfo.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labelwbookinfo.Location = New System.Drawing.Point(8, 8)
        Me.labelwbookinfo.Name = "labelwbookinfo"
        Me.labelwbookinfo.TabIndex = 11
        Me.labelwbookinfo.Text = "Presentation Info"
        '
        'Labelwbname
        '
        Me.Labelwbname.AutoSize = True
        Me.Labelwbname.Location = New System.Drawing.Point(8, 32)
        Me.Labelwbname.Name = "Labelwbname"
        Me.Labelwbname.TabIndex = 12
        Me.Labelwbname.Text = "Name:"
        '
        'Labelwbnamevalue
        '
        Me.Labelwbnamevalue.AutoEllipsis = True
        Me.Labelwbnamevalue.Location = New System.Drawing.Point(80, 32)
        Me.Labelwbnamevalue.Name = "Labelwbnamevalue"
        Me.Labelwbnamevalue.Size = New System.Drawing.Size(192, 16)
        Me.Labelwbnamevalue.TabIndex = 13
        '
        'Labelauthor
        '
        Me.Labelauthor.AutoSize = True
        Me.Labelauthor.Location = New System.Drawing.Point(8, 54)
        Me.Labelauthor.Name = "Labelauthor"
        Me.Labelauthor.TabIndex = 14
        Me.Labelauthor.Text = "Author:"
        '
        'Labelauthorvalue
        '
        Me.Labelauthorvalue.AutoEllipsis = True
        Me.Labelauthorvalue.Location = New System.Drawing.Point(80, 54)
        Me.Labelauthorvalue.Name = "Labelauthorvalue"
        Me.Labelauthorvalue.Size = New System.Drawing.Size(192, 16)
        Me.Labelauthorvalue.TabIndex = 15
        '
        'Panel1
        '
        Me.Panel1.Location = New System.Drawing.Point(4, 140)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(280, 28)
        Me.Panel1.TabIndex = 16
        Me.Panel1.Visible = False
        '
        'Panelshareinfo
        '
        Me.Panelshareinfo.Controls.Add(Me.DataGridView1)
        Me.Panelshareinfo.Location = New System.Drawing.Point(4, 170)
        Me.Panelshareinfo.Name = "Panelshareinfo"
        Me.Panelshareinfo.Size = New System.Drawing.Size(280, 150)
        Me.Panelshareinfo.TabIndex = 17
        Me.Panelshareinfo.Visible = False
        '
        'DataGridView1
        '
        Me.DataGridView1.AllowUserToAddRows = False
        Me.DataGridView1.AllowUserToDeleteRows = False
        Me.DataGridView1.AllowUserToResizeRows = False
        Me.DataGridView1.BackgroundColor = System.Drawing.Color.White
        Me.DataGridView1.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.DataGridView1.ColumnHeadersVisible = False
        Me.DataGridView1.ReadOnly = True
        Me.DataGridView1.RowHeadersVisible = False
        Me.DataGridView1.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.DataGridView1.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.shareusericon, Me.shareuser, Me.sharepermission, Me.sharedeleteicon, Me.sharebookid, Me.shareservicetype})
        Me.DataGridView1.Location = New System.Drawing.Point(4, 22)
        Me.DataGridView1.Name = "DataGridView1"
        Me.DataGridView1.Size = New System.Drawing.Size(272, 124)
        Me.DataGridView1.TabIndex = 18
        '
        'shareusericon
        '
        Me.shareusericon.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.shareusericon.Width = 24
        Me.shareusericon.Name = "shareusericon"
        Me.shareusericon.ReadOnly = True
        '
        'shareuser
        '
        Me.shareuser.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.shareuser.Name = "shareuser"
        Me.shareuser.ReadOnly = True
        '
        'sharepermission
        '
        Me.sharepermission.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.sharepermission.Name = "sharepermission"
        Me.sharepermission.ReadOnly = True
        '
        'sharedeleteicon
        '
        Me.sharedeleteicon.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.sharedeleteicon.Width = 24
        Me.sharedeleteicon.Name = "sharedeleteicon"
        Me.sharedeleteicon.ReadOnly = True
        '
        'sharebookid
        '
        Me.sharebookid.Name = "sharebookid"
        Me.sharebookid.ReadOnly = True
        Me.sharebookid.Visible = False
        '
        'shareservicetype
        '
        Me.shareservicetype.Name = "shareservicetype"
        Me.shareservicetype.ReadOnly = True
        Me.shareservicetype.Visible = False
        '
        'Panelrecentdoc
        '
        Me.Panelrecentdoc.Controls.Add(Me.Labelrecentdoc)
        Me.Panelrecentdoc.Controls.Add(Me.DataGridView2)
        Me.Panelrecentdoc.Location = New System.Drawing.Point(4, 322)
        Me.Panelrecentdoc.Name = "Panelrecentdoc"
        Me.Panelrecentdoc.Size = New System.Drawing.Size(280, 150)
        Me.Panelrecentdoc.TabIndex = 19
        Me.Panelrecentdoc.Visible = False
        '
        'Labelrecentdoc
        '
        Me.Labelrecentdoc.AutoSize = True
        Me.Labelrecentdoc.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Labelrecentdoc.Location = New System.Drawing.Point(8, 4)
        Me.Labelrecentdoc.Name = "Labelrecentdoc"
        Me.Labelrecentdoc.TabIndex = 20
        Me.Labelrecentdoc.Text = "Recent Documents"
        '
        'DataGridView2
        '
        Me.DataGridView2.AllowUserToAddRows = False
        Me.DataGridView2.AllowUserToDeleteRows = False
        Me.DataGridView2.AllowUserToResizeRows = False
        Me.DataGridView2.BackgroundColor = System.Drawing.Color.White
        Me.DataGridView2.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.DataGridView2.ColumnHeadersVisible = False
        Me.DataGridView2.ReadOnly = True
        Me.DataGridView2.RowHeadersVisible = False
        Me.DataGridView2.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.DataGridView2.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.recenticon, Me.recentname, Me.recentdocid, Me.recentservicetype})
        Me.DataGridView2.Location = New System.Drawing.Point(4, 22)
        Me.DataGridView2.Name = "DataGridView2"
        Me.DataGridView2.Size = New System.Drawing.Size(272, 124)
        Me.DataGridView2.TabIndex = 21
        '
        'recenticon
        '
        Me.recenticon.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.recenticon.Width = 24
        Me.recenticon.Name = "recenticon"
        Me.recenticon.ReadOnly = True
        '
        'recentname
        '
        Me.recentname.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.recentname.Name = "recentname"
        Me.recentname.ReadOnly = True
        '
        'recentdocid
        '
        Me.recentdocid.Name = "recentdocid"
        Me.recentdocid.ReadOnly = True
        Me.recentdocid.Visible = False
        '
        'recentservicetype
        '
        Me.recentservicetype.Name = "recentservicetype"
        Me.recentservicetype.ReadOnly = True
        Me.recentservicetype.Visible = False
        '
        'Panelbigrecent
        '
        Me.Panelbigrecent.Controls.Add(Me.Labelbigrecent)
        Me.Panelbigrecent.Controls.Add(Me.DataGridView3)
        Me.Panelbigrecent.Location = New System.Drawing.Point(4, 28)
        Me.Panelbigrecent.Name = "Panelbigrecent"
        Me.Panelbigrecent.Size = New System.Drawing.Size(280, 444)
        Me.Panelbigrecent.TabIndex = 22
        Me.Panelbigrecent.Visible = False
        '
        'Labelbigrecent
        '
        Me.Labelbigrecent.AutoSize = True
        Me.Labelbigrecent.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Labelbigrecent.Location = New System.Drawing.Point(8, 4)
        Me.Labelbigrecent.Name = "Labelbigrecent"
        Me.Labelbigrecent.TabIndex = 23
        Me.Labelbigrecent.Text = "Recent Documents"
        '
        'DataGridView3
        '
        Me.DataGridView3.AllowUserToAddRows = False
        Me.DataGridView3.AllowUserToDeleteRows = False
        Me.DataGridView3.AllowUserToResizeRows = False
        Me.DataGridView3.BackgroundColor = System.Drawing.Color.White
        Me.DataGridView3.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.DataGridView3.ColumnHeadersVisible = False
        Me.DataGridView3.ReadOnly = True
        Me.DataGridView3.RowHeadersVisible = False
        Me.DataGridView3.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.DataGridView3.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.bigrecenticon, Me.bigrecentname, Me.bigrecentdocid, Me.bigrecentservicetype})
        Me.DataGridView3.Location = New System.Drawing.Point(4, 22)
        Me.DataGridView3.Name = "DataGridView3"
        Me.DataGridView3.Size = New System.Drawing.Size(272, 418)
        Me.DataGridView3.TabIndex = 24
        '
        'bigrecenticon
        '
        Me.bigrecenticon.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.bigrecenticon.Width = 24
        Me.bigrecenticon.Name = "bigrecenticon"
        Me.bigrecenticon.ReadOnly = True
        '
        'bigrecentname
        '
        Me.bigrecentname.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.bigrecentname.Name = "bigrecentname"
        Me.bigrecentname.ReadOnly = True
        '
        'bigrecentdocid
        '
        Me.bigrecentdocid.Name = "bigrecentdocid"
        Me.bigrecentdocid.ReadOnly = True
        Me.bigrecentdocid.Visible = False
        '
        'bigrecentservicetype
        '
        Me.bigrecentservicetype.Name = "bigrecentservicetype"
        Me.bigrecentservicetype.ReadOnly = True
        Me.bigrecentservicetype.Visible = False
        '
        'ProgressBar1
        '
        Me.ProgressBar1.Location = New System.Drawing.Point(4, 548)
        Me.ProgressBar1.Name = "ProgressBar1"
        Me.ProgressBar1.Size = New System.Drawing.Size(280, 14)
        Me.ProgressBar1.TabIndex = 25
        Me.ProgressBar1.Visible = False
        '
        'OBDELIXPowerPointTaskPane1
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.AutoScroll = False
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(288, 574)
        Me.Controls.Add(Me.Labellogout)
        Me.Controls.Add(Me.Labelproxysettings)
        Me.Controls.Add(Me.Panellogininfo)
        Me.Controls.Add(Me.Panelworkbookinfo)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.Panelshareinfo)
        Me.Controls.Add(Me.Panelrecentdoc)
        Me.Controls.Add(Me.Panelbigrecent)
        Me.Controls.Add(Me.ProgressBar1)
        Me.Name = "OBDELIXPowerPointTaskPane1"
        Me.Text = "Evdeza"
        Me.Panellogininfo.ResumeLayout(False)
        Me.Panellogininfo.PerformLayout()
        Me.Panelworkbookinfo.ResumeLayout(False)
        Me.Panelworkbookinfo.PerformLayout()
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.Panelshareinfo.ResumeLayout(False)
        Me.Panelshareinfo.PerformLayout()
        CType(Me.DataGridView1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panelrecentdoc.ResumeLayout(False)
        Me.Panelrecentdoc.PerformLayout()
        CType(Me.DataGridView2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panelbigrecent.ResumeLayout(False)
        Me.Panelbigrecent.PerformLayout()
        CType(Me.DataGridView3, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents Labellogout As System.Windows.Forms.Label
    Friend WithEvents Labelproxysettings As System.Windows.Forms.Label
    Friend WithEvents Panellogininfo As System.Windows.Forms.Panel
    Friend WithEvents Labelsignininfo As System.Windows.Forms.Label
    Friend WithEvents Labelusername As System.Windows.Forms.Label
    Friend WithEvents TextBoxusername As System.Windows.Forms.TextBox
    Friend WithEvents Labelpassword As System.Windows.Forms.Label
    Friend WithEvents TextBoxpassword As System.Windows.Forms.TextBox
    Friend WithEvents CheckBoxremember As System.Windows.Forms.CheckBox
    Friend WithEvents Buttonsignin As System.Windows.Forms.Button
    Friend WithEvents Panelworkbookinfo As System.Windows.Forms.Panel
    Friend WithEvents labelwbookinfo As System.Windows.Forms.Label
    Friend WithEvents Labelwbname As System.Windows.Forms.Label
    Friend WithEvents Labelwbnamevalue As System.Windows.Forms.Label
    Friend WithEvents Labelauthor As System.Windows.Forms.Label
    Friend WithEvents Labelauthorvalue As System.Windows.Forms.Label
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Panelshareinfo As System.Windows.Forms.Panel
    Friend WithEvents DataGridView1 As System.Windows.Forms.DataGridView
    Friend WithEvents Panelrecentdoc As System.Windows.Forms.Panel
    Friend WithEvents Labelrecentdoc As System.Windows.Forms.Label
    Friend WithEvents DataGridView2 As System.Windows.Forms.DataGridView
    Friend WithEvents Panelbigrecent As System.Windows.Forms.Panel
    Friend WithEvents Labelbigrecent As System.Windows.Forms.Label
    Friend WithEvents DataGridView3 As System.Windows.Forms.DataGridView
    Friend WithEvents ProgressBar1 As System.Windows.Forms.ProgressBar
    Friend WithEvents shareusericon As System.Windows.Forms.DataGridViewImageColumn
    Friend WithEvents shareuser As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents sharepermission As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents sharedeleteicon As System.Windows.Forms.DataGridViewImageColumn
    Friend WithEvents sharebookid As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents shareservicetype As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents recenticon As System.Windows.Forms.DataGridViewImageColumn
    Friend WithEvents recentname As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents recentdocid As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents recentservicetype As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents bigrecenticon As System.Windows.Forms.DataGridViewImageColumn
    Friend WithEvents bigrecentname As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents bigrecentdocid As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents bigrecentservicetype As System.Windows.Forms.DataGridViewTextBoxColumn
End Class
