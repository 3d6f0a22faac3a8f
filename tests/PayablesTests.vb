Imports Xunit

''' <summary>買掛 payables: data sets 1–5 and 31–36, and the totals 41–49.</summary>
Public Class PayablesTests

    ' Stores 1 and 2; suppliers 101 and 102 share 帳合 901, 103 has 903. KUBN 0 rows are carry-forwards.
    Friend Shared ReadOnly Data() As String = {
        "INSERT INTO TENPO (KAISYA, CD) VALUES (1, 1), (1, 2)",
        "INSERT INTO SIIRE (KAISYA, CD, CYOUAI) VALUES (1, 101, 901), (1, 102, 901), (1, 103, 903)",
        "INSERT INTO SITZT (KAISYA, TENPO, DDATE, S_DATE, SIIRE, CYOUAI, KUBN, DENP, ZAN, TKKEIN, TAXKKIN, SKEI, ITAK, DELDATE) VALUES " &
        "(1, 1, 20260131, 20260131, 101, 901, 0, 0, 1000, 0, 0, 0, 0, 0)," &
        "(1, 2, 20260131, 20260131, 101, 901, 0, 0, 500, 0, 0, 0, 0, 0)," &
        "(1, 1, 20251231, 20251231, 101, 901, 0, 0, 9999, 0, 0, 0, 0, 0)," &
        "(1, 1, 20260115, 20260115, 102, 901, 0, 0, 300, 0, 0, 0, 0, 0)," &
        "(1, 1, 20260110, 20260110, 102, 901, 1, 10, 0, 111, 11, 0, 0, 0)," &
        "(1, 1, 20260120, 20260120, 102, 901, 1, 11, 0, 250, 25, 0, 0, 0)," &
        "(1, 1, 20260115, 20260115, 103, 903, 1, 12, 0, 900, 90, 0, 0, 0)," &
        "(1, 1, 20260205, 20260205, 101, 901, 1, 1, 0, 2000, 200, 0, 0, 0)," &
        "(1, 1, 20260210, 20260210, 101, 901, 2, 2, 0, -300, -30, 0, 0, 0)," &
        "(1, 1, 20260215, 20260215, 101, 901, 30, 3, 0, 0, 0, 1500, 0, 0)," &
        "(1, 2, 20260207, 20260207, 101, 901, 1, 4, 0, 800, 80, 0, 0, 0)," &
        "(1, 1, 20260208, 20260208, 102, 901, 1, 5, 0, 400, 40, 0, 0, 0)," &
        "(1, 1, 20260209, 20260209, 102, 901, 21, 6, 0, 100, 0, 0, 0, 0)," &
        "(1, 1, 20260220, 20260220, 102, 901, 20, 7, 0, 0, 5, 0, 0, 0)," &
        "(1, 1, 20260212, 20260212, 103, 903, 1, 8, 0, 600, 60, 0, 1, 0)," &
        "(1, 1, 20260211, 20260211, 101, 901, 1, 9, 0, 7777, 777, 0, 0, 20260212)," &
        "(2, 1, 20260205, 20260205, 101, 901, 1, 1, 0, 5555, 555, 0, 0, 0)",
        "UPDATE SITZT SET TSKKEIN = 1800 WHERE KAISYA = 1 AND DENP = 1",
        "INSERT INTO SITZM (KAISYA, TENPO, DDATE, SIIRE, KUBN, MKUBN, DENP, GYO, DKEIN, KKEIN, KKEI, KKEIS, TAXKUBN, KOSU) VALUES " &
        "(1, 1, 20260205, 101, 1, 0, 1, 1, 1200, 1200, 1200, 1320, 0, 12)," &
        "(1, 1, 20260205, 101, 1, 1, 1, 2, 800, 800, 800, 880, 0, 8)," &
        "(1, 1, 20260210, 101, 2, 0, 2, 1, -300, -300, -300, -330, 0, -3)," &
        "(1, 1, 20260209, 102, 11, 0, 6, 1, 0, 50, 50, 50, 1, 1)," &
        "(1, 1, 20260208, 102, 1, 2, 7, 1, 999, 999, 999, 999, 0, 9)"}

    ''' <summary>
    ''' Lets only February 2026 through 基本 1 and opens 基本 3, the item that yields GSIIRE, to
    ''' 0–999999 so suppliers 101 to 103 all pass. The KAURKAN tests leave this out and take their
    ''' dates from KAURKAN instead.
    ''' </summary>
    Private Shared Sub February(ByVal frm As Frm買掛売掛明細.mFrm買掛売掛明細)
        Range(frm, 1, 20260201, 20260228)
        Range(frm, 3, 0, 999999)
    End Sub

    <Fact>
    Public Sub Payables_carry_forward_balance_and_slips_merge_by_supplier()
        ' The dialog reads whichever database the latest TestDb wrote into Settings.xml. So rows
        ' inserted later in this test, as on the 16th below, reach only this test's runs.
        Dim db As New TestDb(Data)
        Dim frm = Run(Sub(f)
                          Ask(f, {3}, {1, 2, 3}, {1, 2, 3, 4, 6})
                          February(f)
                          f.gParaソート(1).blnSort_Flag = True
                          f.gParaソート(1).strSort_Name = "GSIIRE"
                          f.gParaソート(1).intSort_Type = 1
                      End Sub)
        Assert.False(frm.gblnCancel, db.Log)
        ' There is one row per supplier, and intSort_Type 1 on GSIIRE orders them descending, with
        ' 103 first.
        Assert.Equal(3, frm.gintRowCo)
        ' For 101, the 1500 carry-forward is the 20260131 rows of stores 1 and 2 (1000 + 500); the
        ' older 9999 row does not count. SIIRE 2800 is 2000 + 800, leaving out slip 9 (DELDATE
        ' set) and company 2. Tax 250 is 200 − 30 + 80, and HARAI 1500 is the KUBN 30 SKEI. 102's
        ' balance of 275 is slip 11 (250 + 25), which comes after its 20260115 carry-forward; slip
        ' 10 on the 10th falls before it and drops out.
        Assert.Equal("GSIIRE=103 K_KURI_KURI=0 K_ZZAN_KURI=990 K_MEISAI_SIIRE=600 K_MEISAI_HENPIN=0 K_MEISAI_TAX=60 K_MEISAI_HARAI=0" & vbLf &
                     "GSIIRE=102 K_KURI_KURI=300 K_ZZAN_KURI=275 K_MEISAI_SIIRE=500 K_MEISAI_HENPIN=0 K_MEISAI_TAX=45 K_MEISAI_HARAI=0" & vbLf &
                     "GSIIRE=101 K_KURI_KURI=1500 K_ZZAN_KURI=0 K_MEISAI_SIIRE=2800 K_MEISAI_HENPIN=-300 K_MEISAI_TAX=250 K_MEISAI_HARAI=1500",
                     Dump(frm.gudtOutTable_1, "GSIIRE", "K_KURI_KURI", "K_ZZAN_KURI", "K_MEISAI_SIIRE", "K_MEISAI_HENPIN", "K_MEISAI_TAX", "K_MEISAI_HARAI"))

        ' A KUBN 3 slip's tax counts in the balance as in the tax column. A first group item that adds
        ' no column (4, the customer) leaves no stray comma.
        Using cnn = db.Connect()
            ' This adds 100 + 10 to supplier 103's earlier balance, which had no carry-forward. So
            ' K_ZZAN_KURI goes 990 → 1100 and K_ZZAN_TAX goes 90 → 100.
            TestDb.Exec(cnn, "INSERT INTO SITZT (KAISYA, TENPO, DDATE, SIIRE, KUBN, TKKEIN, TAXKKIN, DELDATE) VALUES (1, 1, 20260116, 103, 3, 100, 10, 0)")
        End Using
        Dim balance = Run(Sub(f)
                              Ask(f, {4, 3}, {2}, {1, 4})
                              February(f)
                          End Sub)
        ' Supplier 101 has no row: only item 2 is fetched, and 101 has no slips between its
        ' 20260131 carry-forward and February.
        Assert.Equal("GSIIRE=102 K_ZZAN_KURI=275 K_ZZAN_TAX=25" & vbLf & "GSIIRE=103 K_ZZAN_KURI=1100 K_ZZAN_TAX=100",
                     Dump(balance.gudtOutTable_1, "GSIIRE", "K_ZZAN_KURI", "K_ZZAN_TAX"))
    End Sub

    <Fact>
    Public Sub Payables_line_details_merge_by_slip_and_line()
        Dim db As New TestDb(Data)
        Dim frm = Run(Sub(f)
                          ' Groups 6 and 10 give one row per slip and line (GDENP, GGYO).
                          Ask(f, {6, 10}, {4, 5}, {2, 3, 4, 9, 13})
                          February(f)
                      End Sub)
        Assert.False(frm.gblnCancel, db.Log)
        ' The tax column is KKEIS less KKEI: 1320 − 1200 = 120, 880 − 800 = 80, and −330 − (−300)
        ' = −30. Slip 6's KUBN 11 line lands only in the GSIIRE column, as 50. Slip 7's line does
        ' not appear.
        Assert.Equal("GDENP=1 GGYO=1 K_SITZM_SIIRE=1200 K_SITZM_HENPIN=0 K_SITZM_KOSU=12 K_MEISAI_SITZM_SIIRE=1200 K_MEISAI_SITZM_TAX=120 K_MEISAI_SITZM_GSIIRE=0" & vbLf &
                     "GDENP=1 GGYO=2 K_SITZM_SIIRE=800 K_SITZM_HENPIN=0 K_SITZM_KOSU=8 K_MEISAI_SITZM_SIIRE=800 K_MEISAI_SITZM_TAX=80 K_MEISAI_SITZM_GSIIRE=0" & vbLf &
                     "GDENP=2 GGYO=1 K_SITZM_SIIRE=0 K_SITZM_HENPIN=-300 K_SITZM_KOSU=-3 K_MEISAI_SITZM_SIIRE=0 K_MEISAI_SITZM_TAX=-30 K_MEISAI_SITZM_GSIIRE=0" & vbLf &
                     "GDENP=6 GGYO=1 K_SITZM_SIIRE=0 K_SITZM_HENPIN=0 K_SITZM_KOSU=0 K_MEISAI_SITZM_SIIRE=0 K_MEISAI_SITZM_TAX=0 K_MEISAI_SITZM_GSIIRE=50",
                     Dump(frm.gudtOutTable_1, "GDENP", "GGYO", "K_SITZM_SIIRE", "K_SITZM_HENPIN", "K_SITZM_KOSU", "K_MEISAI_SITZM_SIIRE", "K_MEISAI_SITZM_TAX", "K_MEISAI_SITZM_GSIIRE"))
    End Sub

    ''' <summary>KAURKAN as the host prepares it: suppliers 101 to 103, stores 1 and 2, from February 1 to edate.</summary>
    Private Shared Sub PrepareKaurkan(ByVal f As Frm買掛売掛明細.mFrm買掛売掛明細, ByVal db As TestDb, ByVal edate As Integer)
        ' Every call is asserted, so a failed delete or insert stops the test here instead of
        ' surfacing later as missing rows.
        InTransaction(f, db, Sub()
                                 Assert.True(f.FncKAURkan_Delete(1, 1))
                                 For Each supplier As Integer In {101, 102, 103}
                                     Assert.True(f.FncKAURKAN_KaInsert(1, 1, supplier, 1, 2, 20260201, edate))
                                 Next
                             End Sub)
    End Sub

    <Fact>
    Public Sub Payables_through_kaurkan_merge_by_store_and_supplier()
        Dim db As New TestDb(Data)
        ' There is no February call: with the date switch left off, the dates come from the
        ' KAURKAN rows.
        Dim frm = Run(Sub(f)
                          PrepareKaurkan(f, db, 20260228)
                          Ask(f, {2, 3}, {31, 32, 33}, {1, 2, 3, 4})
                      End Sub)
        Assert.False(frm.gblnCancel, db.Log)
        ' Store 1's tax for 101 is 200 − 30 = 170, because store 2's 80 now sits in a row of its
        ' own. Supplier 103's earlier balance of 990 still counts although its slip precedes
        ' February.
        Assert.Equal("GTENPO=1 GSIIRE=101 KA_KURI_KURI=1000 KA_ZZAN_KURI=0 KA_MEISAI_SIIRE=2000 KA_MEISAI_HENPIN=-300 KA_MEISAI_TAX=170" & vbLf &
                     "GTENPO=1 GSIIRE=102 KA_KURI_KURI=300 KA_ZZAN_KURI=275 KA_MEISAI_SIIRE=500 KA_MEISAI_HENPIN=0 KA_MEISAI_TAX=45" & vbLf &
                     "GTENPO=1 GSIIRE=103 KA_KURI_KURI=0 KA_ZZAN_KURI=990 KA_MEISAI_SIIRE=600 KA_MEISAI_HENPIN=0 KA_MEISAI_TAX=60" & vbLf &
                     "GTENPO=2 GSIIRE=101 KA_KURI_KURI=500 KA_ZZAN_KURI=0 KA_MEISAI_SIIRE=800 KA_MEISAI_HENPIN=0 KA_MEISAI_TAX=80",
                     Dump(frm.gudtOutTable_1, "GTENPO", "GSIIRE", "KA_KURI_KURI", "KA_ZZAN_KURI", "KA_MEISAI_SIIRE", "KA_MEISAI_HENPIN", "KA_MEISAI_TAX"))

        ' A first group item that adds no column (4, the customer) leaves no stray comma.
        Dim customerFirst = Run(Sub(f)
                                    PrepareKaurkan(f, db, 20260228)
                                    Ask(f, {4, 3}, {31}, {1})
                                End Sub)
        ' Supplier 103 has no row, because item 31 holds only carry-forwards and 103 has none.
        Assert.Equal("GSIIRE=101 KA_KURI_KURI=1500" & vbLf & "GSIIRE=102 KA_KURI_KURI=300", Dump(customerFirst.gudtOutTable_1, "GSIIRE", "KA_KURI_KURI"))
    End Sub

    <Fact>
    Public Sub Payables_kaurkan_lines_and_the_date_range_switch()
        Dim db As New TestDb(Data)
        ' KAURKAN ends on the 9th: with the switch off its EDATE bounds the slips, with it on 基本 1 does.
        Dim lines = Run(Sub(f)
                            PrepareKaurkan(f, db, 20260209)
                            Ask(f, {6, 10}, {34, 36}, {2, 3, 4, 13})
                        End Sub)
        ' Slip 2 (the 10th) drops out, because KAURKAN ends on the 9th; slip 1 (the 5th) and slip
        ' 6 (the 9th) fall inside its span.
        Assert.Equal("GDENP=1 GGYO=1 KA_SITZM_SIIRE=1200 KA_MEISAI_SITZM_TAX=120 KA_MEISAI_SITZM_GSIIRE=0" & vbLf &
                     "GDENP=1 GGYO=2 KA_SITZM_SIIRE=800 KA_MEISAI_SITZM_TAX=80 KA_MEISAI_SITZM_GSIIRE=0" & vbLf &
                     "GDENP=6 GGYO=1 KA_SITZM_SIIRE=0 KA_MEISAI_SITZM_TAX=0 KA_MEISAI_SITZM_GSIIRE=50",
                     Dump(lines.gudtOutTable_1, "GDENP", "GGYO", "KA_SITZM_SIIRE", "KA_MEISAI_SITZM_TAX", "KA_MEISAI_SITZM_GSIIRE"))

        Dim slips As Func(Of Boolean, String) =
            Function(dateOff) Dump(Run(Sub(f)
                                           PrepareKaurkan(f, db, 20260209)
                                           Ask(f, {3}, {33}, {2, 4})
                                           February(f)
                                           f.gblnKAUTKAN_Date_OFF = dateOff
                                       End Sub).gudtOutTable_1, "GSIIRE", "KA_MEISAI_SIIRE", "KA_MEISAI_TAX")
        ' With the switch off, supplier 101's tax is 200 + 80 = 280, losing the −30 of the 10th.
        ' Supplier 102 keeps 400 + 100 = 500 and 40 of tax, losing the 5 dated the 20th. Supplier
        ' 103's only slip is on the 12th, so it has no row.
        Assert.Equal("GSIIRE=101 KA_MEISAI_SIIRE=2800 KA_MEISAI_TAX=280" & vbLf & "GSIIRE=102 KA_MEISAI_SIIRE=500 KA_MEISAI_TAX=40", slips(False))
        ' With the switch on, 基本 1's February bounds apply, and the values match the first test's
        ' run without KAURKAN.
        Assert.Equal("GSIIRE=101 KA_MEISAI_SIIRE=2800 KA_MEISAI_TAX=250" & vbLf & "GSIIRE=102 KA_MEISAI_SIIRE=500 KA_MEISAI_TAX=45" & vbLf &
                     "GSIIRE=103 KA_MEISAI_SIIRE=600 KA_MEISAI_TAX=60", slips(True))
    End Sub

    <Fact>
    Public Sub Totals_add_and_subtract_the_items_marked_for_them()
        Dim db As New TestDb(Data)
        Dim frm = Run(Sub(f)
                          ' Total 41 adds items 1, 2 and 3. Total 42 adds item 3 and subtracts
                          ' item 2, because intTotal42 = 2 marks subtraction.
                          Ask(f, {3}, {1, 2, 3, 41, 42}, {1, 2})
                          February(f)
                          f.gPara取得(1).intTotal41 = 1
                          f.gPara取得(2).intTotal41 = 1
                          f.gPara取得(3).intTotal41 = 1
                          f.gPara取得(3).intTotal42 = 1
                          f.gPara取得(2).intTotal42 = 2
                      End Sub)
        Assert.False(frm.gblnCancel, db.Log)
        ' For 102, TOT1_KURI is 300 + 275 + 0 = 575 and TOT1_SIIRE is 0 + 250 + 500 = 750.
        ' TOT2_KURI is 0 − 275 and TOT2_SIIRE is 500 − 250 = 250. For 103, TOT2_SIIRE is 600 − 900
        ' = −300.
        Assert.Equal("GSIIRE=101 TOT1_KURI=1500 TOT1_SIIRE=2800 TOT2_KURI=0 TOT2_SIIRE=2800" & vbLf &
                     "GSIIRE=102 TOT1_KURI=575 TOT1_SIIRE=750 TOT2_KURI=-275 TOT2_SIIRE=250" & vbLf &
                     "GSIIRE=103 TOT1_KURI=990 TOT1_SIIRE=1500 TOT2_KURI=-990 TOT2_SIIRE=-300",
                     Dump(frm.gudtOutTable_1, "GSIIRE", "TOT1_KURI", "TOT1_SIIRE", "TOT2_KURI", "TOT2_SIIRE"))
    End Sub

    <Fact>
    Public Sub Payables_switches_change_which_slips_count()
        Dim db As New TestDb(Data)
        Dim slips As Func(Of Action(Of Frm買掛売掛明細.mFrm買掛売掛明細), String) =
            Function(switch) Dump(Run(Sub(f)
                                          ' Each call runs the same request: grouped by supplier,
                                          ' with item 3 and details 2 and 4. Only the switch set
                                          ' after February differs.
                                          Ask(f, {3}, {3}, {2, 4})
                                          February(f)
                                          switch(f)
                                      End Sub).gudtOutTable_1, "GSIIRE", "K_MEISAI_SIIRE", "K_MEISAI_TAX")
        ' gblnKubn20_Out drops 102's KUBN 20 slip, taking its tax from 45 to 40; the other values
        ' stay as in the default run.
        Assert.Equal("GSIIRE=101 K_MEISAI_SIIRE=2800 K_MEISAI_TAX=250" & vbLf & "GSIIRE=102 K_MEISAI_SIIRE=500 K_MEISAI_TAX=40" & vbLf &
                     "GSIIRE=103 K_MEISAI_SIIRE=600 K_MEISAI_TAX=60", slips(Sub(f) f.gblnKubn20_Out = True))
        ' gblnBudumi gives 101 the 1800 that Data's UPDATE put into TSKKEIN on slip 1. Tax is 0
        ' for every supplier, and suppliers without TSKKEIN keep their rows at 0.
        Assert.Equal("GSIIRE=101 K_MEISAI_SIIRE=1800 K_MEISAI_TAX=0" & vbLf & "GSIIRE=102 K_MEISAI_SIIRE=0 K_MEISAI_TAX=0" & vbLf &
                     "GSIIRE=103 K_MEISAI_SIIRE=0 K_MEISAI_TAX=0", slips(Sub(f) f.gblnBudumi = True))

        ' SNAME 999/259 VALUE2 1 leaves consigned (ITAK 1) slips out; 999/260 VALUE2 1 lets DELDATE 1109 in.
        Using cnn = db.Connect()
            TestDb.Exec(cnn, "INSERT INTO SNAME (KAISYA, MAIN, SUB, VALUE1, VALUE2) VALUES (1, 999, 259, 0, 1), (1, 999, 260, 0, 1)")
            TestDb.Exec(cnn, "INSERT INTO SITZT (KAISYA, TENPO, DDATE, SIIRE, KUBN, TKKEIN, ITAK, DELDATE) VALUES (1, 1, 20260225, 101, 1, 50, 0, 1109)")
        End Using
        ' With no switch set, 101 gains the 50 of the DELDATE 1109 row (2800 → 2850), and 103
        ' drops out with its ITAK 1 slip.
        Assert.Equal("GSIIRE=101 K_MEISAI_SIIRE=2850 K_MEISAI_TAX=250" & vbLf & "GSIIRE=102 K_MEISAI_SIIRE=500 K_MEISAI_TAX=45",
                     slips(Sub(f)
                           End Sub))
    End Sub

    <Fact>
    Public Sub Payables_by_chouai_group_suppliers_that_share_it()
        Dim db As New TestDb(Data)
        Dim frm = Run(Sub(f)
                          Ask(f, {12}, {1, 2, 3}, {1, 2})
                          February(f)
                          ' Opens the 帳合 range so that both 901 and 903 pass.
                          Range(f, 12, 0, 999999)
                          f.gbln帳合Type = True
                      End Sub)
        Assert.False(frm.gblnCancel, db.Log)
        ' 帳合 901 covers 101 and 102, yet shows 1500 and 0 rather than 1800 and 275. Its
        ' carry-forward is taken at the latest date among its rows, 20260131, and 102's row of the
        ' 15th and slip of the 20th fall before it. SIIRE is 2800 + 500 = 3300.
        Assert.Equal("GCYOUAI=901 K_KURI_KURI=1500 K_ZZAN_KURI=0 K_MEISAI_SIIRE=3300" & vbLf &
                     "GCYOUAI=903 K_KURI_KURI=0 K_ZZAN_KURI=990 K_MEISAI_SIIRE=600",
                     Dump(frm.gudtOutTable_1, "GCYOUAI", "K_KURI_KURI", "K_ZZAN_KURI", "K_MEISAI_SIIRE"))
    End Sub

End Class
