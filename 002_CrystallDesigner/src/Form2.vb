''' <summary>
''' When the form loads, it opens Report1.rpt from the application's directory through a
''' CRAXDDRT.Application and assigns that report as crdesigner's ReportObject.
''' </summary>
Public Class Form2

    Private Sub Form2_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim engine As CRAXDDRT.Application = New CRAXDDRT.Application()

        Me.crdesigner.ReportObject = engine.OpenReport(My.Application.Info.DirectoryPath & "\Report1.rpt")
        engine = Nothing
    End Sub

End Class
