''' <summary>
''' Shared holders for the action code and extra argument read at startup.
''' </summary>
Public Class ClsArgs
    Public Shared ActionID As Integer
    Public Shared ExtraArg As String
End Class
