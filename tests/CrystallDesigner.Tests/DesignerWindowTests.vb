Imports System.Threading
Imports CrystallDesigner

Public Class DesignerWindowTests
    <Fact>
    Public Sub TheMainWindowShowsItsTwoButtons()
        Using main As New Main
            main.Show()
            ' Button2 must come before Button1 because the assertion follows the order of the
            ' form's Controls collection.
            Assert.Equal({"Button2", "Button1"}, main.Controls.Cast(Of Control)().Select(Function(c) c.Name))
            Assert.All(main.Controls.Cast(Of Control)(), Sub(c) Assert.True(c.Visible))
        End Using
    End Sub

    <Fact>
    Public Sub Button2OpensTheDesignerWindowWhoseControlMonoCannotCreate()
        ' On Mono the designer's window creation fails and then keeps the clicking thread busy, so
        ' the click runs on a thread of its own that is left behind.
        Dim failure As Exception = Nothing
        Dim clicker As New Thread(Sub()
                                      ' The handler is attached on the clicker thread itself, so
                                      ' it records exceptions that Windows Forms reports on that
                                      ' thread; the polling loop below reads failure from here.
                                      AddHandler Application.ThreadException, Sub(sender, e) failure = e.Exception
                                      Dim main As New Main
                                      main.Show()
                                      main.Controls.Cast(Of Control)().OfType(Of Button)().Single(Function(b) b.Name = "Button2").PerformClick()
                                  End Sub)
        ' As a background thread it cannot keep the test process alive if the click never returns.
        clicker.IsBackground = True
        clicker.Start()
        ' Polls every 100 ms for up to 30 seconds; if nothing was caught, failure stays Nothing
        ' and the IsType assertion fails.
        Dim until As Date = Now.AddSeconds(30)
        While failure Is Nothing AndAlso Now < until
            Thread.Sleep(100)
        End While
        Assert.IsType(Of NotSupportedException)(failure)
        Assert.Contains("AxHost.CreateHandle", failure.StackTrace)
        ' The report file must also have been copied into the test's output folder.
        Assert.True(File.Exists(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Report1.rpt")))
    End Sub
End Class
