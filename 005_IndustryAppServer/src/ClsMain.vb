' Entry point that reads positional command-line arguments, stores the connection settings and
' action code, and checks the database connection before opening FrmSort when the action code is
' 1. A separate helper appends messages to a log file, optionally stamped with the
' Persian-calendar date and local time.
Imports System.Data.SqlClient
Public Class ClsMain

    ''' <summary>
    ''' Relative path, so the log is written to the process's current working directory.
    ''' </summary>
    Private Shared LOG_FILE_NAME As String = ".\IndustryAppServer.log"

    ''' <summary>
    ''' Arguments by position: 0 server, 1 database, 2 login, 3 password, 4 action code, 5 extra
    ''' argument. With fewer than six arguments it exits silently.
    ''' </summary>
    Shared Sub Main()
        If My.Application.CommandLineArgs.Count < 6 Then
            Exit Sub
        End If

        ClsConnectionMan.init(My.Application.CommandLineArgs(0))
        ' CInt throws when the fifth argument is not a whole number, before any connection
        ' attempt.
        ClsArgs.ActionID = CInt(My.Application.CommandLineArgs(4))
        ClsArgs.ExtraArg = My.Application.CommandLineArgs(5)

        ' When the connection check fails, a message box is shown and nothing further runs.
        If Not ClsConnectionMan.funConnectionIsValid Then
            MsgBox("خطا در اتصال به سرور")
            Exit Sub
        End If

        ' Any other action code ends the program right after the connection check.
        If ClsArgs.ActionID = 1 Then
            Dim frm As New FrmSort
            frm.ShowDialog()
        End If

    End Sub


    Shared Sub subWriteToLog(ByVal Msg As String, Optional ByVal NewLine As Boolean = True, Optional ByVal SetTime As Boolean = False)
        Dim TimeString As String = ""
        Dim temp As String = ""
        ' A timestamp is only added to entries that start on a new line.
        If Not NewLine Then
            SetTime = False
        End If
        If SetTime Then
            Dim objPersianDate As New System.Globalization.PersianCalendar
            ' Builds yyyy-MM-dd HH:mm:ss from the Persian calendar date and the local clock; any
            ' part shorter than two digits gets a leading zero, so month 3 becomes 03.
            TimeString = objPersianDate.GetYear(Now())
            temp = objPersianDate.GetMonth(Now())
            If temp.Length < 2 Then
                temp = "0" + temp
            End If
            TimeString = TimeString + "-" + temp
            temp = objPersianDate.GetDayOfMonth(Now())
            If temp.Length < 2 Then
                temp = "0" + temp
            End If
            TimeString = TimeString + "-" + temp
            temp = Now.Hour.ToString
            If temp.Length < 2 Then
                temp = "0" + temp
            End If
            TimeString = TimeString + " " + temp
            temp = Now.Minute.ToString
            If temp.Length < 2 Then
                temp = "0" + temp
            End If
            TimeString = TimeString + ":" + temp
            temp = Now.Second.ToString
            If temp.Length < 2 Then
                temp = "0" + temp
            End If
            TimeString = TimeString + ":" + temp
            Msg = TimeString + " >> " + Msg

        End If
        ' The line break is prepended, so each entry starts on its own line and text from a
        ' NewLine=False call continues the previous entry.
        If NewLine Then
            Msg = vbCrLf + Msg
        End If
        ' AppendAllText creates the file when it does not exist yet.
        IO.File.AppendAllText(LOG_FILE_NAME, Msg)
    End Sub
End Class
