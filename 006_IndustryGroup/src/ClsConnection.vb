' Finds a working SQL Server login for the program, then provides one shared connection and reads
' server details through it. subReadConnectionInfo fills the shared Prp fields from an encrypted
' file. It retries through a dialog until a test login succeeds, or else the program ends.
' PrpCnnTS lazily builds a single SqlConnection from strCnnTS, and the query functions run on it,
' so it must be open before they are called. funServerIPs reuses the machine name that
' funServerHostName caches.
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.IO

Public Class ClsConnection

#Region "Constant"
    ''' <summary>
    ''' Joined with ENCRYPT_EXTENSION this names the file TS_ICI.Dll, checked as a relative path and
    ''' so resolved against the current working directory.
    ''' </summary>
    Public Const INDUSTRY_CNN_INF As String = "TS_ICI"
    Public Const ENCRYPT_EXTENSION As String = ".Dll"
    ''' <summary>
    ''' Returned by funServicePort whenever the settings table yields no usable value.
    ''' </summary>
    Private Const SERVICE_PORT_DEFAULT As UInt32 = 5000
#End Region

#Region "Prp Variables"
    Public Shared PrpServerName As String
    Public Shared PrpServerMachineName As String
    Public Shared PrpSqlUserName As String
    Public Shared PrpSqlPassword As String

    Public Shared PrpCompanyName As String
    Public Shared PrpBranchName As String
    Public Shared PrpFiscalYear As Int32
#End Region

#Region "Prp Const"
    Private Shared PrpDBNameTS As String
#End Region

#Region "OLEDB & SQL Variables"
    Private Shared strCnnTS As String
    Private Shared cnnTS As SqlConnection
#End Region

#Region "Functions & Subs"
    ''' <summary>
    ''' Creates the connection on first use and hands every later caller the same instance. It does
    ''' not open it, and changing strCnnTS afterwards has no effect on the existing object.
    ''' </summary>
    Public Shared ReadOnly Property PrpCnnTS() As SqlConnection
        Get
            If cnnTS Is Nothing Then
                cnnTS = New SqlConnection(strCnnTS)
            End If
            Return cnnTS
        End Get
    End Property

    ''' <summary>
    ''' Makes up to three passes, each rereading the file if it exists and testing the login. A
    ''' failed pass shows FrmConnectionInfo and retries, so even the third failure shows the dialog
    ''' before the loop ends. If no pass succeeds, an error box appears and End stops the whole
    ''' program.
    ''' </summary>
    Public Shared Sub subReadConnectionInfo()
        Dim flgCanConnect As Boolean = False
        Dim str As String
        For i As Int32 = 1 To 3
            If System.IO.File.Exists(ClsConnection.INDUSTRY_CNN_INF & ClsConnection.ENCRYPT_EXTENSION) = True Then
                str = ClsSecurity.funDecryptTextFile(ClsConnection.INDUSTRY_CNN_INF & ClsConnection.ENCRYPT_EXTENSION)
                ' The file holds one value per line, ended by CR LF or CR, in this order:
                ' server, user, password, company, branch.
                PrpServerName = str.Split({vbCrLf, vbCr}, StringSplitOptions.None)(0)
                PrpSqlUserName = str.Split({vbCrLf, vbCr}, StringSplitOptions.None)(1)
                PrpSqlPassword = str.Split({vbCrLf, vbCr}, StringSplitOptions.None)(2)
                PrpCompanyName = str.Split({vbCrLf, vbCr}, StringSplitOptions.None)(3)
                PrpBranchName = str.Split({vbCrLf, vbCr}, StringSplitOptions.None)(4)
                ' The test targets database TS_<company>_<branch>_0000, so company A and branch B
                ' give TS_A_B_0000.
                If ClsDB.funCanConnectToDB(PrpServerName, "TS" & "_" & PrpCompanyName & "_" & PrpBranchName & "_0000", PrpSqlUserName, PrpSqlPassword) = True Then
                    flgCanConnect = True
                End If
            End If
            If flgCanConnect Then
                Exit For
            Else
                Dim newFrmConnectionInfo As New FrmConnectionInfo
                newFrmConnectionInfo.ShowDialog()
            End If
        Next
        If flgCanConnect = False Then
            MessageBox.Show("برنامه نمی تواند به پایگاه داده مورد نظر متصل شود", "هشدار", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
            End
        End If
    End Sub

    Public Shared Function funGetConnectionString(ByVal ServerName As String, ByVal DatabaseName As String, Optional ByVal UserName As String = "", Optional ByVal Password As String = "", Optional ByVal Timeout As Long = 600) As String
        Dim strCnn As String
        ' An empty UserName leaves credentials out of the string and logs in with Windows authentication.
        If UserName = "" Then
            strCnn = "workstation id=" + My.Computer.Name + ";packet size=4096;data source='" + ServerName + "';integrated security=SSPI;persist security info=True;"
            ' ("S", "D") gives "...data source='S';integrated security=SSPI;persist security info=True;initial catalog =
            ' 'D';Timeout=600". An empty DatabaseName leaves out initial catalog.
            If DatabaseName <> "" Then strCnn += "initial catalog = '" + DatabaseName + "';"
            strCnn += "Timeout=" + Timeout.ToString
        Else
            ' For example, ("S", "D", "u", "p") yields "...user id=u;password=p;data
            ' source='S';persist security info=False;initial catalog = 'D';Timeout=600".
            strCnn = "workstation id=" + My.Computer.Name + ";packet size=4096;user id=" + UserName + ";password=" + Password + ";data source='" + ServerName + "';persist security info=False;"
            If DatabaseName <> "" Then strCnn += "initial catalog = '" + DatabaseName + "';"
            strCnn += "Timeout=" + Timeout.ToString
        End If
        Return strCnn
    End Function

    Public Shared Function funServerHostName() As String
        Dim hostName As String
        ' Asks the instance for the machine name it reports and caches it in PrpServerMachineName
        ' for funServerIPs.
        Dim cmdGetHostName As New SqlCommand("", PrpCnnTS)

        cmdGetHostName.CommandText = "SELECT SERVERPROPERTY('MachineName')"
        PrpServerMachineName = CStr(cmdGetHostName.ExecuteScalar)
        If PrpServerMachineName Is DBNull.Value Then Throw New Exception("خطا : نام سرور ايراد دارد")
        hostName = PrpServerMachineName
        Return hostName
    End Function

    Public Shared Function funServerIPs() As String()
        ' If anything below throws, this one-element array comes back with its only element
        ' Nothing. On success it is resized to one entry per address that DNS returns.
        Dim strIPs(0) As String
        Try
            ' A Nothing name also equals "" in Visual Basic, so the first call fetches the name
            ' from the server.
            If PrpServerMachineName = "" Then PrpServerMachineName = funServerHostName()
            Dim ips() As System.Net.IPAddress = System.Net.Dns.GetHostAddresses(PrpServerMachineName)
            ReDim strIPs(ips.Length - 1)
            For i As Integer = 0 To ips.Length - 1
                strIPs(i) = ips(i).ToString
            Next
        Catch ex As Exception
        End Try
        Return strIPs
    End Function

    Public Shared Function funServerIPEx() As String
        Dim cmdGetServerIP As New SqlCommand("", PrpCnnTS)
        Dim serverIP As String = ""
        Dim result As Object

        ' isnull maps a NULL value to "", and a missing row makes ExecuteScalar return Nothing, so
        ' both cases return "".
        cmdGetServerIP.CommandText = "SELECT isnull(SettingValue, '') FROM pub.tblSettings WHERE (SettingKey = 'ServerIP')"
        result = cmdGetServerIP.ExecuteScalar
        If result IsNot Nothing Then
            Try
                serverIP = result.ToString
            Catch ex As Exception
            End Try
        End If
        Return serverIP
    End Function

    Public Shared Function funServicePort() As Int32
        Dim port As Int32 = SERVICE_PORT_DEFAULT
        Dim cmdGetServicePort As New SqlCommand("", PrpCnnTS)
        Dim result As Object

        cmdGetServicePort.CommandText = "SELECT SettingValue FROM pub.tblSettings WHERE SettingKey = 'ServicePortNumber'"
        result = cmdGetServicePort.ExecuteScalar
        ' A missing row keeps 5000. A NULL value or non-numeric text makes the conversion throw,
        ' which is swallowed, so 5000 is kept then too; "8080" returns 8080.
        If result IsNot Nothing Then
            Try
                port = Convert.ToUInt32(result)
            Catch ex As Exception
            End Try
        End If
        Return port
    End Function

#End Region

End Class
