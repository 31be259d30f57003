' Acts as a launcher for a chosen database. On load it reads the shared connection settings and
' lists the available databases. On OK it prepares a folder for the selected database and starts
' industry.exe from there. The server, user and password that ClsConnection reads at load are
' reused when OK writes the connection file, so Load must run first. Only a newly created folder
' is filled with the application files and an encrypted connection file; an existing folder is
' used as it is.
Imports System.IO

Public Class FrmMain

    Private Sub FrmMain_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Call ClsConnection.subReadConnectionInfo()
        Dim _lstDatabases As List(Of ClsDatabase)
        _lstDatabases = ClsDB.funGetDatabases()
        Dim _Database As ClsDatabase
        For Each _Database In _lstDatabases
            cmbDatabases.Items.Add(_Database)
        Next
        ' The items are ClsDatabase objects, so the combo shows each one's NativeName and uses its
        ' DBName as the value.
        cmbDatabases.DisplayMember = "NativeName"
        cmbDatabases.ValueMember = "DBName"

        If cmbDatabases.Items.Count > 0 Then
            cmbDatabases.SelectedIndex = 0
        End If

    End Sub

    Private Sub btnOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOk.Click
        Me.Cursor = Cursors.WaitCursor
        Try
            Dim _Database As ClsDatabase
            _Database = cmbDatabases.SelectedItem
            If _Database Is Nothing Or _Database Is DBNull.Value Then Exit Sub


            ' GetDirectoryName of the application directory gives its parent, so each database
            ' folder sits beside the application folder.
            Dim _BasePath As String = Path.GetDirectoryName(My.Application.Info.DirectoryPath)
            Dim _CurrentUserPath As String = _BasePath + "\" + _Database.DBName
            Dim _strAppFileName As String
            Dim _IsNewPath As Boolean = False
            If Not Directory.Exists(_CurrentUserPath) Then
                Directory.CreateDirectory(_CurrentUserPath)
                _IsNewPath = True
            End If

            'Copy files and required files
            If _IsNewPath Then
                ' Files are copied only when the folder was just created. A failed copy is
                ' reported and the loop moves on to the next file.
                For Each _strAppFileName In Directory.GetFiles(My.Application.Info.DirectoryPath)
                    Try
                        File.Copy(_strAppFileName, _CurrentUserPath + "\" + Path.GetFileName(_strAppFileName))
                    Catch ex As Exception
                        MessageBox.Show("فایل <" + Path.GetFileName(_strAppFileName) + "> کپی نشد")
                    End Try
                Next

                Try
                    Dim FileName As String = ClsConnection.INDUSTRY_CNN_INF
                    Dim _str As String
                    _str = ClsConnection.PrpServerName
                    _str = _str + vbCr + ClsConnection.PrpSqlUserName
                    _str = _str + vbCr + ClsConnection.PrpSqlPassword
                    ' DBName needs at least three underscore-separated parts. For a_b_c the file
                    ' gets b and then c. A name with fewer parts throws, and the catch below
                    ' handles it.
                    _str = _str + vbCr + _Database.DBName.Split("_"c)(1)
                    _str = _str + vbCr + _Database.DBName.Split("_"c)(2)

                    File.WriteAllText(_CurrentUserPath + "\" + FileName, _str)
                    ' Any encrypted file already copied in is removed first. The plain text is
                    ' then encrypted into that name and deleted, so only the encrypted form
                    ' remains.
                    File.Delete(_CurrentUserPath + "\" + FileName + ClsConnection.ENCRYPT_EXTENSION)
                    ClsSecurity.funEncryptTextFile(_CurrentUserPath + "\" + FileName, _CurrentUserPath + "\" + FileName + ClsConnection.ENCRYPT_EXTENSION)
                    File.Delete(_CurrentUserPath + "\" + FileName)
                Catch ex As Exception
                    MessageBox.Show("فایل <ts_ici.dll> ایجاد نشد")
                End Try
            End If

            If Directory.Exists(_CurrentUserPath) Then
                If File.Exists(_CurrentUserPath + "\" + "industry.exe") Then
                    Try
                        Directory.SetCurrentDirectory(_CurrentUserPath)

                        ' The application ends right after this Try block, whether or not Shell
                        ' started the program.
                        Call Shell(_CurrentUserPath & "\" & "industry.exe", AppWinStyle.NormalFocus)
                    Catch ex As Exception

                    End Try
                    End
                Else
                    Windows.Forms.MessageBox.Show("فایل industry.exe موجود نیست", "خطا", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1, MessageBoxOptions.RtlReading)
                End If


            End If

        Finally
            ' This runs on every exit path, including the early Exit Sub when nothing is selected.
            Me.Cursor = Cursors.Default

        End Try
    End Sub

End Class
