<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmMain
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmMain))
        Me.cmbDatabases = New System.Windows.Forms.ComboBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.btnOk = New System.Windows.Forms.Button
        Me.ctrlGrad01 = New System.Windows.Forms.Panel
        Me.ctrlGrad01.SuspendLayout()
        Me.SuspendLayout()
        '
        'cmbDatabases
        '
        Me.cmbDatabases.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.Append
        Me.cmbDatabases.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.cmbDatabases.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbDatabases.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmbDatabases.FormattingEnabled = True
        Me.cmbDatabases.Location = New System.Drawing.Point(133, 22)
        Me.cmbDatabases.Name = "cmbDatabases"
        Me.cmbDatabases.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.cmbDatabases.Size = New System.Drawing.Size(264, 22)
        Me.cmbDatabases.TabIndex = 39
        '
        'Label2
        '
        Me.Label2.BackColor = System.Drawing.SystemColors.Control
        Me.Label2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label2.Location = New System.Drawing.Point(132, 20)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(267, 25)
        Me.Label2.TabIndex = 40
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(405, 26)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(59, 14)
        Me.Label1.TabIndex = 38
        Me.Label1.Text = "نام شرکت"
        '
        'btnOk
        '
        Me.btnOk.BackColor = System.Drawing.Color.Transparent
        Me.btnOk.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnOk.Image = CType(resources.GetObject("btnOk.Image"), System.Drawing.Image)
        Me.btnOk.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnOk.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.btnOk.Location = New System.Drawing.Point(20, 19)
        Me.btnOk.Name = "btnOk"
        Me.btnOk.Size = New System.Drawing.Size(105, 27)
        Me.btnOk.TabIndex = 41
        Me.btnOk.Text = "     ورود"
        Me.btnOk.UseVisualStyleBackColor = False
        '
        'ctrlGrad01
        '
        Me.ctrlGrad01.BackColor = System.Drawing.Color.Transparent
        Me.ctrlGrad01.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.ctrlGrad01.Controls.Add(Me.cmbDatabases)
        Me.ctrlGrad01.Controls.Add(Me.Label1)
        Me.ctrlGrad01.Controls.Add(Me.btnOk)
        Me.ctrlGrad01.Controls.Add(Me.Label2)
        Me.ctrlGrad01.Location = New System.Drawing.Point(14, 16)
        Me.ctrlGrad01.Name = "ctrlGrad01"
        Me.ctrlGrad01.Size = New System.Drawing.Size(484, 71)
        Me.ctrlGrad01.TabIndex = 43
        '
        'FrmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 14.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(518, 109)
        Me.Controls.Add(Me.ctrlGrad01)
        Me.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(178, Byte))
        Me.Name = "FrmMain"
        Me.ShowIcon = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "ورود به برنامه"
        Me.ctrlGrad01.ResumeLayout(False)
        Me.ctrlGrad01.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Private WithEvents cmbDatabases As System.Windows.Forms.ComboBox
    Private WithEvents Label2 As System.Windows.Forms.Label
    Private WithEvents Label1 As System.Windows.Forms.Label
    Private WithEvents btnOk As System.Windows.Forms.Button
    Private WithEvents ctrlGrad01 As System.Windows.Forms.Panel

End Class
