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
        "(2, 1, 20260205, 20260205, 101, 901, 1, 1, 0, 5555, 555, 0, 0, 0)"}

    Private Shared Sub February(ByVal frm As Frm買掛売掛明細.mFrm買掛売掛明細)
        Range(frm, 1, 20260201, 20260228)
        Range(frm, 3, 0, 999999)
    End Sub

    <Fact>
    Public Sub Payables_carry_forward_balance_and_slips_merge_by_supplier()
        Dim db As New TestDb(Data)
        Dim frm = Run(Sub(f)
                          Ask(f, {3}, {1, 2, 3}, {1, 2, 3, 4, 6})
                          February(f)
                          f.gParaソート(1).blnSort_Flag = True
                          f.gParaソート(1).strSort_Name = "GSIIRE"
                          f.gParaソート(1).intSort_Type = 1
                      End Sub)
        Assert.False(frm.gblnCancel, db.Log)
        Assert.Equal(3, frm.gintRowCo)
        Assert.Equal("GSIIRE=103 K_KURI_KURI=0 K_ZZAN_KURI=990 K_MEISAI_SIIRE=600 K_MEISAI_HENPIN=0 K_MEISAI_TAX=60 K_MEISAI_HARAI=0" & vbLf &
                     "GSIIRE=102 K_KURI_KURI=300 K_ZZAN_KURI=275 K_MEISAI_SIIRE=500 K_MEISAI_HENPIN=0 K_MEISAI_TAX=45 K_MEISAI_HARAI=0" & vbLf &
                     "GSIIRE=101 K_KURI_KURI=1500 K_ZZAN_KURI=0 K_MEISAI_SIIRE=2800 K_MEISAI_HENPIN=-300 K_MEISAI_TAX=250 K_MEISAI_HARAI=1500",
                     Dump(frm.gudtOutTable_1, "GSIIRE", "K_KURI_KURI", "K_ZZAN_KURI", "K_MEISAI_SIIRE", "K_MEISAI_HENPIN", "K_MEISAI_TAX", "K_MEISAI_HARAI"))
    End Sub

End Class
