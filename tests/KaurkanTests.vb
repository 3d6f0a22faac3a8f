Imports Xunit

''' <summary>The KAURKAN work table and the closing-date lookups, in the caller's transaction.</summary>
Public Class KaurkanTests

    ''' <summary>
    ''' Rows are sorted by TENPO, TNMTNO, CD, TTENPO, then SIMEDATE, which keeps the expected
    ''' strings stable. An empty table gives an empty string, as the failing-statement test relies
    ''' on.
    ''' </summary>
    Private Shared Function Kaurkan(ByVal db As TestDb) As String
        Return Dump(db.Query("SELECT * FROM KAURKAN ORDER BY TENPO, TNMTNO, CD, TTENPO, SIMEDATE"),
                    "TENPO", "TNMTNO", "TTENPO", "CD", "SIMEDATE", "SDATE", "EDATE")
    End Function

    ''' <summary>A dialog that is never shown: the host calls the work-table functions on its own connection.</summary>
    Private Shared Function Host(ByVal db As TestDb) As Frm買掛売掛明細.mFrm買掛売掛明細
        Dim frm As New Frm買掛売掛明細.mFrm買掛売掛明細
        frm.gcnnMate = db.Connect()
        frm.gintIni会社 = 1
        frm.gobjCommDB.mstrPATH = Windows.Forms.Application.StartupPath
        frm.gobjCommDB.pfc共通開始(True)
        ' The transaction is begun last, after the common start. Every work-table call below runs
        ' inside it, and tests commit before reading the table back through db.
        frm.mtrnOracle = frm.gcnnMate.BeginTransaction()
        Return frm
    End Function

    <Fact>
    Public Sub Work_table_rows_per_store_with_earlier_closing_dates_only()
        Dim db As New TestDb(ReceivablesTests.Data)
        Dim frm = Host(db)
        Assert.True(frm.FncKAURkan_Delete(1, 1))
        ' The fourth argument, 20260131, reappears as the SIMEDATE of the CD=101 row, which has
        ' TTENPO 0, in the expected dump.
        Assert.True(frm.FncKAURKAN_Insert(1, 1, 101, 20260131, 20260201, 20260228))
        Assert.True(frm.FncKAURKAN_Insert_ITAKUToS(1, 1, 2, 103, 20260201, 20260228))
        Assert.True(frm.FncKAURKAN_URInsert_F1112MT(1, 1, 2, 1, 2, 20260201, 20260228))
        Assert.True(frm.FncKAURKAN_URInsert_H1112MT(1, 1, New Long() {1, 3}, 1, 2, 20260201, 20260228))
        Assert.True(frm.UpdateKaurkanDate(1, 1, 20260301))
        frm.mtrnOracle.Commit()
        ' H1112MT takes each customer's latest carry-forward before SDATE per store; the MERGE then
        ' moves SIMEDATE to the latest before 20260301 from any store, and leaves customers without one alone.
        Assert.Equal("TENPO=1 TNMTNO=1 TTENPO=1 CD=1 SIMEDATE=20260228 SDATE=20260131 EDATE=20260228" & vbLf &
                     "TENPO=1 TNMTNO=1 TTENPO=2 CD=1 SIMEDATE=20260228 SDATE=0 EDATE=20260228" & vbLf &
                     "TENPO=1 TNMTNO=1 TTENPO=1 CD=2 SIMEDATE=20260115 SDATE=20260115 EDATE=20260228" & vbLf &
                     "TENPO=1 TNMTNO=1 TTENPO=2 CD=2 SIMEDATE=20260115 SDATE=0 EDATE=20260228" & vbLf &
                     "TENPO=1 TNMTNO=1 TTENPO=1 CD=3 SIMEDATE=0 SDATE=0 EDATE=20260228" & vbLf &
                     "TENPO=1 TNMTNO=1 TTENPO=2 CD=3 SIMEDATE=0 SDATE=0 EDATE=20260228" & vbLf &
                     "TENPO=1 TNMTNO=1 TTENPO=0 CD=101 SIMEDATE=20260131 SDATE=20260201 EDATE=20260228" & vbLf &
                     "TENPO=1 TNMTNO=1 TTENPO=2 CD=103 SIMEDATE=0 SDATE=20260201 EDATE=20260228", Kaurkan(db))
    End Sub

    <Fact>
    Public Sub Array_versions_run_once_per_entry()
        Dim db As New TestDb(ReceivablesTests.Data)
        Dim frm = Host(db)
        ' These seed rows sit at (TENPO, TNMTNO) keys (1, 1), (1, 2) and (2, 1). Only the (2, 1)
        ' row, CD=902, survives the array delete below.
        Assert.True(frm.FncKAURKAN_Insert(1, 1, 900, 0, 0, 0))
        Assert.True(frm.FncKAURKAN_Insert(1, 2, 901, 0, 0, 0))
        Assert.True(frm.FncKAURKAN_Insert(2, 1, 902, 0, 0, 0))
        frm.SubKAURKAN_配列_Clear()
        frm.gintMax = 2
        ' The upper bound gintMax - 1 = 1 is passed, matching the loop over indexes 0 and 1.
        frm.SubKAURKAN_配列_Redim(frm.gintMax - 1)
        For i As Integer = 0 To 1
            frm.mintKAISYA(i) = 1
            frm.mintTENPO(i) = 1
            frm.mintTNMTNO(i) = i + 1
            frm.mintTTENPO(i) = i + 1
            frm.mlngCD(i) = i + 1
            ' SIMEDATE 5 marks the rows the array insert writes. They appear in the dump at TNMTNO
            ' 1/TTENPO 1/CD 1 and TNMTNO 2/TTENPO 2/CD 2.
            frm.mintSIMEDATE(i) = 5
            frm.mintSDATE(i) = 20260201
            frm.mintEDATE(i) = 20260228
            ' The TENPO_S to TENPO_E range sets how many rows URInsert adds per entry. Entry 0
            ' covers 1 to 2 and adds the two CD=1 rows, with TTENPO 1 and 2. Entry 1 covers 2 to 2
            ' and adds one CD=2 row.
            frm.mintTENPO_S(i) = i + 1
            frm.mintTENPO_E(i) = 2
        Next
        ' Keys (1, 1, 1) and (1, 1, 2): both terminals of store 1 are cleared, store 2 stays.
        Assert.True(frm.FncKAURKAN_配列_Delete())
        Assert.True(frm.FncKAURKAN_配列_Insert())
        Assert.True(frm.FncKAURKAN_配列_URInsert())
        frm.mtrnOracle.Commit()
        Assert.Equal("TENPO=1 TNMTNO=1 TTENPO=1 CD=1 SIMEDATE=5 SDATE=20260201 EDATE=20260228" & vbLf &
                     "TENPO=1 TNMTNO=1 TTENPO=1 CD=1 SIMEDATE=20260131 SDATE=20260201 EDATE=20260228" & vbLf &
                     "TENPO=1 TNMTNO=1 TTENPO=2 CD=1 SIMEDATE=0 SDATE=20260201 EDATE=20260228" & vbLf &
                     "TENPO=1 TNMTNO=2 TTENPO=2 CD=2 SIMEDATE=0 SDATE=20260201 EDATE=20260228" & vbLf &
                     "TENPO=1 TNMTNO=2 TTENPO=2 CD=2 SIMEDATE=5 SDATE=20260201 EDATE=20260228" & vbLf &
                     "TENPO=2 TNMTNO=1 TTENPO=0 CD=902 SIMEDATE=0 SDATE=0 EDATE=0", Kaurkan(db))
    End Sub

    <Fact>
    Public Sub Closing_date_lookups()
        Dim db As New TestDb(PayablesTests.Data)
        Dim frm = Host(db)
        ' For code 101, date 20260201 gives 20260131 and date 20260131 gives 20251231. Code 103
        ' has no closing date, so the result is 0.
        Assert.Equal(20260131, frm.FncSIIRE_SIME_Date_Get(101, 20260201, 1, 2))
        Assert.Equal(20251231, frm.FncSIIRE_SIME_Date_Get(101, 20260131, 1, 1))
        Assert.Equal(0, frm.FncSIIRE_SIME_Date_Get(103, 20260201, 1, 2))

        Assert.True(frm.FncKAURKAN_Insert_ITAKUToS(1, 1, 1, 101, 20260201, 20260228))
        Assert.True(frm.FncKAURKAN_Insert_ITAKUToS(1, 1, 2, 101, 20260110, 20260131))
        ' The dates land in gintSDATE and gintEDATE, not in the return value. Store 1 reads its
        ' own row, and store 99999 yields the dates inserted for store 2.
        Assert.True(frm.FncSIIRE_SDateEDate_Get(1, 1, 1, 101))
        Assert.Equal({20260201, 20260228}, {frm.gintSDATE, frm.gintEDATE})
        Assert.True(frm.FncSIIRE_SDateEDate_Get(1, 1, 99999, 101))
        Assert.Equal({20260110, 20260131}, {frm.gintSDATE, frm.gintEDATE})
        ' Store 5 has no row: False (0), then both dates read 0.
        Assert.Equal({0, 0, 0}, {CInt(frm.FncSIIRE_SDateEDate_Get(1, 1, 5, 101)), frm.gintSDATE, frm.gintEDATE})
        frm.mtrnOracle.Commit()

        TestDb.Exec(frm.gcnnMate, "DROP TABLE SITZT")
        ' With SITZT gone the query fails and the result is -1, distinct from the 0 given for a
        ' code with no closing date.
        Assert.Equal(-1, frm.FncSIIRE_SIME_Date_Get(101, 20260201, 1, 2))
    End Sub

    <Fact>
    Public Sub A_failing_statement_rolls_the_transaction_back_and_logs_it()
        Dim db As New TestDb(PayablesTests.Data)
        ' TENPO is dropped before Host starts, so the plain insert below still succeeds while
        ' KaInsert fails.
        TestDb.Exec(db.Connect(), "DROP TABLE TENPO")
        Dim frm = Host(db)
        Assert.True(frm.FncKAURKAN_Insert(1, 1, 101, 0, 20260201, 20260228))
        Assert.False(frm.FncKAURKAN_KaInsert(1, 1, 102, 1, 2, 20260201, 20260228))
        ' The table is empty, so the failure also undid the successful insert made earlier in the
        ' same transaction.
        Assert.Equal("", Kaurkan(db))
        Assert.Contains(vbTab & "ERR" & vbTab & ",Frm買掛売掛明細" & vbTab & " INSERT INTO  KAURKAN", db.Log)

        ' An unattended run (gblnAutoRun) logs array statements through the other error log.
        frm.gblnAutoRun = True
        ' A new transaction is begun, since the failure above rolled back the one Host began.
        frm.mtrnOracle = frm.gcnnMate.BeginTransaction()
        frm.gintMax = 1
        ' The single entry keeps its default values. The statement still fails on the database
        ' without TENPO.
        frm.SubKAURKAN_配列_Redim(0)
        Assert.False(frm.FncKAURKAN_配列_URInsert())
        ' This log entry reads ERR_LOG and has no comma before the form name, unlike the ERR entry
        ' written by the single-row call above.
        Assert.Contains(vbTab & "ERR_LOG" & vbTab & "Frm買掛売掛明細" & vbTab & " INSERT INTO  KAURKAN", db.Log)
    End Sub

End Class
