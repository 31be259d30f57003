''' <summary>
''' Tests SQL Server logins and lists TS databases, using connection strings built by ClsConnection.
''' funCanConnectToDB only checks that a connection can be opened. The other methods query
''' sys.databases on master. The parameterless overloads read the server, user and password from
''' ClsConnection's shared properties, so those must be set before they are called. Each query
''' creates its own connection, and SqlDataAdapter.Fill opens and closes it.
''' </summary>
Public Class ClsDB
    Public Shared Function funCanConnectToDB(ByVal ServerName As String, ByVal DatabaseName As String, ByVal UserName As String, ByVal Password As String) As Boolean
        Dim Sqlcon As New SqlClient.SqlConnection(ClsConnection.funGetConnectionString(ServerName, DatabaseName, UserName, Password, 30))
        ' Any exception from Open, such as a rejected login or an unreachable server, gives False.
        ' True is returned only after the connection opened and was closed again.
        Try
            Sqlcon.Open()
            If Sqlcon.State = ConnectionState.Closed Then
                Return False
            Else
                Sqlcon.Close()
            End If
        Catch ex As Exception
            Return False
        End Try
        Return True
    End Function
    Public Shared Function funGetTSDatabases(ByVal ServerName As String, ByVal UserName As String, ByVal Password As String) As List(Of String)
        Dim lstDatabases As New List(Of String)

        ' An empty user name returns the empty list without contacting the server.
        If UserName <> "" Then
            Dim Sqlcon As New SqlClient.SqlConnection( _
             ClsConnection.funGetConnectionString(ServerName, _
            "master", _
             UserName, _
             Password, 600))
            Dim Sqlcmd As New SqlClient.SqlCommand("", Sqlcon)
            Dim dt As New DataTable
            Dim da As New SqlClient.SqlDataAdapter(Sqlcmd)

            ' Only the first two characters are compared, so a database named TS and every TS_
            ' name are both returned, sorted by name.
            Sqlcmd.CommandText = " SELECT name  FROM sys.databases " & _
            " WHERE LEFT([name], 2) = 'TS' " & _
            " ORDER BY [name]"

            da.Fill(dt)
            For Each dr As DataRow In dt.Rows
                lstDatabases.Add(CStr(dr("name")))
            Next
        End If

        Return lstDatabases


    End Function
    Public Shared Function funGetTSDatabases() As List(Of String)
        Return funGetTSDatabases(ClsConnection.PrpServerName, ClsConnection.PrpSqlUserName, ClsConnection.PrpSqlPassword)
    End Function

    Public Shared Function funGetDatabases() As List(Of ClsDatabase)
        Dim lstDatabases As New List(Of ClsDatabase)

        Dim Sqlcon As New SqlClient.SqlConnection( _
         ClsConnection.funGetConnectionString(ClsConnection.PrpServerName, _
        "master", _
         ClsConnection.PrpSqlUserName, _
         ClsConnection.PrpSqlPassword, 600))
        Dim Sqlcmd As New SqlClient.SqlCommand("", Sqlcon)
        Dim dt As New DataTable
        Dim da As New SqlClient.SqlDataAdapter(Sqlcmd)

        ' Each TS_ database's display name comes from TS.pub.tblDatabases, matched on varchar(100)
        ' under arabic_cs_ai. When no row matches, or the stored name is empty, the database name
        ' is used instead.
        Sqlcmd.CommandText = " select DBName, case when NativeName='' then DBName else NativeName end NativeName " & _
         " from " & _
         " ( " & _
         " SELECT cast(D.name as varchar(100)) collate arabic_cs_ai DBName, " & _
         " isnull(( select top 1 NativeName from TS.pub.tblDatabases " & _
         "where cast(DBName as varchar(100)) collate arabic_cs_ai " & _
         "= cast(D.name as varchar(100)) collate arabic_cs_ai ), D.name) NativeName  " & _
         " FROM sys.databases D " & _
         " WHERE LEFT(D.name, 3) = 'TS_' " & _
         " ) M ORDER BY DBName "

        da.Fill(dt)

        For Each dr As DataRow In dt.Rows
            Dim dbName = dr("DBName").ToString()
            ' Only names with exactly two underscores are kept: TS_A_B splits into three parts and
            ' is added, while TS_A (two parts) and TS_A_B_C (four) are skipped.
            If dbName.Split("_"c).Length = 3 Then
                lstDatabases.Add(New ClsDatabase(0, CStr(dr("DBName")), CStr(dr("NativeName"))))
            End If
        Next


        Return lstDatabases


    End Function

End Class
