Imports System.ComponentModel
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form2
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Form2))
        Me.crdesigner = New AxCRDESIGNERCTRLLib11_5.AxCRDesignerCtrl11_5()
        CType(Me.crdesigner, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'crdesigner
        '
        Me.crdesigner.Dock = System.Windows.Forms.DockStyle.Fill
        Me.crdesigner.Enabled = True
        Me.crdesigner.Location = New System.Drawing.Point(0, 0)
        Me.crdesigner.Name = "crdesigner"
        Me.crdesigner.OcxState = CType(resources.GetObject("crdesigner.OcxState"), System.Windows.Forms.AxHost.State)
        Me.crdesigner.Size = New System.Drawing.Size(718, 528)
        Me.crdesigner.TabIndex = 0
        '
        'Form2
        '
        Me.ClientSize = New System.Drawing.Size(718, 528)
        Me.Controls.Add(Me.crdesigner)
        Me.Name = "Form2"
        CType(Me.crdesigner, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Private WithEvents crdesigner As AxCRDESIGNERCTRLLib11_5.AxCRDesignerCtrl11_5
End Class
