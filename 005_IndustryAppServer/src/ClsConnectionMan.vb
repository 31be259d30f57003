' Builds and caches one SQL Server connection from server, database and login values taken from
' the command line. init must run before the first funGetConnection call so the fields are filled;
' funConnectionIsValid then tests that connection by opening and closing it.
Imports Microsoft.VisualBasic
Imports System
Imports System.Data.SqlClient
Public Class ClsConnectionMan
    Public Shared cnnStr As String = ""
    Public Shared cnn As SqlConnection
    Public Shared Server, DBName, UserName, Password As String

    Public Shared Function funGetConnection() As SqlConnection
        ' The connection is created only on the first call; later calls return the same object
        ' even if Server or the other fields change afterwards.
        If cnn Is Nothing Then
            Dim builder As New SqlConnectionStringBuilder
            builder.WorkstationID = "0"
            builder.DataSource = Server
            builder.PacketSize = 4096
            builder.UserID = UserName
            builder.Password = Password
            builder.PersistSecurityInfo = False
            builder.InitialCatalog = DBName
            builder.ConnectTimeout = 30
            cnnStr = builder.ConnectionString
            cnn = New SqlConnection(cnnStr)
        End If

        Return cnn
    End Function

    Public Shared Sub init(ByVal cnnString As String)
        ' Values are read by position 0 to 3, so fewer than four command-line arguments raises an
        ' exception.
        Server = My.Application.CommandLineArgs(0).ToString
        DBName = My.Application.CommandLineArgs(1).ToString
        UserName = My.Application.CommandLineArgs(2).ToString
        Password = My.Application.CommandLineArgs(3).ToString
    End Sub


    Public Shared Function funConnectionIsValid() As Boolean
        Dim res As Boolean = False


        ' Any failure while opening, such as a bad login or an unreachable server, yields False
        ' instead of propagating.
        Try
            Dim mCnn As SqlConnection = funGetConnection()
            mCnn.Open()
            mCnn.Close()
            res = True
        Catch ex As Exception
            res = False
        End Try
        Return res
    End Function


End Class
