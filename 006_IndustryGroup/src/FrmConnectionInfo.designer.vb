<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmConnectionInfo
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmConnectionInfo))
        Me.btnOk = New System.Windows.Forms.Button
        Me.btnExit = New System.Windows.Forms.Button
        Me.ctrlGrad01 = New System.Windows.Forms.Panel
        Me.cmbBnchDB = New System.Windows.Forms.ComboBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.cmbCompDB = New System.Windows.Forms.ComboBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.lblBranch = New System.Windows.Forms.Label
        Me.cmbServerName = New System.Windows.Forms.ComboBox
        Me.lblServerComboBase = New System.Windows.Forms.Label
        Me.lblServerNameBase = New System.Windows.Forms.Label
        Me.btnTestConnection = New System.Windows.Forms.Button
        Me.txtPassword = New System.Windows.Forms.TextBox
        Me.txtUserName = New System.Windows.Forms.TextBox
        Me.lblUserNameBase = New System.Windows.Forms.Label
        Me.lblPasswordBase = New System.Windows.Forms.Label
        Me.lblPortNumber = New System.Windows.Forms.Label
        Me.txtPortNumber = New System.Windows.Forms.TextBox
        Me.ctrlGrad01.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnOk
        '
        Me.btnOk.BackColor = System.Drawing.Color.Transparent
        Me.btnOk.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnOk.Image = CType(resources.GetObject("btnOk.Image"), System.Drawing.Image)
        Me.btnOk.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnOk.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.btnOk.Location = New System.Drawing.Point(105, 200)
        Me.btnOk.Name = "btnOk"
        Me.btnOk.Size = New System.Drawing.Size(90, 25)
        Me.btnOk.TabIndex = 1
        Me.btnOk.Text = "     ثبت و ورود"
        Me.btnOk.UseVisualStyleBackColor = False
        '
        'btnExit
        '
        Me.btnExit.BackColor = System.Drawing.Color.Transparent
        Me.btnExit.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnExit.Image = CType(resources.GetObject("btnExit.Image"), System.Drawing.Image)
        Me.btnExit.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnExit.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.btnExit.Location = New System.Drawing.Point(12, 200)
        Me.btnExit.Name = "btnExit"
        Me.btnExit.Size = New System.Drawing.Size(87, 25)
        Me.btnExit.TabIndex = 2
        Me.btnExit.Text = "   خروج"
        Me.btnExit.UseVisualStyleBackColor = False
        '
        'ctrlGrad01
        '
        Me.ctrlGrad01.BackColor = System.Drawing.Color.Transparent
        Me.ctrlGrad01.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.ctrlGrad01.Controls.Add(Me.txtPortNumber)
        Me.ctrlGrad01.Controls.Add(Me.lblPortNumber)
        Me.ctrlGrad01.Controls.Add(Me.cmbBnchDB)
        Me.ctrlGrad01.Controls.Add(Me.Label3)
        Me.ctrlGrad01.Controls.Add(Me.cmbCompDB)
        Me.ctrlGrad01.Controls.Add(Me.Label2)
        Me.ctrlGrad01.Controls.Add(Me.Label1)
        Me.ctrlGrad01.Controls.Add(Me.lblBranch)
        Me.ctrlGrad01.Controls.Add(Me.cmbServerName)
        Me.ctrlGrad01.Controls.Add(Me.lblServerComboBase)
        Me.ctrlGrad01.Controls.Add(Me.lblServerNameBase)
        Me.ctrlGrad01.Controls.Add(Me.btnTestConnection)
        Me.ctrlGrad01.Controls.Add(Me.txtPassword)
        Me.ctrlGrad01.Controls.Add(Me.txtUserName)
        Me.ctrlGrad01.Controls.Add(Me.lblUserNameBase)
        Me.ctrlGrad01.Controls.Add(Me.lblPasswordBase)
        Me.ctrlGrad01.Location = New System.Drawing.Point(12, 12)
        Me.ctrlGrad01.Name = "ctrlGrad01"
        Me.ctrlGrad01.Size = New System.Drawing.Size(415, 182)
        Me.ctrlGrad01.TabIndex = 0
        '
        'cmbBnchDB
        '
        Me.cmbBnchDB.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.Append
        Me.cmbBnchDB.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.cmbBnchDB.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbBnchDB.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmbBnchDB.FormattingEnabled = True
        Me.cmbBnchDB.Location = New System.Drawing.Point(107, 152)
        Me.cmbBnchDB.Name = "cmbBnchDB"
        Me.cmbBnchDB.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmbBnchDB.Size = New System.Drawing.Size(152, 21)
        Me.cmbBnchDB.TabIndex = 13
        '
        'Label3
        '
        Me.Label3.BackColor = System.Drawing.SystemColors.Control
        Me.Label3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label3.Location = New System.Drawing.Point(106, 151)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(155, 23)
        Me.Label3.TabIndex = 39
        '
        'cmbCompDB
        '
        Me.cmbCompDB.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.Append
        Me.cmbCompDB.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.cmbCompDB.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbCompDB.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmbCompDB.FormattingEnabled = True
        Me.cmbCompDB.Location = New System.Drawing.Point(107, 123)
        Me.cmbCompDB.Name = "cmbCompDB"
        Me.cmbCompDB.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmbCompDB.Size = New System.Drawing.Size(152, 21)
        Me.cmbCompDB.TabIndex = 11
        '
        'Label2
        '
        Me.Label2.BackColor = System.Drawing.SystemColors.Control
        Me.Label2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label2.Location = New System.Drawing.Point(106, 122)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(155, 23)
        Me.Label2.TabIndex = 37
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(266, 127)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(54, 13)
        Me.Label1.TabIndex = 10
        Me.Label1.Text = "نام شرکت"
        '
        'lblBranch
        '
        Me.lblBranch.AutoSize = True
        Me.lblBranch.Location = New System.Drawing.Point(266, 156)
        Me.lblBranch.Name = "lblBranch"
        Me.lblBranch.Size = New System.Drawing.Size(50, 13)
        Me.lblBranch.TabIndex = 12
        Me.lblBranch.Text = "نام شعبه"
        '
        'cmbServerName
        '
        Me.cmbServerName.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmbServerName.FormattingEnabled = True
        Me.cmbServerName.Location = New System.Drawing.Point(22, 10)
        Me.cmbServerName.Margin = New System.Windows.Forms.Padding(0, 3, 3, 1)
        Me.cmbServerName.Name = "cmbServerName"
        Me.cmbServerName.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmbServerName.Size = New System.Drawing.Size(238, 21)
        Me.cmbServerName.TabIndex = 2
        Me.cmbServerName.Text = "Localhost"
        '
        'lblServerComboBase
        '
        Me.lblServerComboBase.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblServerComboBase.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.lblServerComboBase.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.lblServerComboBase.Location = New System.Drawing.Point(20, 9)
        Me.lblServerComboBase.Margin = New System.Windows.Forms.Padding(3, 3, 1, 1)
        Me.lblServerComboBase.Name = "lblServerComboBase"
        Me.lblServerComboBase.Size = New System.Drawing.Size(242, 23)
        Me.lblServerComboBase.TabIndex = 1
        '
        'lblServerNameBase
        '
        Me.lblServerNameBase.BackColor = System.Drawing.Color.Transparent
        Me.lblServerNameBase.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.lblServerNameBase.Location = New System.Drawing.Point(266, 12)
        Me.lblServerNameBase.Margin = New System.Windows.Forms.Padding(3, 3, 1, 1)
        Me.lblServerNameBase.Name = "lblServerNameBase"
        Me.lblServerNameBase.Size = New System.Drawing.Size(125, 15)
        Me.lblServerNameBase.TabIndex = 0
        Me.lblServerNameBase.Text = "نام سرور (Server Name)"
        '
        'btnTestConnection
        '
        Me.btnTestConnection.BackColor = System.Drawing.Color.Transparent
        Me.btnTestConnection.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnTestConnection.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.btnTestConnection.Location = New System.Drawing.Point(20, 91)
        Me.btnTestConnection.Name = "btnTestConnection"
        Me.btnTestConnection.Size = New System.Drawing.Size(82, 24)
        Me.btnTestConnection.TabIndex = 9
        Me.btnTestConnection.TabStop = False
        Me.btnTestConnection.Text = "تست اتصال"
        Me.btnTestConnection.UseVisualStyleBackColor = False
        '
        'txtPassword
        '
        Me.txtPassword.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtPassword.Location = New System.Drawing.Point(106, 95)
        Me.txtPassword.Margin = New System.Windows.Forms.Padding(1, 3, 3, 3)
        Me.txtPassword.MaxLength = 30
        Me.txtPassword.Name = "txtPassword"
        Me.txtPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtPassword.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtPassword.Size = New System.Drawing.Size(156, 20)
        Me.txtPassword.TabIndex = 8
        '
        'txtUserName
        '
        Me.txtUserName.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtUserName.Location = New System.Drawing.Point(106, 69)
        Me.txtUserName.Margin = New System.Windows.Forms.Padding(1, 3, 3, 3)
        Me.txtUserName.MaxLength = 15
        Me.txtUserName.Name = "txtUserName"
        Me.txtUserName.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtUserName.Size = New System.Drawing.Size(156, 20)
        Me.txtUserName.TabIndex = 6
        Me.txtUserName.Text = "sa"
        '
        'lblUserNameBase
        '
        Me.lblUserNameBase.BackColor = System.Drawing.Color.Transparent
        Me.lblUserNameBase.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.lblUserNameBase.Location = New System.Drawing.Point(265, 72)
        Me.lblUserNameBase.Margin = New System.Windows.Forms.Padding(3, 3, 1, 3)
        Me.lblUserNameBase.Name = "lblUserNameBase"
        Me.lblUserNameBase.Size = New System.Drawing.Size(121, 15)
        Me.lblUserNameBase.TabIndex = 5
        Me.lblUserNameBase.Text = "نام کاربری (User Name)"
        '
        'lblPasswordBase
        '
        Me.lblPasswordBase.BackColor = System.Drawing.Color.Transparent
        Me.lblPasswordBase.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.lblPasswordBase.Location = New System.Drawing.Point(265, 97)
        Me.lblPasswordBase.Margin = New System.Windows.Forms.Padding(3, 3, 1, 3)
        Me.lblPasswordBase.Name = "lblPasswordBase"
        Me.lblPasswordBase.Size = New System.Drawing.Size(118, 16)
        Me.lblPasswordBase.TabIndex = 7
        Me.lblPasswordBase.Text = "واژه عبور   (Password)"
        '
        'lblPortNumber
        '
        Me.lblPortNumber.BackColor = System.Drawing.Color.Transparent
        Me.lblPortNumber.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.lblPortNumber.Location = New System.Drawing.Point(265, 44)
        Me.lblPortNumber.Margin = New System.Windows.Forms.Padding(3, 3, 1, 3)
        Me.lblPortNumber.Name = "lblPortNumber"
        Me.lblPortNumber.Size = New System.Drawing.Size(136, 15)
        Me.lblPortNumber.TabIndex = 40
        Me.lblPortNumber.Text = "شماره پورت (Port Number)"
        '
        'txtPortNumber
        '
        Me.txtPortNumber.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtPortNumber.Location = New System.Drawing.Point(106, 39)
        Me.txtPortNumber.Margin = New System.Windows.Forms.Padding(1, 3, 3, 3)
        Me.txtPortNumber.MaxLength = 15
        Me.txtPortNumber.Name = "txtPortNumber"
        Me.txtPortNumber.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtPortNumber.Size = New System.Drawing.Size(156, 20)
        Me.txtPortNumber.TabIndex = 41
        Me.txtPortNumber.Text = "5000"
        '
        'FrmConnectionInfo
        '
        Me.ClientSize = New System.Drawing.Size(440, 237)
        Me.Controls.Add(Me.btnExit)
        Me.Controls.Add(Me.btnOk)
        Me.Controls.Add(Me.ctrlGrad01)
        Me.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmConnectionInfo"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "اتصال به پایگاه داده"
        Me.ctrlGrad01.ResumeLayout(False)
        Me.ctrlGrad01.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Private WithEvents ctrlGrad01 As System.Windows.Forms.Panel
    Private WithEvents lblServerNameBase As System.Windows.Forms.Label
    Private WithEvents btnTestConnection As System.Windows.Forms.Button
    Private WithEvents txtPassword As System.Windows.Forms.TextBox
    Private WithEvents txtUserName As System.Windows.Forms.TextBox
    Private WithEvents lblUserNameBase As System.Windows.Forms.Label
    Private WithEvents lblPasswordBase As System.Windows.Forms.Label
    Private WithEvents cmbServerName As System.Windows.Forms.ComboBox
    Private WithEvents lblServerComboBase As System.Windows.Forms.Label
    Private WithEvents btnOk As System.Windows.Forms.Button
    Private WithEvents btnExit As System.Windows.Forms.Button
    Private WithEvents Label1 As System.Windows.Forms.Label
    Private WithEvents lblBranch As System.Windows.Forms.Label
    Private WithEvents cmbBnchDB As System.Windows.Forms.ComboBox
    Private WithEvents Label3 As System.Windows.Forms.Label
    Private WithEvents cmbCompDB As System.Windows.Forms.ComboBox
    Private WithEvents Label2 As System.Windows.Forms.Label
    Private WithEvents txtPortNumber As System.Windows.Forms.TextBox
    Private WithEvents lblPortNumber As System.Windows.Forms.Label
End Class
