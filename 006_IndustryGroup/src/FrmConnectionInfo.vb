' Collects a SQL Server connection (server, user, password, company and branch), checks it and
' stores it in an encrypted file that Load reads back. Each combo list ends with a "<Reload ...>"
' entry, and picking that last entry refills the list from the server. A list that is empty fills
' itself the first time it drops down. Companies come from database names with three
' underscore-separated parts, and branches come from four-part names for the chosen company. OK
' connects to the composed branch database and saves the settings only if that succeeds.
Imports System.Data.Sql
Imports System.IO

Public Class FrmConnectionInfo

#Region "Functions"

    ''' <summary>
    ''' Returns False when the server name or user name is blank or whitespace, after showing a stop
    ''' message and focusing that control. The password may be empty.
    ''' </summary>
    Private Function funParametersIsOK() As Boolean
        Dim RetValue As Boolean = False
        If cmbServerName.Text.Trim = "" Then
            MessageBox.Show("نام سرور درست نیست", "", MessageBoxButtons.OK, MessageBoxIcon.Stop)
            cmbServerName.Focus()
            Exit Function
        End If

        If txtUserName.Text.Trim = "" Then
            MessageBox.Show("نام کابری درست نیست", "", MessageBoxButtons.OK, MessageBoxIcon.Stop)
            txtUserName.Focus()
            Exit Function
        End If

        RetValue = True
        Return RetValue
    End Function

#End Region

