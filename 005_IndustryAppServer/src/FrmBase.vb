''' <summary>
''' The plain form that the program's dialogs derive from.
''' </summary>
Public Class FrmBase
    Inherits System.Windows.Forms.Form
End Class
