Imports System.IO
Imports System.Windows.Forms
Imports Xunit

''' <summary>The dialog's cancel, start-failure and query-failure paths.</summary>
Public Class DialogTests

    <Fact>
    Public Sub Cancel_between_items_stops_the_run_and_closes_the_dialog()
        Dim db As New TestDb(PayablesTests.Data)
        Dim frm As Frm買掛売掛明細.mFrm買掛売掛明細 = Nothing
        ' The result is searched below for the texts of the messages shown while the body ran.
        Dim messages = DismissingMessages(
            Sub()
                frm = Run(Sub(f)
                              Ask(f, {3}, {1, 2, 3}, {1, 2})
                              Range(f, 1, 20260201, 20260228)
                              Range(f, 3, 0, 999999)
                              ' The user clicks 中止 while item 1 runs; the click is handled at the next item.
                              Dim button As Button = CType(f.Controls("btnCancel"), Button)
                              Dim clicked As Boolean = False
                              ' The first change of the cancel button's text serves as the sign
                              ' that the run has begun. The flag keeps any later text change from
                              ' clicking again. BeginInvoke posts the click to the form's message
                              ' queue, so it is handled after this handler returns rather than
                              ' inside it.
                              AddHandler button.TextChanged, Sub()
                                                                 If clicked Then Return
                                                                 clicked = True
                                                                 f.BeginInvoke(New MethodInvoker(AddressOf button.PerformClick))
                                                             End Sub
                          End Sub)
            End Sub)
        Assert.True(frm.gblnCancel)
        ' Either state counts as closed: the dialog may have been disposed or only hidden.
        Assert.True(frm.IsDisposed OrElse Not frm.Visible)
        Assert.Contains(messages, Function(m) m.Contains("処理中断が宣言されました."))
        Assert.Contains("ユーザーキャンセルされました。", db.Log)
        ' Item 1 ran before the click; item 3 (K_MEISAI) never did.
        Assert.Equal(1800D, frm.gudtOutTable_1.Compute("SUM(K_KURI_KURI)", ""))
        Assert.Equal(0D, frm.gudtOutTable_1.Compute("SUM(K_MEISAI_SIIRE)", ""))
    End Sub

    <Fact>
    Public Sub Start_failure_shows_a_message_and_closes_at_once()
        Dim db As New TestDb(PayablesTests.Data)
        ' Each attempt runs the dialog afresh and checks the same outcome: the expected message,
        ' the cancel flag set and no output rows.
        Dim start As Func(Of String, Frm買掛売掛明細.mFrm買掛売掛明細) =
            Function(expected)
                Dim frm As Frm買掛売掛明細.mFrm買掛売掛明細 = Nothing
                Dim messages = DismissingMessages(Sub() frm = Run(Sub(f) Ask(f, {3}, {3}, {2})))
                Assert.Contains(messages, Function(m) m.Contains(expected))
                Assert.True(frm.gblnCancel)
                Assert.Equal(0, frm.gudtOutTable_1.Rows.Count)
                Return frm
            End Function

        ' The database file is missing: the connection can't be opened.
        db.WriteSettings("Data Source=" & Path.Combine(db.Folder, "missing.db"))
        start("データベースに接続できませんでした。強制終了いたします。")
        ' The settings file is missing: the common start fails.
        File.Delete(TestDb.SettingsPath)
        start("プログラム開始できませんでした。強制終了いたします。")
        ' Both failed starts are checked here at once, so neither may have logged END.
        Assert.DoesNotContain("END", db.Log)
    End Sub

    <Fact>
    Public Sub A_failing_query_is_logged_and_the_rest_is_skipped()
        Dim db As New TestDb(PayablesTests.Data)
        Dim frm = Run(Sub(f)
                          Ask(f, {6, 10}, {3, 4}, {2})
                          Range(f, 1, 20260201, 20260228)
                          ' Hint 7 goes into item 3's SQL (hint 6 into item 4's).
                          f.gParaヒント(7).strHinto = " BROKEN( "
                      End Sub)
        ' The broken hint makes item 3's statement fail, which cancels the run with no rows
        ' counted or written out.
        Assert.True(frm.gblnCancel)
        Assert.Equal(0, frm.gintRowCo)
        Assert.Equal(0, frm.gudtOutTable_1.Rows.Count)
        ' The logged text begins " SELECT  BROKEN(", so the hint sits directly after SELECT.
        Assert.Contains(vbTab & "ERR" & vbTab & ",Frm買掛売掛明細" & vbTab & " SELECT  BROKEN(", db.Log)
        ' No statement containing FROM  SITZM was logged, so the statement after the failing one
        ' never ran.
        Assert.DoesNotContain("FROM  SITZM", db.Log)
    End Sub

End Class