#Region "Sub Routine"

    Private Sub subFillServerCombo()
        Dim SQLInstance As SqlDataSourceEnumerator = SqlDataSourceEnumerator.Instance
        Dim SQLDataTable As DataTable = SQLInstance.GetDataSources

        cmbServerName.Items.Clear()
        ' A row with ServerName "DB1" and InstanceName "SQLEXPRESS" gives "DB1\SQLEXPRESS". A row
        ' whose InstanceName is DBNull gives just "DB1".
        For Row As Integer = 0 To SQLDataTable.Rows.Count - 1
            'Add server with instance name
            cmbServerName.Items.Add(SQLDataTable.Rows(Row)("ServerName") & IIf(Not SQLDataTable.Rows(Row)("InstanceName") Is DBNull.Value, "\" & SQLDataTable.Rows(Row)("InstanceName"), ""))
        Next Row
        ' The reload entry is appended last even when no server was found. Every handler treats
        ' the last index as a reload, so nothing may be added after it.
        cmbServerName.Items.Add("<Reload ...>")
        ' The selection is cleared and the text is set to the local machine name, so a refill
        ' never leaves the box blank. Callers then select index 0 if servers were found.
        cmbServerName.SelectedIndex = -1
        cmbServerName.Text = My.Computer.Name
    End Sub

    Private Sub subFillCompCombo()
        cmbCompDB.Items.Clear()
        Dim Comps As List(Of String) = ClsDB.funGetTSDatabases(cmbServerName.Text, _
                                                               txtUserName.Text, txtPassword.Text)
        ' A Nothing or empty result leaves only the reload entry in the list.
        If (Not Comps Is Nothing) AndAlso Comps.Count > 0 Then
            For i As Integer = 0 To Comps.Count - 1
                ' Only names with exactly three parts count, and their middle part is shown. For
                ' example, "A_B_C" adds "B", while four-part names are left to subFillBnchCombo.
                If Comps(i).Split("_"c).Length = 3 Then
                    cmbCompDB.Items.Add(Comps(i).Split("_"c)(1))
                End If
            Next
        End If
        cmbCompDB.Items.Add("<Reload ...>")
        ' Branches belong to a company, so rebuilding the company list empties the branch list.
        ' Its DropDown handler then refetches it.
        cmbBnchDB.Items.Clear()
    End Sub

    Private Sub subFillBnchCombo()
        cmbBnchDB.Items.Clear()
        Dim Comps As List(Of String) = ClsDB.funGetTSDatabases(cmbServerName.Text, _
                                                               txtUserName.Text, txtPassword.Text)
        If (Not Comps Is Nothing) AndAlso Comps.Count > 0 Then
            For i As Integer = 0 To Comps.Count - 1
                If Comps(i).Contains("_") Then
                    ' A name qualifies only if it has four parts, its second part equals the
                    ' company text and its last part is "0000". The third part becomes the branch.
                    ' With company "12", "TS_12_05_0000" adds "05", but "TS_12_05_0001" and
                    ' "TS_13_05_0000" are skipped. The first part is not checked.
                    If Comps(i).Split("_"c).Length = 4 Then
                        If Comps(i).Split("_"c)(1) = cmbCompDB.Text Then
                            If Comps(i).Split("_"c)(3) = "0000" Then
                                cmbBnchDB.Items.Add(Comps(i).Split("_"c)(2))
                            End If
                        End If
                    End If
                End If
            Next
        End If
        cmbBnchDB.Items.Add("<Reload ...>")
    End Sub

    ''' <summary>
    ''' A missing file leaves the designer defaults. The file holds five fields, separated by CR (as
    ''' subSaveConnectionInfo writes them) or CR LF, in the order server, user, password, company,
    ''' branch. With fewer fields the indexing throws, and Frm_Load ignores that.
    ''' </summary>
    Private Sub subLoadConnectionInfo(ByVal FileName As String)
        If System.IO.File.Exists(FileName) = False Then
            Exit Sub
        End If
        Dim strConnectionInfo As String = ClsSecurity.funDecryptTextFile(FileName)
        cmbServerName.Text = strConnectionInfo.Split({vbCrLf, vbCr}, StringSplitOptions.None)(0)
        ' Setting the user and password raises their TextChanged handlers, which clear cmbCompDB.
        ' The saved company must therefore be added only after these two lines.
        txtUserName.Text = strConnectionInfo.Split({vbCrLf, vbCr}, StringSplitOptions.None)(1)
        txtPassword.Text = strConnectionInfo.Split({vbCrLf, vbCr}, StringSplitOptions.None)(2)
        cmbCompDB.Items.Add(strConnectionInfo.Split({vbCrLf, vbCr}, StringSplitOptions.None)(3))
        cmbBnchDB.Items.Add(strConnectionInfo.Split({vbCrLf, vbCr}, StringSplitOptions.None)(4))
        ' Both are selected with their handlers off: each handler takes its list's last entry for
        ' "<Reload ...>" and would refill the list from the server.
        RemoveHandler cmbCompDB.SelectedIndexChanged, AddressOf cmbCompDB_SelectedIndexChanged
        RemoveHandler cmbBnchDB.SelectedIndexChanged, AddressOf cmbBnchDB_SelectedIndexChanged
        cmbCompDB.SelectedIndex = 0
        cmbBnchDB.SelectedIndex = 0
        AddHandler cmbCompDB.SelectedIndexChanged, AddressOf cmbCompDB_SelectedIndexChanged
        AddHandler cmbBnchDB.SelectedIndexChanged, AddressOf cmbBnchDB_SelectedIndexChanged

    End Sub

    Private Sub subSaveConnectionInfo(ByVal FileName As String)
        ' Fields are joined with a bare CR, in the order subLoadConnectionInfo reads them. A value
        ' that itself contains a line break would shift every later field.
        Dim strConnectionInfo As String = cmbServerName.Text
        strConnectionInfo += ChrW(13) & txtUserName.Text
        strConnectionInfo += ChrW(13) & txtPassword.Text
        strConnectionInfo += ChrW(13) & cmbCompDB.Text
        strConnectionInfo += ChrW(13) & cmbBnchDB.Text

        ' The plain text is written under FileName, encrypted into FileName plus
        ' ENCRYPT_EXTENSION, and then deleted. The old encrypted file is removed first, and
        ' File.Delete does nothing when it does not exist.
        File.WriteAllText(FileName, strConnectionInfo)
        File.Delete(FileName & ClsConnection.ENCRYPT_EXTENSION)

        ClsSecurity.funEncryptTextFile(FileName, FileName & ClsConnection.ENCRYPT_EXTENSION)
        File.Delete(FileName)
    End Sub

#End Region

#Region "Handles"

    Private Sub Frm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' A missing or unreadable file, or one with fewer than five fields, is ignored here.
            ' Fields assigned before a failure keep the values read.
            subLoadConnectionInfo(ClsConnection.INDUSTRY_CNN_INF & ClsConnection.ENCRYPT_EXTENSION)
        Catch ex As Exception

        End Try
        txtUserName.Enabled = True
        txtPassword.Enabled = True
    End Sub

    Private Sub Frm_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        ' Without a saved file, the server box defaults to the local machine name.
        If Not File.Exists(ClsConnection.INDUSTRY_CNN_INF & ClsConnection.ENCRYPT_EXTENSION) Then cmbServerName.Text = My.Computer.Name
        txtPassword.Focus()
    End Sub

    Private Sub cmbServerName_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbServerName.SelectedIndexChanged
        ' This handles selections made while the list is closed, such as arrow keys or code. Picks
        ' made in the open list go through cmbServer_DropDownClosed. A reload re-enumerates
        ' servers and empties the company list, because that list belonged to the old server.
        If Not cmbServerName.DroppedDown Then
            If cmbServerName.SelectedIndex = cmbServerName.Items.Count - 1 Then
                subFillServerCombo()
                If cmbServerName.Items.Count > 1 Then cmbServerName.SelectedIndex = 0
                cmbCompDB.Items.Clear()
                cmbCompDB.SelectedIndex = -1
            End If
        End If
    End Sub

    Private Sub txtUserName_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtUserName.TextChanged
        ' The company list is kept until emptied, because its DropDown fills it only when
        ' Items.Count is 0. Clearing it here forces a refetch with the new credentials. The
        ' password handler below does the same.
        cmbCompDB.Items.Clear()
        cmbCompDB.SelectedIndex = -1
    End Sub

    Private Sub txtPassword_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPassword.TextChanged
        cmbCompDB.Items.Clear()
        cmbCompDB.SelectedIndex = -1
    End Sub

    Private Sub cmbServerName_DropDown(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbServerName.DropDown
        If Not cmbServerName.DroppedDown Then
            ' Only an empty list is filled. The first drop-down enumerates servers, and later ones
            ' reuse that list until the reload entry is picked.
            If cmbServerName.Items.Count = 0 Then
                subFillServerCombo()
                ' Index 0 is picked only when a server was found besides the reload entry.
                If cmbServerName.Items.Count > 1 Then cmbServerName.SelectedIndex = 0
            End If
        End If
    End Sub

    Private Sub cmbServer_DropDownClosed(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbServerName.DropDownClosed
        ' The condition is also true for an empty list with no selection, since both sides are
        ' then -1.
        If cmbServerName.SelectedIndex = cmbServerName.Items.Count - 1 Then
            subFillServerCombo()
            If cmbServerName.Items.Count > 1 Then cmbServerName.SelectedIndex = 0
            cmbServerName.Focus()
        End If
    End Sub

    Private Sub cmbCompDB_DropDown(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbCompDB.DropDown
        If Not cmbCompDB.DroppedDown Then
            If cmbCompDB.Items.Count = 0 Then
                subFillCompCombo()
                If cmbCompDB.Items.Count > 1 Then
                    cmbCompDB.SelectedIndex = 0
                End If
            End If
        End If
    End Sub

    Private Sub cmbCompDB_DropDownClosed(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbCompDB.DropDownClosed
        ' Closing the list on the reload entry refetches the companies, which also empties the
        ' branch list.
        If cmbCompDB.SelectedIndex = cmbCompDB.Items.Count - 1 Then
            subFillCompCombo()
            If cmbCompDB.Items.Count > 1 Then
                cmbCompDB.SelectedIndex = 0
            End If
        End If
    End Sub

    Private Sub cmbCompDB_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbCompDB.SelectedIndexChanged
        ' With an empty list, SelectedIndex and Count - 1 are both -1. Without this guard, an
        ' empty list would count as a reload pick.
        If cmbCompDB.Items.Count > 0 Then
            If cmbCompDB.SelectedIndex = cmbCompDB.Items.Count - 1 Then
                subFillCompCombo()
                If cmbCompDB.Items.Count > 1 Then cmbCompDB.SelectedIndex = 0
            End If
            Try
                subFillBnchCombo()
                ' Count 2 means exactly one branch plus the reload entry, so that branch is chosen
                ' automatically; otherwise the user must choose. Errors while fetching branches
                ' are swallowed.
                If cmbBnchDB.Items.Count = 2 Then
                    cmbBnchDB.SelectedIndex = 0
                Else
                    cmbBnchDB.SelectedIndex = -1
                End If
            Catch ex As Exception

            End Try
        End If
    End Sub

    Private Sub cmbBnchDB_DropDown(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbBnchDB.DropDown
        If Not cmbBnchDB.DroppedDown Then
            ' The fill filters by the text currently shown in cmbCompDB. An empty company text
            ' matches only names whose second part is empty.
            If cmbBnchDB.Items.Count = 0 Then
                subFillBnchCombo()
                If cmbBnchDB.Items.Count > 1 Then
                    cmbBnchDB.SelectedIndex = 0
                End If
            End If
        End If
    End Sub

    Private Sub cmbBnchDB_DropDownClosed(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbBnchDB.DropDownClosed
        If cmbBnchDB.SelectedIndex = cmbBnchDB.Items.Count - 1 Then
            subFillBnchCombo()
            If cmbBnchDB.Items.Count > 1 Then
                cmbBnchDB.SelectedIndex = 0
            End If
        End If
    End Sub

    Private Sub cmbBnchDB_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbBnchDB.SelectedIndexChanged
        ' This uses the same empty-list guard as cmbCompDB_SelectedIndexChanged, but no dependent
        ' list is refreshed.
        If cmbBnchDB.Items.Count > 0 Then
            If cmbBnchDB.SelectedIndex = cmbBnchDB.Items.Count - 1 Then
                subFillBnchCombo()
                If cmbBnchDB.Items.Count > 1 Then cmbBnchDB.SelectedIndex = 0
            End If
        End If
    End Sub

    Private Sub btnConnect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnTestConnection.Click
        ' Only an exactly empty server name is rejected here. A name of only whitespace reaches
        ' funParametersIsOK below.
        If cmbServerName.Text = "" Then
            MessageBox.Show("نام سرور نامعتبر است", "", MessageBoxButtons.OK, MessageBoxIcon.Stop)
            Exit Sub
        End If

        Try
            ' Convert.ToInt32 throws on text such as "", "abc" or a number outside the Int32
            ' range, and that becomes a stop message.
            Convert.ToInt32(txtPortNumber.Text)
        Catch ex As Exception
            MessageBox.Show("شماره پورت نامعتبر است", "", MessageBoxButtons.OK, MessageBoxIcon.Stop)
            Exit Sub
        End Try

        Dim tmpCursor As Cursor = Me.Cursor
        Me.Cursor = Cursors.WaitCursor
        ' The form is disabled during the connection attempt. Finally restores it and the saved
        ' cursor even when the exception is rethrown.
        Me.Enabled = False
        Try
            Dim strUser As String = "", strPassword As String = ""
            strUser = txtUserName.Text
            strPassword = txtPassword.Text

            If funParametersIsOK() Then
                ' Connecting to "master" tests only the server and credentials, not the chosen
                ' company or branch database.
                If ClsDB.funCanConnectToDB(cmbServerName.Text, _
                                           "master", _
                                           strUser, _
                                           strPassword) Then
                    MessageBox.Show("اتصال برقرار شد", "", MessageBoxButtons.OK)
                Else
                    MessageBox.Show("اتصال موفق نبود", "", MessageBoxButtons.OK, MessageBoxIcon.Stop)
                End If
            End If
        Catch ex As Exception
            Throw ex
        Finally
            Me.Enabled = True
            Me.Cursor = tmpCursor
        End Try

    End Sub

    Private Sub btnOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOk.Click
        Dim tmpCursor As Cursor = Me.Cursor
        Me.Cursor = Cursors.WaitCursor
        Me.Enabled = False
        Try
            ' The database name is "TS_" + company + "_" + branch + "_0000". For example, company
            ' "12" and branch "05" give "TS_12_05_0000", a name subFillBnchCombo accepts. Settings
            ' are saved only after this connection succeeds. With no Catch, a connection exception
            ' propagates once Finally has run.
            If ClsDB.funCanConnectToDB(cmbServerName.Text, _
                                       "TS_" & cmbCompDB.Text & "_" & cmbBnchDB.Text & "_0000", _
                                       txtUserName.Text, _
                                       txtPassword.Text) Then
                subSaveConnectionInfo(ClsConnection.INDUSTRY_CNN_INF)
                Me.Enabled = True
                Me.Close()
            Else
                MessageBox.Show("اطلاعات درست نیست. اتصال انجام نشد", "", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
        Finally
            Me.Enabled = True
            Me.Cursor = tmpCursor
        End Try
    End Sub

    Private Sub btnExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExit.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Enter moves focus along password, company, branch, then OK. This last step only focuses OK
    ''' and does not press it.
    ''' </summary>
    Private Sub cmbBnchDB_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles cmbBnchDB.KeyDown
        If e.KeyCode = Keys.Enter Then
            btnOk.Focus()
        End If
    End Sub

    Private Sub txtPassword_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtPassword.KeyDown
        If e.KeyCode = Keys.Enter Then
            cmbCompDB.Focus()
        End If
    End Sub

    Private Sub cmbCompDB_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles cmbCompDB.KeyDown
        If e.KeyCode = Keys.Enter Then
            cmbBnchDB.Focus()
        End If
    End Sub

#End Region

End Class
