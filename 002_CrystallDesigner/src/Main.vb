''' <summary>
''' Button2 shows the default Form2 instance, whose load handler opens the report, and Button1's
''' click handler does nothing.
''' </summary>
Public Class Main

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click

    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Form2.Show()
    End Sub

End Class
