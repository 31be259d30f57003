' Renumbers the OldSerialNo column of a header table so that rows dated on or after a start date
' follow on, in DocDate then SerialNo order, from the highest number used before that date. The
' form's Shown event starts a one-shot timer, and its tick splits an "@"-separated argument string
' into the six inputs of subStart. subStart deletes header rows that have no detail rows and
' disables three voucher detail triggers. It then renumbers each group through a command-builder
' update, re-enables the triggers and commits. The connection in cnn is assigned by subStart and
' reused by the helper methods, and the form's progress bar and labels are updated along the way.
Imports System.Data.SqlClient

Public Class FrmSort

    ''' <summary>
    ''' Assigned at the start of subStart; funHasProcessInfo and subUpdateRelatedTables both use it,
    ''' so they depend on subStart having set it first.
    ''' </summary>
    Dim cnn As SqlConnection
    Dim strMainTable As String
    Dim strRegType As String = "1"
    Dim strDocType As String = "1"
    Dim bolCreateVch As Boolean = False

    ''' <summary>
    ''' FromDate "0" means the first day of the year taken from the database name. RegType and
    ''' CreateVoucher are only stored in fields here. With useTrans False each statement commits on
    ''' its own, so a failure part-way leaves earlier groups already renumbered.
    ''' </summary>
    Private Sub subStart(ByVal SourceTableName As String, ByVal FromDate As String, ByVal RegType As String, ByVal CreateVoucher As Boolean, ByVal FiscalYear As String, ByVal useTrans As Boolean)
        ClsMain.subWriteToLog("======================================================================================", True)
        ClsMain.subWriteToLog("Sort Started: SourceTable = <" & SourceTableName & ">, FromDate = <" & FromDate & ">", True, True)
        ClsMain.subWriteToLog("  > ----------------------------------------------------------------------------------", True)
        strMainTable = funQuoteTableName(SourceTableName)
        strRegType = RegType
        bolCreateVch = CreateVoucher

        cnn = ClsConnectionMan.funGetConnection()
        Dim cmd As SqlCommand
        Dim adp As SqlDataAdapter
        Dim dtbMain As DataTable
        Dim dtbTemp As DataTable
        Dim bolHasProcesssInfo As Boolean
        Dim PreProcessID As Integer = 0
        Dim PreProcessNo As Integer = 0
        Dim PreFiscalYear As Integer = 0
        Dim DefinedFiscalYear As Integer
        Dim trn As SqlClient.SqlTransaction = Nothing


        adp = New SqlDataAdapter("", cnn)
        cmd = New SqlCommand("", cnn)
        dtbMain = New DataTable
        dtbTemp = New DataTable
        ' Holds pairs of the number assigned to a row and that row's SerialNo, the shape
        ' subUpdateRelatedTables reads as its change list.
        dtbTemp.Columns.Add("OldSerialNo")
        dtbTemp.Columns.Add("NewSerialNo")
        cmd.CommandTimeout = 6000

        ' Needs cnn to be assigned already. The result chooses both the shape of the orphan delete
        ' and whether rows are grouped by process.
        bolHasProcesssInfo = funHasProcessInfo(strMainTable)
        strDocType = "2"


        If (FromDate = "0") Then
            ' Builds "<fourth underscore-separated part of DBName>/01/01". A name with fewer than
            ' four parts throws here, before the Try block.
            FromDate = ClsConnectionMan.DBName.Split("_")(3) & "/01/01"

        End If

        ' These parameters stay on the select command while its text is swapped, so every later
        ' query can refer to @FromDate and @FiscalYear.
        adp.SelectCommand.Parameters.AddWithValue("@FromDate", FromDate)
        adp.SelectCommand.Parameters.AddWithValue("@FiscalYear", FiscalYear)

        ' Fill opens and closes a closed connection by itself; opening it here keeps it open so
        ' the transaction and all later commands share it.
        If cmd.Connection.State = ConnectionState.Closed Then cmd.Connection.Open()

        If useTrans Then
            trn = cnn.BeginTransaction(IsolationLevel.ReadCommitted)
        End If
        Dim strEnableTriggers As String = "ALTER TABLE acc.tblVoucherDtl ENABLE TRIGGER trgVoucherDtlDelete " & _
                                          "ALTER TABLE acc.tblVoucherDtl ENABLE TRIGGER trgVoucherDtlInsert " & _
                                          "ALTER TABLE acc.tblVoucherDtl ENABLE TRIGGER trgVoucherDtlUpdate "
        Try
            cmd.Transaction = trn

            ' Drops the last three characters and appends "Dtl", so "acc.tblDocHdr" becomes
            ' "[acc].[tblDocDtl]".
            Dim DtlTableName As String = funQuoteTableName(SourceTableName.Substring(0, SourceTableName.Length - 3) & "Dtl")

            If bolHasProcesssInfo Then
                ' A header row is removed only when no detail row matches it on ProcessID,
                ' ProcessNo, FiscalYear and SerialNo together. Each NOT IN tests one column
                ' against detail rows matching the other three.
                cmd.CommandText = " DELETE FROM " & strMainTable & " " & _
                                  " WHERE	" & strMainTable & ".ProcessID	NOT IN(SELECT D.ProcessID  FROM " & DtlTableName & " D WHERE " & strMainTable & ".ProcessNo = D.ProcessNo AND   " & strMainTable & ".FiscalYear = D.FiscalYear AND   " & strMainTable & ".SerialNo = D.SerialNo ) " & _
                                  " AND " & strMainTable & ".ProcessNo NOT IN(SELECT ProcessNo  FROM " & DtlTableName & " D WHERE " & strMainTable & ".ProcessID = D.ProcessID AND  " & strMainTable & ".FiscalYear = D.FiscalYear AND  " & strMainTable & ".SerialNo = D.SerialNo ) " & _
                                  " AND " & strMainTable & ".FiscalYear NOT IN(SELECT FiscalYear FROM " & DtlTableName & " D WHERE " & strMainTable & ".ProcessID = D.ProcessID AND  " & strMainTable & ".ProcessNo = D.ProcessNo AND  " & strMainTable & ".SerialNo = D.SerialNo ) " & _
                                  " AND " & strMainTable & ".SerialNo NOT IN(SELECT SerialNo FROM " & DtlTableName & " D WHERE " & strMainTable & ".ProcessID = D.ProcessID AND  " & strMainTable & ".ProcessNo = D.ProcessNo AND  " & strMainTable & ".FiscalYear = D.FiscalYear ) "


                cmd.ExecuteNonQuery()
            Else
                ' Without process columns, a header row is kept if any detail row has its
                ' SerialNo.
                cmd.CommandText = " DELETE FROM " & strMainTable & _
                                  "  WHERE SerialNo NOT IN(SELECT SerialNo FROM " & DtlTableName & ")"
                cmd.ExecuteNonQuery()
            End If

            ' Enabled again after the loop, or in the Catch block when there is no transaction.
            ' With a transaction these ALTER statements run inside it.
            cmd.CommandText = "ALTER TABLE acc.tblVoucherDtl DISABLE TRIGGER trgVoucherDtlDelete " & _
                              "ALTER TABLE acc.tblVoucherDtl DISABLE TRIGGER trgVoucherDtlInsert " & _
                              "ALTER TABLE acc.tblVoucherDtl DISABLE TRIGGER trgVoucherDtlUpdate "
            cmd.ExecuteNonQuery()

            Dim MainProcess As DataTable = New DataTable
            Dim strMainFilterExp As String

            ' Rows with ProcessID 125 or 265, or with another fiscal year, fall outside both group
            ' queries and are not grouped by them.
            strMainFilterExp = "ProcessID NOT IN(125, 265) AND (FiscalYear = @FiscalYear)"


            If bolHasProcesssInfo Then
                ' One row per group, holding its highest SerialNo. Without process columns the
                ' aggregate has no GROUP BY, so it returns exactly one row over the whole table,
                ' taken from OldSerialNo, and the loop runs once.
                adp.SelectCommand.CommandText = " SELECT ProcessID, ProcessNo, FiscalYear, ISNULL(MAX(SerialNo), 0) AS MaxSerialNo " & _
                                                   " FROM " & strMainTable & _
                                                   " WHERE " & strMainFilterExp & _
                                                   " GROUP BY ProcessID, ProcessNo, FiscalYear " & _
                                                   " ORDER BY ProcessID, ProcessNo, FiscalYear "
            Else
                adp.SelectCommand.CommandText = " SELECT ISNULL(MAX(OldSerialNo), 0) MaxSerialNo " & _
                                                   " FROM " & strMainTable
            End If

            adp.SelectCommand.Transaction = trn
            adp.SelectCommand.CommandTimeout = 6000
            adp.Fill(MainProcess)

            Dim MainProcessMaxID As DataTable = New DataTable

            If bolHasProcesssInfo Then
                ' The UNION adds a SerialNo 0 row for every group, so each group of the first
                ' query appears here even with no row before FromDate (its maximum is then 0).
                ' Both queries group and sort alike, so row i here belongs to the same group as
                ' row i of MainProcess.
                adp.SelectCommand.CommandText = " SELECT ProcessID, ProcessNo, FiscalYear, ISNULL(MAX(SerialNo), 0) AS MaxSerialNo " & " FROM  ( " & _
                                                    " SELECT ProcessID, ProcessNo, FiscalYear, SerialNo " & " FROM " & strMainTable & " WHERE (DocDate < @FromDate) AND " & strMainFilterExp & _
                                                    " UNION " & _
                                                    " SELECT DISTINCT ProcessID, ProcessNo, FiscalYear, 0 SerialNo FROM " & strMainTable & _
                                                    " WHERE " & strMainFilterExp & _
                                                " ) T " & _
                                                " GROUP BY ProcessID, ProcessNo, FiscalYear " & _
                                               " ORDER BY ProcessID, ProcessNo, FiscalYear "
            Else
                adp.SelectCommand.CommandText = " SELECT ISNULL(MAX(OldSerialNo), 0) MaxSerialNo " & _
                                                   " FROM " & strMainTable & _
                                                   " WHERE (DocDate < @FromDate)"
            End If

            adp.Fill(MainProcessMaxID)

            ' Each group's share of the 90 percent the loop fills, added in five calls of
            ' GroupProgress / 5. With 3 groups each call adds 6. The final 100 is set after the loop.
            ' With no groups the division gives infinity, but the loop body never runs.
            Dim GroupProgress As Double = 90.0 / MainProcess.Rows.Count


            For i As Integer = 0 To MainProcess.Rows.Count - 1
                Dim rowMainProcess As DataRow = MainProcess.Rows(i)
                If bolHasProcesssInfo Then PreProcessID = rowMainProcess("ProcessID") : PreProcessNo = rowMainProcess("ProcessNo") : PreFiscalYear = rowMainProcess("FiscalYear")
                Dim rowMainProcessMaxID As DataRow = MainProcessMaxID.Rows(i)

                Dim MaxSerialNo As Integer = rowMainProcess("MaxSerialNo")
                Dim MaxSerialNo_BeforeFromDate As Integer = rowMainProcessMaxID("MaxSerialNo")

                dtbMain.Clear()
                If bolHasProcesssInfo Then
                    ' The group values are integers read from the database and are concatenated
                    ' into the query text.
                    adp.SelectCommand.CommandText = " SELECT *  FROM " & strMainTable & _
                                                       " WHERE (DocDate >= @FromDate) AND " & _
                                                       " (ProcessID = " & PreProcessID & ") AND " & _
                                                       " (ProcessNo = " & PreProcessNo & ") AND " & _
                                                       " (FiscalYear = " & PreFiscalYear & ") " & _
                                                       " ORDER BY DocDate, SerialNo "
                Else
                    adp.SelectCommand.CommandText = " SELECT *  FROM " & strMainTable & _
                                                       " WHERE (DocDate >= @FromDate) " & _
                                                       " ORDER BY DocDate, SerialNo "
                End If
                adp.Fill(dtbMain)
                ' The builder derives the UPDATE from the current select, so the selected rows
                ' need a key column. OverwriteChanges makes the WHERE match on the key alone.
                ' SetAllValues False writes only changed columns, here OldSerialNo.
                Dim cmdUpdate As SqlCommandBuilder = New SqlCommandBuilder(adp)
                cmdUpdate.ConflictOption = ConflictOption.OverwriteChanges
                cmdUpdate.SetAllValues = False
                adp.UpdateCommand = cmdUpdate.GetUpdateCommand(True)
                adp.UpdateCommand.Transaction = trn
                adp.UpdateCommand.CommandTimeout = 6000

                If bolHasProcesssInfo Then
                    lblAction.Text = "ProcessID = " & PreProcessID & ", ProcessNo = " & PreProcessNo & ", FiscalYear = " & PreFiscalYear
                End If

                subProgressAll(GroupProgress / 5.0)

                dtbTemp.Clear()
                For j As Integer = 0 To dtbMain.Rows.Count - 1
                    Dim rowDtb As DataRow = dtbMain.Rows(j)
                    ' The first pass puts every number above MaxSerialNo. Example: MaxSerialNo 50,
                    ' MaxSerialNo_BeforeFromDate 20, third row (j = 2) gets 50 + 20 + 3 = 73.
                    rowDtb("OldSerialNo") = MaxSerialNo + MaxSerialNo_BeforeFromDate + (j + 1)
                    dtbTemp.Rows.Add(rowDtb("OldSerialNo"), rowDtb("SerialNo"))
                Next
                ' AcceptChanges marks the rows unchanged, so the second pass sends only its own
                ' new values.
                adp.Update(dtbMain)
                dtbMain.AcceptChanges()
                subProgressAll(GroupProgress / 5.0)

                subProgressAll(GroupProgress / 5.0)

                dtbTemp.Clear()
                For j As Integer = 0 To dtbMain.Rows.Count - 1
                    ' Subtracting MaxSerialNo leaves MaxSerialNo_BeforeFromDate + j + 1, so the 73
                    ' above becomes 23 and numbering continues after the last number before
                    ' FromDate.
                    dtbMain.Rows(j)("OldSerialNo") = dtbMain.Rows(j)("OldSerialNo") - MaxSerialNo
                Next
                adp.Update(dtbMain)
                dtbMain.AcceptChanges()
                subProgressAll(GroupProgress / 5.0)

                subProgressAll(GroupProgress / 5.0)

                If cmd.Connection.State = ConnectionState.Closed Then cmd.Connection.Open()

            Next

            ' Triggers are enabled before the commit, so they are active again once the
            ' renumbering is committed.
            cmd.CommandText = strEnableTriggers
            If cmd.Connection.State = ConnectionState.Closed Then cmd.Connection.Open()
            cmd.ExecuteNonQuery()

            If Not trn Is Nothing Then trn.Commit()

        Catch ex As Exception
            ' Rolls back when a transaction exists; without one, the triggers disabled above are
            ' enabled again. The finish log and 100 percent progress below still run after a failure.
            If Not trn Is Nothing Then trn.Rollback() Else cmd.CommandText = strEnableTriggers : cmd.ExecuteNonQuery()
            MsgBox("خطا: " & ex.Message)
        End Try

        ClsMain.subWriteToLog("  > ----------------------------------------------------------------------------------", True)
        ClsMain.subWriteToLog("Sort Finished: SourceTable = <" & SourceTableName & ">, FromDate = <" & FromDate & ">", True, True)
        ClsMain.subWriteToLog("======================================================================================", True)


        subProgressAll(100.0)
        lblHint.Text = "<< تمام شد >>"
        lblAction.Text = ""
        btnClose.Show()

    End Sub

    ''' <summary>
    ''' For each related table, updates the column paired with SerialNo from the old number to the
    ''' new one for every main row. Rows are matched on the remaining key pairs as well. Runs on cnn
    ''' inside the given transaction.
    ''' </summary>
    Private Sub subUpdateRelatedTables(ByVal dtMain As DataTable, ByVal dtRelatedList As DataTable, ByVal dtChanges As DataTable, ByVal trn As SqlClient.SqlTransaction)
        ClsMain.subWriteToLog("  > Updateing Related Tables Started.", True)
        Dim cmd As SqlCommand = New SqlCommand("", cnn)

        If cnn.State = ConnectionState.Closed Then cnn.Open()
        cmd.Transaction = trn
        For i As Integer = 0 To dtRelatedList.Rows.Count - 1
            Dim dr As DataRow = dtRelatedList.Rows(i)
            Dim rTableName As String = dr("RelatedTableNameWithSchema")
            Dim SerialNoName As String = ""
            ' Comma-separated column lists, paired by position: the nth source field corresponds
            ' to the nth related field.
            Dim sourceList As String() = dr("SourceFieldName").ToString().Split(",")
            Dim relatedList As String() = dr("RelatedFieldName").ToString().Split(",")
            Dim rText As String

            For j As Integer = 0 To sourceList.Length - 1
                ' SerialNoName becomes the related column paired with SerialNo and stays empty if
                ' no pair names SerialNo.
                If sourceList(j) = "SerialNo" Then
                    SerialNoName = relatedList(j)
                End If
            Next

            ClsMain.subWriteToLog("  > Related Table Name = " & rTableName, True)
            For j As Integer = 0 To dtMain.Rows.Count - 1
                Dim dr1 As DataRow = dtMain.Rows(j)
                rText = ""
                For k As Integer = 0 To relatedList.Length - 1
                    If sourceList(k) = "SerialNo" Then
                    Else
                        ' Every pair other than SerialNo adds an equality between the related
                        ' column and this main row's value.
                        rText = rText & " AND " & relatedList(k) & " = " & dr1(sourceList(k))
                    End If
                Next

                ' Takes the first change row whose NewSerialNo equals this row's SerialNo; when
                ' none matches, indexing (0) throws.
                Dim rChange As DataRow = dtChanges.Select("NewSerialNo = '" & dr1("SerialNo") & "'")(0)

                ' Rows whose number did not change are skipped, so no UPDATE is sent for them.
                If rChange("NewSerialNo") <> rChange("OldSerialNo") Then

                    cmd.CommandText = " UPDATE " & rTableName & " SET " & SerialNoName & " = " & rChange("NewSerialNo") & " WHERE " & SerialNoName & " = " & rChange("OldSerialNo") & rText
                    cmd.ExecuteNonQuery()
                End If
            Next
        Next
        ClsMain.subWriteToLog("  > Updateing Related Tables Finished.", True)

    End Sub

    ''' <summary>
    ''' Adds to the bar but never past 100. Refresh repaints the form while the long-running work
    ''' keeps its thread busy.
    ''' </summary>
    Private Sub subProgressAll(ByVal val As Double)
        If pgsTotal.Value + val <= 100.0 Then
            pgsTotal.Value += val
        Else
            pgsTotal.Value = 100
        End If
        Me.Refresh()
    End Sub

    ''' <summary>
    ''' Brackets each dot-separated part and doubles any "]", e.g. "acc.tblDocHdr" becomes
    ''' "[acc].[tblDocHdr]".
    ''' </summary>
    Private Function funQuoteTableName(ByVal TableName As String) As String
        Dim parts As String() = TableName.Split("."c)
        For p As Integer = 0 To parts.Length - 1
            parts(p) = "[" & parts(p).Replace("]", "]]") & "]"
        Next
        Return String.Join(".", parts)
    End Function

    Private Function funHasProcessInfo(ByVal TebleName As String)
        Dim bolResult As Boolean
        Dim tempDTB As DataTable = New DataTable
        Dim adp As SqlDataAdapter = New SqlDataAdapter("", cnn)

        ' TOP 0 returns the column schema with no rows, which is enough to test for ProcessID.
        adp.SelectCommand.CommandText = " SELECT TOP 0 *  FROM " & TebleName
        adp.Fill(tempDTB)

        bolResult = tempDTB.Columns.Contains("ProcessID")
        tempDTB.Clear()
        tempDTB.Dispose()

        Return bolResult
    End Function

    ''' <summary>
    ''' Resets progress and enables the timer, so subStart runs from a later tick rather than inside
    ''' this handler.
    ''' </summary>
    Private Sub Frm_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        pgsTotal.Value = 0
        tmrStart.Enabled = True
    End Sub

    Private Sub tmrStart_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmrStart.Tick
        ' Stopping first makes the tick run subStart only once.
        tmrStart.Stop()
        ' Fields in order: table, from date, reg type, create-voucher flag, fiscal year,
        ' use-transaction flag. The fourth and sixth convert implicitly from text such as "True"
        ' to Boolean, and fewer than six fields throws.
        Me.subStart(ClsArgs.ExtraArg.Split("@")(0), ClsArgs.ExtraArg.Split("@")(1), ClsArgs.ExtraArg.Split("@")(2), ClsArgs.ExtraArg.Split("@")(3), ClsArgs.ExtraArg.Split("@")(4), ClsArgs.ExtraArg.Split("@")(5))
    End Sub
End Class
