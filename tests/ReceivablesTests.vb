Imports Xunit

''' <summary>売掛 receivables: data sets 11–15, 22–25 and 51–59.</summary>
Public Class ReceivablesTests

    ' Customers 1, 2 and 4 stand alone; 3 has parent 1. Card codes are 1000 + CD.
    ' KUBN 0 / DKUBN 100 rows are carry-forwards, DKUBN 3 slips, DKUBN 0 tax rows, DKUBN 101 slip tax lines.
    ' Slip 20's line is older than its store's carry-forward, so no balance counts it.
    Friend Shared ReadOnly Data() As String = {
        "INSERT INTO TENPO (KAISYA, CD) VALUES (1, 1), (1, 2)",
        "INSERT INTO KMF (KAISYA, CD, CCD, UOYACD, KAKFLG, NM) VALUES (1, 1, 1001, 0, 0, 'ALPHA'), (1, 2, 1002, 0, 0, 'BETA'), " &
        "(1, 3, 1003, 1, 0, 'GAMMA'), (1, 4, 1004, 0, 0, 'DELTA')",
        "INSERT INTO URTZT (KAISYA, TENPO, S_DATE, REGNO, DENP, KYAKU, KUBN, DKUBN, DATA1, DATA4, DATA7, DATA10, DELDATE) VALUES " &
        "(1, 1, 20260131, 1, 0, 1, 0, 100, 5000, 0, 0, 0, 0)," &
        "(1, 1, 20251231, 1, 0, 1, 0, 100, 4444, 0, 0, 0, 0)," &
        "(1, 1, 20260115, 1, 0, 2, 0, 100, 2000, 0, 0, 0, 0)," &
        "(1, 1, 20260120, 1, 20, 1, 1, 3, 999, 0, 0, 0, 0)," &
        "(1, 1, 20260115, 1, 9, 3, 1, 3, 400, 0, 0, 0, 0)," &
        "(1, 1, 20260125, 1, 21, 2, 1, 3, 600, 0, 0, 0, 0)," &
        "(1, 1, 20260205, 1, 1, 1, 1, 3, 3000, 0, 0, 0, 0)," &
        "(1, 1, 20260206, 1, 2, 1, 2, 3, -500, 0, 0, 0, 0)," &
        "(1, 1, 20260210, 1, 3, 1, 30, 30, 1000, 0, 0, 0, 0)," &
        "(1, 1, 20260207, 1, 4, 2, 1, 3, 1200, 0, 0, 0, 0)," &
        "(1, 1, 20260208, 1, 5, 3, 1, 3, 700, 0, 0, 0, 0)," &
        "(1, 1, 20260209, 1, 6, 4, 1, 3, 8888, 0, 0, 0, 0)," &
        "(1, 1, 20260228, 1, 7, 1, 1, 0, 0, 0, 2500, 250, 0)," &
        "(1, 1, 20260120, 1, 22, 3, 1, 0, 0, 0, 400, 40, 0)," &
        "(1, 1, 20260212, 1, 8, 2, 1, 4, 333, 0, 0, 0, 0)," &
        "(1, 1, 20260228, 1, 0, 1, 0, 100, 7200, 0, 0, 0, 0)," &
        "(1, 1, 20260205, 1, 1, 1, 1, 101, 0, 300, 0, 0, 0)," &
        "(1, 1, 20260211, 1, 10, 2, 1, 3, 77, 0, 0, 0, 20260212)," &
        "(2, 1, 20260205, 1, 1, 1, 1, 3, 5555, 0, 0, 0, 0)",
        "INSERT INTO URTZM (KAISYA, TENPO, S_DATE, REGNO, DENP, GYO, BGYO, KUBN, MKUBN, KYAKU, URKEIS, KOSU, JAN) VALUES " &
        "(1, 1, 20260205, 1, 1, 1, 0, 1, 0, 1, 2000, 2, 4901)," &
        "(1, 1, 20260205, 1, 1, 2, 0, 1, 0, 1, 1000, 1, 0)," &
        "(1, 1, 20260206, 1, 2, 1, 0, 2, 0, 1, -500, -1, 0)," &
        "(1, 1, 20260115, 1, 9, 1, 0, 1, 0, 3, 400, 4, 0)," &
        "(1, 1, 20260120, 1, 20, 1, 0, 1, 0, 1, 999, 1, 0)",
        "INSERT INTO SYOHN (KAISYA, TENPO, CD, NM) VALUES (1, 0, 4901, 'COMMON'), (1, 1, 4901, 'STORE1')"}

    ''' <summary>February, customers by card code 1001 to 1002 (CD 1 and 2, and 3 through its parent).</summary>
    Private Shared Sub February(ByVal frm As Frm買掛売掛明細.mFrm買掛売掛明細)
        ' Card codes 1001–1002 admit customers 1 and 2, and customer 3 through its parent 1;
        ' customer 4 (1004) stays out.
        Range(frm, 1, 20260201, 20260228)
        Range(frm, 4, 1001, 1002)
    End Sub

    ''' <summary>KAURKAN as the host prepares it for customers 1 and 2, stores 1 and 2, February.</summary>
    Private Shared Sub PrepareKaurkan(ByVal f As Frm買掛売掛明細.mFrm買掛売掛明細, ByVal db As TestDb)
        InTransaction(f, db, Sub()
                                 Assert.True(f.FncKAURkan_Delete(1, 1))
                                 ' Customer 3 gets no KAURKAN row of its own; the tests below show
                                 ' it reached through its parent.
                                 Assert.True(f.FncKAURKAN_URInsert(1, 1, 1, 1, 2, 20260201, 20260228))
                                 Assert.True(f.FncKAURKAN_URInsert(1, 1, 2, 1, 2, 20260201, 20260228))
                             End Sub)
    End Sub

    <Fact>
    Public Sub Receivables_carry_forward_balance_and_slips_merge_by_customer()
        Dim db As New TestDb(Data)
        Dim frm = Run(Sub(f)
                          Ask(f, {4}, {11, 12, 13}, {1, 3, 7, 8})
                          February(f)
                      End Sub)
        Assert.False(frm.gblnCancel, db.Log)
        ' There are three rows, for customers 1, 2 and 3.
        Assert.Equal(3, frm.gintRowCo)
        ' Customer 1's 5000 is the 20260131 carry-forward; the older 4444 and the 20260228 row of
        ' 7200 do not count. Its balance is 0 because slip 20, on the 20th, precedes that
        ' carry-forward. Customer 2 carries 2000 from the 15th and a balance of 600 from slip 21
        ' on the 25th; slip 8 (DKUBN 4) and slip 10 (DELDATE set) stay out of its 1200. Customer 3
        ' has no carry-forward, so its January slip 9 gives a balance of 400.
        Assert.Equal("GKAYKU=1 U_KURI_KURI=5000 U_ZZAN_KURI=0 U_MEISAI_URI=3000 U_MEISAI_HENPIN=-500 U_MEISAI_NYUKIN=1000" & vbLf &
                     "GKAYKU=2 U_KURI_KURI=2000 U_ZZAN_KURI=600 U_MEISAI_URI=1200 U_MEISAI_HENPIN=0 U_MEISAI_NYUKIN=0" & vbLf &
                     "GKAYKU=3 U_KURI_KURI=0 U_ZZAN_KURI=400 U_MEISAI_URI=700 U_MEISAI_HENPIN=0 U_MEISAI_NYUKIN=0",
                     Dump(frm.gudtOutTable_1, "GKAYKU", "U_KURI_KURI", "U_ZZAN_KURI", "U_MEISAI_URI", "U_MEISAI_HENPIN", "U_MEISAI_NYUKIN"))
    End Sub

    <Fact>
    Public Sub Receivables_lines_of_the_period_and_of_the_earlier_balance()
        Dim db As New TestDb(Data)
        Dim frm = Run(Sub(f)
                          ' Groups 6 and 10 give rows by slip and line. Items 14 and 15 split
                          ' lines of the period from lines of the earlier balance.
                          Ask(f, {6, 10}, {14, 15}, {3, 7, 9})
                          February(f)
                      End Sub)
        Assert.False(frm.gblnCancel, db.Log)
        ' Slip 9, a January line of customer 3, fills only the earlier-balance columns, with 400
        ' and 4. Slip 2's −500 goes to HENPIN, not URI. Slip 20's line is absent.
        Assert.Equal("GDENP=1 GGYO=1 U_URTZM_URI=2000 U_URTZM_HENPIN=0 U_URTZM_KOSU=2 U_ZURTZM_URI=0 U_ZURTZM_KOSU=0" & vbLf &
                     "GDENP=1 GGYO=2 U_URTZM_URI=1000 U_URTZM_HENPIN=0 U_URTZM_KOSU=1 U_ZURTZM_URI=0 U_ZURTZM_KOSU=0" & vbLf &
                     "GDENP=2 GGYO=1 U_URTZM_URI=0 U_URTZM_HENPIN=-500 U_URTZM_KOSU=-1 U_ZURTZM_URI=0 U_ZURTZM_KOSU=0" & vbLf &
                     "GDENP=9 GGYO=1 U_URTZM_URI=0 U_URTZM_HENPIN=0 U_URTZM_KOSU=0 U_ZURTZM_URI=400 U_ZURTZM_KOSU=4",
                     Dump(frm.gudtOutTable_1, "GDENP", "GGYO", "U_URTZM_URI", "U_URTZM_HENPIN", "U_URTZM_KOSU", "U_ZURTZM_URI", "U_ZURTZM_KOSU"))
    End Sub

    <Fact>
    Public Sub Receivables_tax_and_taxable_amounts_by_closing_and_by_range()
        Dim db As New TestDb(Data)
        Dim frm = Run(Sub(f)
                          Ask(f, {4}, {22, 23, 24, 25}, {4, 25})
                          February(f)
                      End Sub)
        Assert.False(frm.gblnCancel, db.Log)
        ' Customer 1's DKUBN 0 row of 2500/250, dated the 28th, lands in the range columns.
        ' Customer 3's row dated 20260120 lands in the closing columns. Customer 2 has no DKUBN 0
        ' row, so it has no row here.
        Assert.Equal("GKAYKU=1 U_TAX_SIME_TAX=0 U_TAX_HANI_TAX=250 U_SIME_TAISYOU_D=0 U_HANI_TAISYOU_D=2500" & vbLf &
                     "GKAYKU=3 U_TAX_SIME_TAX=40 U_TAX_HANI_TAX=0 U_SIME_TAISYOU_D=400 U_HANI_TAISYOU_D=0",
                     Dump(frm.gudtOutTable_1, "GKAYKU", "U_TAX_SIME_TAX", "U_TAX_HANI_TAX", "U_SIME_TAISYOU_D", "U_HANI_TAISYOU_D"))
    End Sub

    <Fact>
    Public Sub Receivables_through_kaurkan_roll_children_up_to_their_parent()
        Dim db As New TestDb(Data)
        Dim frm = Run(Sub(f)
                          PrepareKaurkan(f, db)
                          ' There is no February call; the period comes from the KAURKAN rows made
                          ' just above.
                          Ask(f, {4}, {51, 52, 53, 55, 56, 57, 59}, {1, 3, 4, 6, 7, 8})
                      End Sub)
        Assert.False(frm.gblnCancel, db.Log)
        ' Customer 1's UR_MEISAI_URI is its own 3000 plus child 3's 700, giving 3700, while row 3
        ' shows 0 there. Customer 2's UR_URTZT_A_HARAI is 1200 + 600 (slip 21 on the 25th, after
        ' its carry-forward of the 15th), giving 1800. UR_URTZT_B_KURI 7200 is the 20260228
        ' carry-forward, and UR_TAX_TAX 300 is the DATA4 of the DKUBN 101 row.
        Assert.Equal("GKAYKU=1 UR_KURI_KURI=5000 UR_ZZAN_KURI=0 UR_MEISAI_URI=3700 UR_MEISAI_HENPIN=-500 UR_MEISAI_NYUKIN=1000 UR_ZAN_A_KURI=5000 UR_URTZT_A_KURI=2500 UR_URTZT_A_HARAI=2500 UR_URTZT_B_KURI=7200 UR_TAX_TAX=300" & vbLf &
                     "GKAYKU=2 UR_KURI_KURI=2000 UR_ZZAN_KURI=600 UR_MEISAI_URI=1200 UR_MEISAI_HENPIN=0 UR_MEISAI_NYUKIN=0 UR_ZAN_A_KURI=2000 UR_URTZT_A_KURI=0 UR_URTZT_A_HARAI=1800 UR_URTZT_B_KURI=0 UR_TAX_TAX=0" & vbLf &
                     "GKAYKU=3 UR_KURI_KURI=0 UR_ZZAN_KURI=0 UR_MEISAI_URI=0 UR_MEISAI_HENPIN=0 UR_MEISAI_NYUKIN=0 UR_ZAN_A_KURI=0 UR_URTZT_A_KURI=0 UR_URTZT_A_HARAI=700 UR_URTZT_B_KURI=0 UR_TAX_TAX=0",
                     Dump(frm.gudtOutTable_1, "GKAYKU", "UR_KURI_KURI", "UR_ZZAN_KURI", "UR_MEISAI_URI", "UR_MEISAI_HENPIN", "UR_MEISAI_NYUKIN",
                          "UR_ZAN_A_KURI", "UR_URTZT_A_KURI", "UR_URTZT_A_HARAI", "UR_URTZT_B_KURI", "UR_TAX_TAX"))
        ' Names come from KMF by customer code, not by card code.
        Assert.Equal("GKAYKU=1 KYAKUNM=ALPHA|GKAYKU=2 KYAKUNM=BETA|GKAYKU=3 KYAKUNM=", Dump(frm.gudtOutTable_1, "GKAYKU", "KYAKUNM").Replace(vbLf, "|"))

        ' A first group item that adds no column (11, the customer class) leaves no stray comma.
        For Each item As Integer In {51, 55, 13}
            ' Items 51 and 55 read through KAURKAN and give only customers 1 and 2. Item 13 reads
            ' the slips directly and adds customer 3, as in the first test.
            Dim classFirst = Run(Sub(f)
                                     PrepareKaurkan(f, db)
                                     Ask(f, {11, 4}, {item}, {1, 7})
                                     February(f)
                                 End Sub)
            Assert.Equal(If(item = 13, "GKAYKU=1|GKAYKU=2|GKAYKU=3", "GKAYKU=1|GKAYKU=2"), Dump(classFirst.gudtOutTable_1, "GKAYKU").Replace(vbLf, "|"))
        Next
    End Sub

    <Fact>
    Public Sub Receivables_through_kaurkan_lines()
        Dim db As New TestDb(Data)
        Dim frm = Run(Sub(f)
                          PrepareKaurkan(f, db)
                          Ask(f, {6, 10}, {54, 58}, {7, 8, 9})
                      End Sub)
        Assert.False(frm.gblnCancel, db.Log)
        ' JAN 4901 takes store 1's name, STORE1, over store 0's COMMON. The JAN 0 lines dump a
        ' single space rather than nothing. Slip 2 has URI 0, and its −500 shows in A_NYUKIN.
        Assert.Equal("GDENP=1 GGYO=1 UR_URTZM_URI=2000 UR_URTZM_KOSU=2 UR_URTZM_A_NYUKIN=2000 UR_URTZM_A_KOSU=2 SYOHNNM=STORE1" & vbLf &
                     "GDENP=1 GGYO=2 UR_URTZM_URI=1000 UR_URTZM_KOSU=1 UR_URTZM_A_NYUKIN=1000 UR_URTZM_A_KOSU=1 SYOHNNM= " & vbLf &
                     "GDENP=2 GGYO=1 UR_URTZM_URI=0 UR_URTZM_KOSU=-1 UR_URTZM_A_NYUKIN=-500 UR_URTZM_A_KOSU=-1 SYOHNNM= ",
                     Dump(frm.gudtOutTable_1, "GDENP", "GGYO", "UR_URTZM_URI", "UR_URTZM_KOSU", "UR_URTZM_A_NYUKIN", "UR_URTZM_A_KOSU", "SYOHNNM"))
    End Sub

    <Fact>
    Public Sub Receivables_switches_and_the_customer_range()
        Dim db As New TestDb(Data)
        Dim slips As Func(Of Action(Of Frm買掛売掛明細.mFrm買掛売掛明細), String) =
            Function(switch) Dump(Run(Sub(f)
                                          ' Each call groups by customer and fetches item 13; only
                                          ' the switch applied after February differs.
                                          Ask(f, {4}, {13}, {4, 7})
                                          February(f)
                                          switch(f)
                                      End Sub).gudtOutTable_1, "GKAYKU", "U_MEISAI_URI", "U_MEISAI_TAX")
        ' gblnDkubn0_Get brings customer 1's DKUBN 0 tax of 250 into U_MEISAI_TAX.
        Assert.Equal("GKAYKU=1 U_MEISAI_URI=3000 U_MEISAI_TAX=250" & vbLf & "GKAYKU=2 U_MEISAI_URI=1200 U_MEISAI_TAX=0" & vbLf &
                     "GKAYKU=3 U_MEISAI_URI=700 U_MEISAI_TAX=0", slips(Sub(f) f.gblnDkubn0_Get = True))
        ' Narrowing 基本 4 to 1002 leaves only customer 2; child 3 goes too, since its parent's card
        ' 1001 is now outside the range.
        Assert.Equal("GKAYKU=2 U_MEISAI_URI=1200 U_MEISAI_TAX=0", slips(Sub(f) Range(f, 4, 1002, 1002)))
        ' With the customer flag off its range still filters, and every row counts once.
        Dim unflagged = Run(Sub(f)
                                Ask(f, {4}, {12, 13}, {1, 7})
                                February(f)
                                f.gPara基本(4).blnWhereFlag = False
                                f.gPara基本(4).lngFrom = 0
                                f.gPara基本(4).lngTo = 999999
                            End Sub)
        ' Bounds of 0–999999 let customer 4 in with 8888. Customer 2's 600 and customer 1's 3000
        ' each appear once.
        Assert.Equal("GKAYKU=1 U_ZZAN_KURI=0 U_MEISAI_URI=3000" & vbLf & "GKAYKU=2 U_ZZAN_KURI=600 U_MEISAI_URI=1200" & vbLf &
                     "GKAYKU=3 U_ZZAN_KURI=400 U_MEISAI_URI=700" & vbLf & "GKAYKU=4 U_ZZAN_KURI=0 U_MEISAI_URI=8888",
                     Dump(unflagged.gudtOutTable_1, "GKAYKU", "U_ZZAN_KURI", "U_MEISAI_URI"))

        ' SNAME 999/402 VALUE1 1 counts DKUBN 4 slips; 999/40 VALUE1 1 takes product names from store 0.
        Using cnn = db.Connect()
            TestDb.Exec(cnn, "INSERT INTO SNAME (KAISYA, MAIN, SUB, VALUE1, VALUE2) VALUES (1, 999, 402, 1, 0), (1, 999, 40, 1, 0)")
        End Using
        ' With the switch back off, customer 2's 1533 is 1200 plus slip 8's DKUBN 4 333, and
        ' customer 1's tax returns to 0.
        Assert.Equal("GKAYKU=1 U_MEISAI_URI=3000 U_MEISAI_TAX=0" & vbLf & "GKAYKU=2 U_MEISAI_URI=1533 U_MEISAI_TAX=0" & vbLf &
                     "GKAYKU=3 U_MEISAI_URI=700 U_MEISAI_TAX=0", slips(Sub(f)
                                                                       End Sub))
        Dim names = Run(Sub(f)
                            PrepareKaurkan(f, db)
                            Ask(f, {6, 10}, {54}, {7})
                        End Sub)
        ' Only the first line is checked: JAN 4901 now takes store 0's name.
        Assert.Equal("GDENP=1 GGYO=1 SYOHNNM=COMMON", Dump(names.gudtOutTable_1, "GDENP", "GGYO", "SYOHNNM").Split(CChar(vbLf))(0))
    End Sub

    <Fact>
    Public Sub Receivables_kaurkan_variants_store_off_start_date_out_and_jutzt()
        Dim db As New TestDb(Data)
        ' One KAURKAN row per customer with TTENPO 0: only gblnKaurkanTenpoOff leaves the store out of the join.
        Dim storeOff As Func(Of Boolean, String) =
            Function(switch) Dump(Run(Sub(f)
                                          ' The host steps run in a transaction here as well, so
                                          ' the dialog reads committed rows.
                                          InTransaction(f, db, Sub()
                                                                   f.FncKAURkan_Delete(1, 1)
                                                                   f.FncKAURKAN_Insert(1, 1, 1, 20260131, 20260201, 20260228)
                                                                   f.FncKAURKAN_Insert(1, 1, 2, 20260115, 20260201, 20260228)
                                                               End Sub)
                                          Ask(f, {4}, {56}, {6})
                                          f.gblnKaurkanTenpoOff = switch
                                      End Sub).gudtOutTable_1, "GKAYKU", "UR_URTZT_A_HARAI")
        ' With the switch on, customer 1 gets 2500 and customer 2 gets 1800, as in the run with
        ' per-store rows.
        Assert.Equal("GKAYKU=1 UR_URTZT_A_HARAI=2500" & vbLf & "GKAYKU=2 UR_URTZT_A_HARAI=1800", storeOff(True))
        ' With the switch off, the TTENPO 0 rows match no store, so the table is empty and Dump
        ' returns an empty string.
        Assert.Equal("", storeOff(False))

        ' With KAURKAN starting on the 5th, gblnKAZanGetSDateOut leaves that day's slips out.
        Dim startOut As Func(Of Boolean, String) =
            Function(switch) Dump(Run(Sub(f)
                                          InTransaction(f, db, Sub()
                                                                   f.FncKAURkan_Delete(1, 1)
                                                                   f.FncKAURKAN_URInsert(1, 1, 1, 1, 2, 20260205, 20260228)
                                                               End Sub)
                                          Ask(f, {4}, {53}, {7})
                                          f.gblnKAZanGetSDateOut = switch
                                      End Sub).gudtOutTable_1, "GKAYKU", "UR_MEISAI_URI")
        ' With the switch off, the slip on the 5th counts: 3000 + child 3's 700 = 3700.
        Assert.Equal("GKAYKU=1 UR_MEISAI_URI=3700", startOut(False))
        ' With the switch on, only child 3's 700 from the 8th remains.
        Assert.Equal("GKAYKU=1 UR_MEISAI_URI=700", startOut(True))

        ' With the date switch off, a customer's KAURKAN rows for several stores count its rows once.
        Dim dateOff = Run(Sub(f)
                              PrepareKaurkan(f, db)
                              Ask(f, {4}, {55, 56, 57}, {1, 6})
                              ' Moving 基本 1's start to the 31st puts customer 1's 20260131
                              ' carry-forward inside the range.
                              Range(f, 1, 20260131, 20260228)
                              f.gblnKAUTKAN_Date_OFF = True
                          End Sub)
        ' Customer 1's 5000 appears once, not once per store. Customer 2's HARAI is 1200 only,
        ' because slip 21 of the 25th now falls before the range.
        Assert.Equal("GKAYKU=1 UR_ZAN_A_KURI=5000 UR_URTZT_A_HARAI=2500 UR_URTZT_B_KURI=5000" & vbLf & "GKAYKU=2 UR_ZAN_A_KURI=0 UR_URTZT_A_HARAI=1200 UR_URTZT_B_KURI=0",
                     Dump(dateOff.gudtOutTable_1, "GKAYKU", "UR_ZAN_A_KURI", "UR_URTZT_A_HARAI", "UR_URTZT_B_KURI"))

        ' gblnUseJUTZT reads the JUTZT lines (KUBN 11 for slip KUBN 1) and takes amounts from their URTZM line.
        Using cnn = db.Connect()
            TestDb.Exec(cnn, "INSERT INTO JUTZT (KAISYA, TENPO, S_DATE, REGNO, DENP, GYO, BGYO, KUBN, KYAKU, NIBSEQ1) VALUES (1, 1, 20260205, 1, 1, 1, 0, 11, 1, 77)")
        End Using
        Dim jutzt = Run(Sub(f)
                            PrepareKaurkan(f, db)
                            Ask(f, {6, 10}, {58}, {8})
                            f.gblnUseJUTZT = True
                        End Sub)
        Assert.Equal("GDENP=1 GGYO=1 UR_URTZM_A_NIBSEQ1=77 UR_URTZM_A_NYUKIN=2000", Dump(jutzt.gudtOutTable_1, "GDENP", "GGYO", "UR_URTZM_A_NIBSEQ1", "UR_URTZM_A_NYUKIN"))
    End Sub

End Class
