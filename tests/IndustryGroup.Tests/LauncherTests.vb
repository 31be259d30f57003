Imports System.Reflection
Imports IndustryGroup

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>The launcher's jobs against the SQL Server stand-in: forms in this process, End paths as a process.</summary>
Public Class LauncherTests
    Implements IDisposable

    ''' <summary>
    ''' A GUID-named root per test. It becomes the current directory, and launcher folders and
    ''' company folders are created under it.
    ''' </summary>
    ReadOnly root As String = Path.Combine(Path.GetTempPath(), "launcher-" & Guid.NewGuid().ToString("N"))
    ''' <summary>
    ''' TS/pub lists two databases, one of them with an empty native name. TS_Acme_01, TS_Acme_02
    ''' and Other each get a dbo schema, and TS_Acme_01_0000 gets a pub settings table.
    ''' </summary>
    ReadOnly server As New SqlStandIn(New Dictionary(Of String, String) From {
        {"TS/pub", "CREATE TABLE tblDatabases(DBName TEXT, NativeName TEXT); INSERT INTO tblDatabases VALUES ('TS_Acme_01', 'شرکت آکمه'), ('TS_Acme_02', '');"},
        {"TS_Acme_01/dbo", "CREATE TABLE tblInfo(Name TEXT);"},
        {"TS_Acme_02/dbo", "CREATE TABLE tblInfo(Name TEXT);"},
        {"TS_Acme_01_0000/pub", "CREATE TABLE tblSettings(SettingKey TEXT, SettingValue TEXT);"},
        {"Other/dbo", "CREATE TABLE tblInfo(Name TEXT);"}})
    ''' <summary>
    ''' Field initializers run before the constructor body, so this still records the folder in use
    ''' before the change to root; Dispose restores it.
    ''' </summary>
    ReadOnly startFolder As String = Directory.GetCurrentDirectory()
    Dim program As Process

    Public Sub New()
        Directory.CreateDirectory(root)
        ' The launcher reads and writes TS_ICI.Dll by relative path, as the relative File calls in
        ' the tests show, so root must be the current directory.
        Directory.SetCurrentDirectory(root)
    End Sub

    Private Function Saved(ByVal password As String) As String
        ' Five values joined by a carriage return, in this order: server, login, password, company
        ' "Acme" and branch "01".
        Return String.Join(ControlChars.Cr, {server.Server, SqlStandIn.Login, password, "Acme", "01"})
    End Function

    ''' <summary>Writes TS_ICI.Dll into the folder, encrypted by the launcher's own ClsSecurity.</summary>
    Private Sub WriteConnectionFile(ByVal folder As String, ByVal password As String, Optional ByVal lineEnd As String = ControlChars.Cr)
        ' The plain file is written first, with the chosen line end, and then encrypted; CrLf lets
        ' a test check that the reader accepts either ending.
        File.WriteAllText(Path.Combine(folder, "TS_ICI"), Saved(password).Replace(ControlChars.Cr, lineEnd))
        ClsSecurity.funEncryptTextFile(Path.Combine(folder, "TS_ICI"), Path.Combine(folder, "TS_ICI.Dll"))
        ' Only the encrypted TS_ICI.Dll is left in the folder.
        File.Delete(Path.Combine(folder, "TS_ICI"))
    End Sub

    ''' <summary>A launcher folder holding the built launcher and, if asked, industry.exe.</summary>
    Private Function Launcher(ByVal withIndustry As Boolean) As String
        Dim folder As String = Path.Combine(root, "launcher")
        Directory.CreateDirectory(folder)
        ' Copies every file of the launcher's net48 build output, so that the copied
        ' IndustryGroup.exe finds its dependencies beside it.
        For Each file As String In Directory.GetFiles(BuildOutput("006_IndustryGroup/src", "net48"))
            IO.File.Copy(file, Path.Combine(folder, Path.GetFileName(file)))
        Next
        ' The industry.exe copied here is built from stubs/Industry.
        If withIndustry Then IO.File.Copy(Path.Combine(BuildOutput("stubs/Industry", "net48"), "industry.exe"), Path.Combine(folder, "industry.exe"))
        Return folder
    End Function

    Private Shared Function Control(Of T)(ByVal form As Form, ByVal name As String) As T
        ' Reads the form's non-public instance property of that name, since VB exposes WithEvents
        ' controls as properties.
        Return CType(form.GetType().GetProperty(name, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(form, Nothing), T)
    End Function

    Private Shared Sub DropDown(ByVal combo As ComboBox)
        ' Calls the protected OnDropDown, which raises the DropDown event without opening the
        ' list.
        GetType(ComboBox).GetMethod("OnDropDown", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(combo, {EventArgs.Empty})
    End Sub

    ''' <summary>Closes each message box the code shows and keeps its text.</summary>
    Private Class MessageWatcher
        Implements IDisposable
        ''' <summary>
        ''' Message texts, in the order the boxes appeared.
        ''' </summary>
        Public ReadOnly Texts As New List(Of String)
        ''' <summary>
        ''' A Windows Forms timer. It ticks on the UI thread whenever messages are pumped, including
        ''' inside a modal message box's own loop, which is how it can close boxes that the code
        ''' under test waits on.
        ''' </summary>
        ReadOnly timer As New Timer With {.Interval = 100}

        Public Sub New()
            AddHandler timer.Tick, AddressOf Tick
            timer.Start()
        End Sub

        Private Sub Tick(ByVal sender As Object, ByVal e As EventArgs)
            ' The list is copied first because closing a form changes OpenForms while it is being
            ' enumerated.
            For Each form As Form In Application.OpenForms.Cast(Of Form)().ToList()
                If form.GetType().Name = "MessageBoxForm" AndAlso form.Visible Then
                    ' The text is read from the message box form's private msgbox_text field
                    ' before the form is closed.
                    Texts.Add(CStr(form.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(form)))
                    form.Close()
                End If
            Next
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            timer.Dispose()
        End Sub
    End Class

    Private Function OpenDialog(ByVal serverName As String, ByVal password As String) As FrmConnectionInfo
        ' Shown modeless so that the test can set its fields and click its buttons.
        Dim dialog As New FrmConnectionInfo
        dialog.Show()
        Control(Of ComboBox)(dialog, "cmbServerName").Text = serverName
        Control(Of TextBox)(dialog, "txtUserName").Text = SqlStandIn.Login
        Control(Of TextBox)(dialog, "txtPassword").Text = password
        Return dialog
    End Function

    <Fact>
    Public Sub TheDialogListsCompaniesAndBranchesFromTheServer()
        Dim dialog As FrmConnectionInfo = OpenDialog(server.Server, SqlStandIn.Password)
        Dim company As ComboBox = Control(Of ComboBox)(dialog, "cmbCompDB")
        DropDown(company)
        ' The two TS_Acme databases each give "Acme", Other gives no entry, and "<Reload ...>" is
        ' always the last item.
        Assert.Equal({"Acme", "Acme", "<Reload ...>"}, company.Items.Cast(Of String)())
        ' Dropping down the company list has also filled the branch list and selected its first
        ' branch.
        Assert.Equal({"01", "<Reload ...>"}, Control(Of ComboBox)(dialog, "cmbBnchDB").Items.Cast(Of String)())
        Assert.Equal("01", Control(Of ComboBox)(dialog, "cmbBnchDB").Text)
        dialog.Close()
    End Sub

    <Fact>
    Public Sub PickingReloadWithNothingToListLeavesNothingSelected()
        Dim dialog As FrmConnectionInfo = OpenDialog(server.Server, SqlStandIn.Password)
        ' With the user name cleared, nothing is listed in either combo box.
        Control(Of TextBox)(dialog, "txtUserName").Text = ""
        For Each name As String In {"cmbCompDB", "cmbBnchDB"}
            Dim combo As ComboBox = Control(Of ComboBox)(dialog, name)
            DropDown(combo)
            ' Choosing index 0, the reload entry, reloads the list; when the list holds only that
            ' entry, the selection is cleared to -1.
            combo.SelectedIndex = 0
            Assert.Equal({"<Reload ...>"}, combo.Items.Cast(Of String)())
            Assert.Equal(-1, combo.SelectedIndex)
        Next
        dialog.Close()
    End Sub

    <Fact>
    Public Sub TheDialogOpensOnTheSavedConnectionAndSavesItAgain()
        ' The file is written with CrLf line ends; after OK it is compared with Saved, whose ends
        ' are CR, so it must have been written again.
        WriteConnectionFile(root, SqlStandIn.Password, ControlChars.CrLf)
        Dim dialog As New FrmConnectionInfo
        Using watcher As New MessageWatcher
            dialog.Show()
            ' Lets the form's load work run before the fields are checked.
            Application.DoEvents()
            Assert.Equal(server.Server, Control(Of ComboBox)(dialog, "cmbServerName").Text)
            Assert.Equal(SqlStandIn.Login, Control(Of TextBox)(dialog, "txtUserName").Text)
            Control(Of Button)(dialog, "btnOk").PerformClick()
            ' An empty list means no message box appeared while saving.
            Assert.Empty(watcher.Texts)
        End Using
        Assert.Equal(Saved(SqlStandIn.Password), ClsSecurity.funDecryptTextFile("TS_ICI.Dll"))
    End Sub

    <Fact>
    Public Sub AnEmptyUserNameLogsInWithWindowsAuthentication()
        ' With no user name, funGetConnectionString builds a string that asks for integrated
        ' security.
        Assert.True(New Data.SqlClient.SqlConnectionStringBuilder(ClsConnection.funGetConnectionString(server.Server, "master")).IntegratedSecurity)
    End Sub

    <Fact>
    Public Sub TestConnectionChecksItsFieldsThenLogsInToMaster()
        Dim dialog As FrmConnectionInfo = OpenDialog("", SqlStandIn.Password)
        Dim test As Button = Control(Of Button)(dialog, "btnTestConnection")
        Using watcher As New MessageWatcher
            ' Five clicks: empty server, non-numeric port, blank user name, correct login, then
            ' wrong password. Each click adds one message, in the order asserted below.
            test.PerformClick()
            Control(Of ComboBox)(dialog, "cmbServerName").Text = server.Server
            Control(Of TextBox)(dialog, "txtPortNumber").Text = "port"
            test.PerformClick()
            Control(Of TextBox)(dialog, "txtPortNumber").Text = "1433"
            Control(Of TextBox)(dialog, "txtUserName").Text = " "
            test.PerformClick()
            Control(Of TextBox)(dialog, "txtUserName").Text = SqlStandIn.Login
            test.PerformClick()
            Control(Of TextBox)(dialog, "txtPassword").Text = "wrong"
            test.PerformClick()
            ' Only the fourth message reports a connection that worked.
            Assert.Equal({"نام سرور نامعتبر است", "شماره پورت نامعتبر است", "نام کابری درست نیست", "اتصال برقرار شد", "اتصال موفق نبود"}, watcher.Texts)
        End Using
        dialog.Close()
    End Sub

    <Fact>
    Public Sub SaveAndEnterWritesTheEncryptedFileAndCloses()
        Dim dialog As FrmConnectionInfo = OpenDialog(server.Server, SqlStandIn.Password)
        ' Filling the company and branch lists gives OK a selection to save.
        DropDown(Control(Of ComboBox)(dialog, "cmbCompDB"))
        Control(Of Button)(dialog, "btnOk").PerformClick()
        ' Pumps the pending close so that the dialog is disposed before the check.
        Application.DoEvents()
        Assert.True(dialog.IsDisposed, "the dialog closed")
        Assert.False(File.Exists("TS_ICI"))
        Dim encrypted As Byte() = File.ReadAllBytes("TS_ICI.Dll")
        ' The password must not appear as plain text in the encrypted bytes.
        Assert.DoesNotContain(SqlStandIn.Password, Text.Encoding.UTF8.GetString(encrypted))
        Assert.Equal(Saved(SqlStandIn.Password), ClsSecurity.funDecryptTextFile("TS_ICI.Dll"))
    End Sub

    <Fact>
    Public Sub AFailedLoginOnSaveSaysSoAndWritesNothingThenExitCloses()
        Dim dialog As FrmConnectionInfo = OpenDialog(server.Server, SqlStandIn.Password)
        DropDown(Control(Of ComboBox)(dialog, "cmbCompDB"))
        Control(Of TextBox)(dialog, "txtPassword").Text = "wrong"
        Using watcher As New MessageWatcher
            Control(Of Button)(dialog, "btnOk").PerformClick()
            Assert.Equal({"اطلاعات درست نیست. اتصال انجام نشد"}, watcher.Texts)
        End Using
        ' A failed login leaves the dialog open and writes no file.
        Assert.True(dialog.Visible, "the dialog stays open")
        Assert.False(File.Exists("TS_ICI.Dll"))
        Control(Of Button)(dialog, "btnExit").PerformClick()
        Application.DoEvents()
        Assert.True(dialog.IsDisposed, "the dialog closed")
    End Sub

    <Fact>
    Public Sub TheConnectionFileRoundTripsThroughItsEncryption()
        File.WriteAllText("plain", "server" & ControlChars.Cr & "user")
        ClsSecurity.funEncryptTextFile("plain", "secret")
        ' The encrypted bytes differ from the plain ones, and decryption restores the text
        ' exactly, CR included.
        Assert.NotEqual(File.ReadAllBytes("plain"), File.ReadAllBytes("secret"))
        Assert.Equal("server" & ControlChars.Cr & "user", ClsSecurity.funDecryptTextFile("secret"))
    End Sub

    <Fact>
    Public Sub TheMainWindowReadsTheSavedLoginAndListsCompaniesByNativeName()
        WriteConnectionFile(root, SqlStandIn.Password)
        Dim main As New FrmMain
        main.Show()
        ' Opening the main window loads the saved server and branch into ClsConnection's shared
        ' properties.
        Assert.Equal(server.Server, ClsConnection.PrpServerName)
        Assert.Equal("01", ClsConnection.PrpBranchName)
        Dim databases As ComboBox = Control(Of ComboBox)(main, "cmbDatabases")
        ' TS_Acme_02 has an empty native name, so its database name is shown instead. Only the
        ' rows of tblDatabases are listed.
        Assert.Equal({"شرکت آکمه", "TS_Acme_02"}, databases.Items.Cast(Of ClsDatabase)().Select(Function(d) d.NativeName))
        Assert.Equal({"TS_Acme_01", "TS_Acme_02"}, databases.Items.Cast(Of ClsDatabase)().Select(Function(d) d.DBName))
        main.Close()
    End Sub

    <Fact>
    Public Sub EnterStartsIndustryInTheCompanysFolderAndCopiesOnlyTheFirstTime()
        ' Launches the copied launcher as a separate process under Mono, with industry.exe placed
        ' beside it.
        Dim folder As String = Launcher(True)
        WriteConnectionFile(folder, SqlStandIn.Password)
        Dim company As String = Path.Combine(root, "TS_Acme_01")
        For run As Integer = 1 To 2
            ' The first run creates root/TS_Acme_01 and copies the launcher and the connection
            ' file into it; the second run finds that folder already there.
            program = Start(Path.Combine(folder, "IndustryGroup.exe"), folder)
            ' Clicks at point (54, 45) of the login window, the same point the other Enter tests
            ' use.
            Click(WaitForWindow(program, "ورود به برنامه"), 54, 45)
            Assert.True(program.WaitForExit(20000))
            ' The industry log holds one line per start, so its line count must equal the run
            ' number.
            Assert.True(WaitFor(Function() File.Exists(Path.Combine(company, "industry.log")) AndAlso File.ReadAllLines(Path.Combine(company, "industry.log")).Length = run))
            If run = 1 Then
                Assert.True(File.Exists(Path.Combine(company, "IndustryGroup.exe")))
                Assert.Equal(Saved(SqlStandIn.Password), ClsSecurity.funDecryptTextFile(Path.Combine(company, "TS_ICI.Dll")))
                ' Deleted after the first run; it is still missing after the second run, which
                ' shows the copy happens only once.
                File.Delete(Path.Combine(company, "IndustryGroup.exe"))
            End If
        Next
        Assert.False(File.Exists(Path.Combine(company, "IndustryGroup.exe")))
        ' The second start also ran with the company folder as its working folder.
        Assert.EndsWith("started in " & company, File.ReadAllLines(Path.Combine(company, "industry.log"))(1))
    End Sub

    <Fact>
    Public Sub AConnectionFileWithCrLfLineEndsLogsInToo()
        Dim folder As String = Launcher(False)
        WriteConnectionFile(folder, SqlStandIn.Password, ControlChars.CrLf)
        program = Start(Path.Combine(folder, "IndustryGroup.exe"), folder)
        ' Reaching the login window shows that the CrLf file was read and the login succeeded.
        WaitForWindow(program, "ورود به برنامه")
    End Sub

    <Fact>
    Public Sub WithoutIndustryExeEnterSaysSo()
        Dim folder As String = Launcher(False)
        WriteConnectionFile(folder, SqlStandIn.Password)
        program = Start(Path.Combine(folder, "IndustryGroup.exe"), folder)
        Click(WaitForWindow(program, "ورود به برنامه"), 54, 45)
        ' Without industry.exe a message box with this title appears, and Enter closes it.
        PressEnter(WaitForWindow(program, "خطا"))
        ' The connection file is copied into the company folder before the start fails.
        Assert.True(File.Exists(Path.Combine(root, "TS_Acme_01", "TS_ICI.Dll")))
        ' The launcher keeps running after the failed start.
        Assert.False(program.HasExited)
    End Sub

    <Fact>
    Public Sub WithoutAGoodLoginTheDialogOpensThreeTimesThenTheWarningEnds()
        Dim folder As String = Launcher(False)
        ' With no connection file, the connection dialog opens instead of the login window.
        program = Start(Path.Combine(folder, "IndustryGroup.exe"), folder)
        For i As Integer = 1 To 3
            Dim dialog As String = WaitForWindow(program, "اتصال به پایگاه داده")
            ' The click at (40, 210) closes the dialog; a window with the same title but a
            ' different id shows that it opened again.
            Click(dialog, 40, 210)
            Assert.True(WaitFor(Function() FindWindow("اتصال به پایگاه داده") <> dialog))
        Next
        ' After three attempts a warning with this title appears, and closing it ends the program.
        PressEnter(WaitForWindow(program, "هشدار"))
        Assert.True(program.WaitForExit(20000))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' In-process forms are disposed so that none carry over into the next test.
        For Each form As Form In Application.OpenForms.Cast(Of Form)().ToList()
            form.Dispose()
        Next
        If program IsNot Nothing AndAlso Not program.HasExited Then program.Kill()
        ' The original directory is restored before root is deleted, so root is no longer the
        ' current directory when it is removed.
        Directory.SetCurrentDirectory(startFolder)
        server.Dispose()
        Directory.Delete(root, True)
    End Sub
End Class
