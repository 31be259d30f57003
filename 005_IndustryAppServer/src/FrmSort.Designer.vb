<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmSort
    Inherits IndustryAppServer.FrmBase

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
        Me.components = New System.ComponentModel.Container
        Me.pgsTotal = New System.Windows.Forms.ProgressBar
        Me.gbxSet = New System.Windows.Forms.GroupBox
        Me.btnClose = New System.Windows.Forms.Button
        Me.lblAction = New System.Windows.Forms.Label
        Me.lblHint = New System.Windows.Forms.Label
        Me.tmrStart = New System.Windows.Forms.Timer(Me.components)
        Me.gbxSet.SuspendLayout()
        Me.SuspendLayout()
        '
        'pgsTotal
        '
        Me.pgsTotal.Location = New System.Drawing.Point(9, 21)
        Me.pgsTotal.Name = "pgsTotal"
        Me.pgsTotal.Size = New System.Drawing.Size(452, 23)
        Me.pgsTotal.TabIndex = 6
        '
        'gbxSet
        '
        Me.gbxSet.Controls.Add(Me.btnClose)
        Me.gbxSet.Controls.Add(Me.lblAction)
        Me.gbxSet.Controls.Add(Me.lblHint)
        Me.gbxSet.Controls.Add(Me.pgsTotal)
        Me.gbxSet.Location = New System.Drawing.Point(12, 11)
        Me.gbxSet.Name = "gbxSet"
        Me.gbxSet.Size = New System.Drawing.Size(473, 93)
        Me.gbxSet.TabIndex = 7
        Me.gbxSet.TabStop = False
        '
        'btnClose
        '
        Me.btnClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnClose.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.btnClose.Location = New System.Drawing.Point(9, 64)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(75, 23)
        Me.btnClose.TabIndex = 9
        Me.btnClose.Text = "خروج"
        Me.btnClose.UseVisualStyleBackColor = True
        Me.btnClose.Visible = False
        '
        'lblAction
        '
        Me.lblAction.ForeColor = System.Drawing.Color.Blue
        Me.lblAction.Location = New System.Drawing.Point(9, 64)
        Me.lblAction.Name = "lblAction"
        Me.lblAction.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblAction.Size = New System.Drawing.Size(458, 17)
        Me.lblAction.TabIndex = 8
        Me.lblAction.Text = "---"
        Me.lblAction.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblHint
        '
        Me.lblHint.ForeColor = System.Drawing.Color.Blue
        Me.lblHint.Location = New System.Drawing.Point(6, 47)
        Me.lblHint.Name = "lblHint"
        Me.lblHint.Size = New System.Drawing.Size(458, 17)
        Me.lblHint.TabIndex = 7
        Me.lblHint.Text = "در حال انجام مرتب سازی. لصفآ صبر کنید ..."
        Me.lblHint.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'tmrStart
        '
        '
        'FrmSort
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 14.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnClose
        Me.ClientSize = New System.Drawing.Size(492, 118)
        Me.Controls.Add(Me.gbxSet)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmSort"
        Me.Text = "مرتب سازی اسناد"
        Me.gbxSet.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents pgsTotal As System.Windows.Forms.ProgressBar
    Friend WithEvents gbxSet As System.Windows.Forms.GroupBox
    Private WithEvents lblHint As System.Windows.Forms.Label
    Private WithEvents tmrStart As System.Windows.Forms.Timer
    Private WithEvents lblAction As System.Windows.Forms.Label
    Private WithEvents btnClose As System.Windows.Forms.Button
End Class
