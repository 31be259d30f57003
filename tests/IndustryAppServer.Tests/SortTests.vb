Imports System.Text.RegularExpressions

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>IndustryAppServer.exe started as its users start it, against the SQL Server stand-in.</summary>
Public Class SortTests
    Implements IDisposable

    ''' <summary>
    ''' The same database name is used for both seeded schemas, inv and acc, and is passed to the
    ''' program as its database argument.
    ''' </summary>
    Const Database As String = "TS_Test_01_1402"
    ' Group (1, 1): document 1 is before 1402/01/01, 3 then 2 then 4 after it; group (2, 1): 6 then 5;
    ' header 7 has no details; group 125 is left out by the code's filter.
    Const Inventory As String =
        "CREATE TABLE tblStorageDocsHdr(ID INTEGER PRIMARY KEY, ProcessID INT, ProcessNo INT, FiscalYear INT, SerialNo INT, OldSerialNo INT, DocDate TEXT);" &
        "INSERT INTO tblStorageDocsHdr VALUES (1, 1, 1, 1402, 1, 1, '1401/12/20'), (2, 1, 1, 1402, 2, 2, '1402/02/10'), (3, 1, 1, 1402, 3, 3, '1402/01/15'), (4, 1, 1, 1402, 4, 4, '1402/03/01')," &
        " (5, 2, 1, 1402, 1, 1, '1402/05/01'), (6, 2, 1, 1402, 2, 2, '1402/04/01'), (7, 1, 1, 1402, 9, 9, '1402/06/01'), (8, 125, 1, 1402, 2, 2, '1402/01/02'), (9, 125, 1, 1402, 1, 1, '1402/02/02');" &
        "CREATE TABLE tblStorageDocsDtl(ID INTEGER PRIMARY KEY, ProcessID INT, ProcessNo INT, FiscalYear INT, SerialNo INT);" &
        "INSERT INTO tblStorageDocsDtl VALUES (1, 1, 1, 1402, 1), (2, 1, 1, 1402, 2), (3, 1, 1, 1402, 3), (4, 1, 1, 1402, 4), (5, 2, 1, 1402, 1), (6, 2, 1, 1402, 2), (8, 125, 1, 1402, 2), (9, 125, 1, 1402, 1);" &
        "CREATE TABLE tblTransferDocsHdr(ID INTEGER PRIMARY KEY, SerialNo INT, OldSerialNo INT, DocDate TEXT);" &
        "INSERT INTO tblTransferDocsHdr VALUES (1, 1, 1, '1401/11/01'), (2, 2, 2, '1402/03/05'), (3, 3, 3, '1402/01/20'), (4, 4, 4, '1402/02/02'), (5, 5, 5, '1402/04/04');" &
        "CREATE TABLE tblTransferDocsDtl(ID INTEGER PRIMARY KEY, SerialNo INT);" &
        "INSERT INTO tblTransferDocsDtl VALUES (1, 1), (2, 2), (3, 3), (4, 4);" &
        "CREATE TABLE tblReceiptDocsHdr(ID INTEGER PRIMARY KEY, ProcessID INT, ProcessNo INT, FiscalYear INT, SerialNo INT, OldSerialNo INT, DocDate TEXT);" &
        "INSERT INTO tblReceiptDocsHdr VALUES (1, 3, 1, 1402, 1, 1, '1402/02/01'), (2, 3, 1, 1402, 2, 2, '1402/03/01');" &
        "CREATE TABLE tblReceiptDocsDtl(ID INTEGER PRIMARY KEY, ProcessID INT, ProcessNo INT, FiscalYear INT, SerialNo INT);" &
        "INSERT INTO tblReceiptDocsDtl VALUES (1, 3, 1, 1402, 1);" &
        "CREATE TABLE tblOrderDocsHdr(ID INTEGER PRIMARY KEY, SerialNo INT, DocDate TEXT); CREATE TABLE tblOrderDocsDtl(ID INTEGER PRIMARY KEY, SerialNo INT);"
    ''' <summary>
    ''' Three triggers on tblVoucherDtl that the tests list by name after a sort, to check that none
    ''' is left missing.
    ''' </summary>
    Const Accounts As String =
        "CREATE TABLE tblVoucherDtl(ID INTEGER PRIMARY KEY, Amount INT); CREATE TABLE tblVoucherLog(Action TEXT);" &
        "CREATE TRIGGER trgVoucherDtlInsert AFTER INSERT ON tblVoucherDtl BEGIN INSERT INTO tblVoucherLog VALUES ('insert'); END;" &
        "CREATE TRIGGER trgVoucherDtlUpdate AFTER UPDATE ON tblVoucherDtl BEGIN INSERT INTO tblVoucherLog VALUES ('update'); END;" &
        "CREATE TRIGGER trgVoucherDtlDelete AFTER DELETE ON tblVoucherDtl BEGIN INSERT INTO tblVoucherLog VALUES ('delete'); END;"

    ''' <summary>
    ''' A fresh folder per test, named with a GUID; it is the program's working folder, so the log
    ''' is written here.
    ''' </summary>
    ReadOnly work As String = Path.Combine(Path.GetTempPath(), "sort-" & Guid.NewGuid().ToString("N"))
    ReadOnly exe As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "IndustryAppServer.exe")
    ''' <summary>
    ''' Set in the constructor because it depends on work.
    ''' </summary>
    ReadOnly log As String
    Dim server As SqlStandIn
    Dim program As Process

    Public Sub New()
        Directory.CreateDirectory(work)
        log = Path.Combine(work, "IndustryAppServer.log")
    End Sub

    ''' <summary>
    ''' A test can pass a changed accounts script, for example one with a trigger removed, to make
    ''' the sort fail partway.
    ''' </summary>
    Private Function StartServer(Optional ByVal accountsScript As String = Accounts) As SqlStandIn
        ' Keys take the form "database/schema", so both scripts seed schemas of one database.
        server = New SqlStandIn(New Dictionary(Of String, String) From {{Database & "/inv", Inventory}, {Database & "/acc", accountsScript}})
        Return server
    End Function

    Private Function Run(ByVal ParamArray args() As String) As Process
        program = Programs.Start(exe, work, args)
        Return program
    End Function

    ''' <summary>
    ''' Passes server, database, login, password, action "1" and the job string; the job's first
    ''' @-field is the source table and its second the from-date, both echoed in the log.
    ''' </summary>
    Private Function Sort(ByVal extra As String) As String
        Run(server.Server, Database, SqlStandIn.Login, SqlStandIn.Password, "1", extra)
        ' Blocks until the log contains "Sort Finished", for at most WaitFor's 30 seconds, then
        ' returns the whole log text for pattern checks.
        Assert.True(WaitFor(Function() File.Exists(log) AndAlso File.ReadAllText(log).Contains("Sort Finished")), "the sort did not finish")
        Return File.ReadAllText(log)
    End Function

    ''' <summary>Runs a sort that fails, closes its error message and waits for the finish log.</summary>
    Private Sub FailingSort(ByVal extra As String)
        Run(server.Server, Database, SqlStandIn.Login, SqlStandIn.Password, "1", extra)
        ' On failure the program shows a message box titled IndustryAppServer; pressing Enter
        ' closes it so the program can go on and write its finish line.
        PressEnter(WaitForWindow(program, "IndustryAppServer"))
        Assert.True(WaitFor(Function() File.Exists(log) AndAlso File.ReadAllText(log).Contains("Sort Finished")))
    End Sub

    Private Function Serials(ByVal table As String) As List(Of Object)
        ' ORDER BY ID keeps positions aligned with the seed rows' IDs; a header deleted by the
        ' sort makes the list shorter.
        Return server.Column(Database, "SELECT OldSerialNo FROM " & table & " ORDER BY ID")
    End Function

    Private Function Triggers() As List(Of Object)
        ' Trigger names come from the acc schema's sqlite_master, sorted by name, so a dropped
        ' trigger shows up as a shorter list.
        Return server.Column(Database, "SELECT name FROM acc.sqlite_master WHERE type = 'trigger' ORDER BY name")
    End Function

    <Fact>
    Public Sub SortRenumbersEachProcessGroupAfterItsLastNumberBeforeTheDate()
        StartServer()
        Dim text As String = Sort("inv.tblStorageDocsHdr@0@1@0@1402@1")
        ' Group (1, 1): header 1 is dated before 1402/01/01 and keeps 1, then 3 (01/15) gets 2, 2
        ' (02/10) gets 3 and 4 gets 4. Group (2, 1): 6 gets 1 and 5 gets 2. Header 7 is deleted
        ' and 8 and 9 keep 2 and 1, so by ID the result is 1,3,2,4,2,1,2,1.
        Assert.Equal(New Object() {1, 3, 2, 4, 2, 1, 2, 1}, Serials("inv.tblStorageDocsHdr").ToArray())
        Assert.Equal({"trgVoucherDtlDelete", "trgVoucherDtlInsert", "trgVoucherDtlUpdate"}, Triggers())
        Dim stamp As String = "\d{4}-\d{2}-\d{2} \d{2}:\d{2}:\d{2} >> "
        ' The start line echoes the raw from-date "0"; the finish line for the same job shows
        ' 1402/01/01.
        Assert.Matches(stamp & "Sort Started: SourceTable = <inv.tblStorageDocsHdr>, FromDate = <0>", text)
        Assert.Matches(stamp & "Sort Finished: SourceTable = <inv.tblStorageDocsHdr>, FromDate = <1402/01/01>", text)
        ' The stamp begins with the current Persian calendar year, so the log is dated by
        ' PersianCalendar and not by the Gregorian year.
        Assert.StartsWith(New Globalization.PersianCalendar().GetYear(Now).ToString(), Regex.Match(text, stamp).Value)
    End Sub

    <Fact>
    Public Sub SortWithoutProcessInfoRenumbersTheWholeTable()
        StartServer()
        Sort("inv.tblTransferDocsHdr@1402/01/01@1@0@1402@0")
        ' Header 1 (1401/11/01) keeps 1, then 3 (01/20) gets 2, 4 (02/02) gets 3 and 2 (03/05)
        ' gets 4. Header 5 has no detail row and is deleted, so by ID the result is 1,4,2,3.
        Assert.Equal(New Object() {1, 4, 2, 3}, Serials("inv.tblTransferDocsHdr").ToArray())
        Assert.Equal(3, Triggers().Count)
    End Sub

    <Fact>
    Public Sub AnErrorInsideTheTransactionRollsEverythingBack()
        ' Without trgVoucherDtlUpdate the third ALTER TABLE fails, after the delete and two disables.
        StartServer(Accounts.Replace("CREATE TRIGGER trgVoucherDtlUpdate AFTER UPDATE ON tblVoucherDtl BEGIN INSERT INTO tblVoucherLog VALUES ('update'); END;", ""))
        FailingSort("inv.tblStorageDocsHdr@0@1@0@1402@1")
        ' Every header is unchanged, and header 7 with serial 9 is still present, so the delete
        ' was undone along with everything else.
        Assert.Equal(New Object() {1, 2, 3, 4, 1, 2, 9, 2, 1}, Serials("inv.tblStorageDocsHdr").ToArray())
        ' Both triggers that the script created are still there after the rollback.
        Assert.Equal({"trgVoucherDtlDelete", "trgVoucherDtlInsert"}, Triggers())
    End Sub

    <Fact>
    Public Sub AnErrorWithoutATransactionEnablesTheTriggersAgain()
        ' tblOrderDocsHdr has no OldSerialNo, so the first query after the disables fails.
        StartServer()
        FailingSort("inv.tblOrderDocsHdr@1402/01/01@1@0@1402@0")
        ' All three triggers are listed again even though the sort stopped with an error.
        Assert.Equal({"trgVoucherDtlDelete", "trgVoucherDtlInsert", "trgVoucherDtlUpdate"}, Triggers())
    End Sub

    <Fact>
    Public Sub SortDeletesHeadersWithoutDetailsFromTheChosenTableOnly()
        StartServer()
        Sort("inv.tblReceiptDocsHdr@0@1@0@1402@1")
        ' Receipt header 2 has no detail row and is removed; header 1 stays.
        Assert.Equal(New Object() {1}, Serials("inv.tblReceiptDocsHdr").ToArray())
        ' The storage table keeps all nine headers, including header 7, which has no details.
        Assert.Equal(9, Serials("inv.tblStorageDocsHdr").Count)
    End Sub

    <Theory>
    <InlineData("wrong-password", Database)>
    <InlineData(SqlStandIn.Password, "TS_Missing_01_1402")>
    Public Sub AFailedConnectionShowsItsMessageAndEnds(ByVal password As String, ByVal databaseName As String)
        StartServer()
        Run(server.Server, databaseName, SqlStandIn.Login, password, "1", "inv.tblStorageDocsHdr@0@1@0@1402@1")
        PressEnter(WaitForWindow(program, "IndustryAppServer"))
        ' Allows up to 20 seconds for the exit after the message box is closed.
        Assert.True(program.WaitForExit(20000))
        Assert.False(File.Exists(log))
    End Sub

    <Fact>
    Public Sub WithTooFewArgumentsOrWithAnotherActionItEndsAtOnce()
        StartServer()
        Dim five As String() = {server.Server, Database, SqlStandIn.Login, SqlStandIn.Password, "2"}
        ' Three argument lists: none, five with action "2", and six with action "2". Each must end
        ' by itself with exit code 0.
        For Each args As String() In {New String() {}, five, five.Concat({"x"}).ToArray()}
            Assert.True(Run(args).WaitForExit(20000))
            Assert.Equal(0, program.ExitCode)
        Next
        ' No run got as far as writing the sort log.
        Assert.False(File.Exists(log))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The program is killed first because it runs in work, which is deleted below.
        If program IsNot Nothing AndAlso Not program.HasExited Then program.Kill()
        If server IsNot Nothing Then server.Dispose()
        Directory.Delete(work, True)
    End Sub
End Class
