' Builds SQL text for payables queries on the SITZT table, using Oracle syntax such as DECODE, NVL
' and the (+) outer join. The two entry builders (balance and carry-forward) reset the shared
' string fields mstrSQL_Head, mstrSQL_Item, mstrSQL_From, mstrSQL_Where and mstrSQL_Group. They
' then call helpers in a fixed order that append to those fields, and join them into mstrSQL. The
' From helpers add a derived table Z that pairs each supplier (or CYOUAI code) with each store and
' the latest KUBN 0 date before the period start. The WHERE clauses join A to Z on those columns.
' gPara明細 flags choose which columns are emitted, gPara基本 entries supply the filters, and
' gbln帳合Type switches between the supplier and CYOUAI variants.
Partial Public Class mFrm買掛売掛明細
    Inherits System.Windows.Forms.Form

#Region "/* 宣言    */"

#End Region


    '   買掛(地区合計ＪＳ対応）

#Region "/* 買掛売掛明細のSQL作成関数 */"

    ''' <summary>
    ''' Appends one unaggregated column per selected detail to mstrSQL_Item, so each SITZT row
    ''' yields its own values rather than a sum. Details whose Case has no body, or whose number has
    ''' no Case, add nothing. Every fragment starts with a comma, so it must follow columns already
    ''' in the select list.
    ''' </summary>
    Private Sub sub買掛明細_合計(ByVal int取得 As Integer)
        Dim i As Integer
        Dim str親項目名 As String

        ' The alias of each column is the parent name for int取得 followed by the detail name from
        ' mstr明細(i).
        str親項目名 = mstr取得(int取得)

        For i = 1 To C_明細

            If gPara明細(i).blnGetFlag = True Then
                Dim str項目名 As String = str親項目名 & mstr明細(i)
                Select Case i
                    Case 1     '金額
                    Case 2     '仕入
                        ' Purchase amount is KKEIN only for KUBN 1; every other row contributes 0,
                        ' and a null KKEIN becomes 0.
                        mstrSQL_Item = mstrSQL_Item & " ," & "CASE A.KUBN WHEN 1 THEN COALESCE(A.KKEIN ,0 ) ELSE 0 END AS " & str項目名
                    Case 3     '企画
                        mstrSQL_Item = mstrSQL_Item & " ," & "CASE A.KUBN WHEN 2 THEN COALESCE(A.KKEIN ,0 ) WHEN 3 THEN COALESCE(A.KKEIN ,0 ) ELSE 0 END AS " & str項目名
                    Case 4     '消費税
                        ' Tax is computed as KKEIS minus KKEI, only for TAXKUBN 0 and KUBN 1 to 3.
                        ' Example: KUBN 1, TAXKUBN 0, KKEI 1000, KKEIS 1100 gives 100. If either
                        ' column is null the difference is null and COALESCE turns it into 0.
                        mstrSQL_Item = mstrSQL_Item & " ,CASE A.TAXKUBN WHEN 0 THEN "
                        mstrSQL_Item = mstrSQL_Item & "       CASE A.KUBN WHEN 1 THEN COALESCE(A.KKEIS - A.KKEI ,0 ) "
                        mstrSQL_Item = mstrSQL_Item & "                   WHEN 2 THEN COALESCE(A.KKEIS - A.KKEI ,0 ) "
                        mstrSQL_Item = mstrSQL_Item & "                   WHEN 3 THEN COALESCE(A.KKEIS - A.KKEI ,0 ) "
                        mstrSQL_Item = mstrSQL_Item & "                   ELSE 0 END "
                        mstrSQL_Item = mstrSQL_Item & "                 ELSE 0 END AS " & str項目名
                    Case 5
                    Case 6
                    Case 7
                    Case 8
                    Case 9
                    Case 10
                    Case 11
                    Case 12
                    Case 13     '前受け
                        mstrSQL_Item = mstrSQL_Item & " ," & "CASE A.KUBN WHEN 11 THEN COALESCE(A.KKEIN ,0 ) ELSE 0 END AS " & str項目名
                    Case 14     '判取金額
                        mstrSQL_Item = mstrSQL_Item & " ," & "CASE A.KUBN WHEN 12 THEN COALESCE(A.KKEIN ,0 ) ELSE 0 END AS " & str項目名
                    Case 15     '本体金額（測定送料含）
                        ' For TAXKUBN 0 and KUBN 1 to 3 this yields KKEI. The same row as above
                        ' (KKEI 1000) gives 1000 here and under detail 25, which emits the
                        ' identical expression.
                        mstrSQL_Item = mstrSQL_Item & " ,CASE A.TAXKUBN WHEN 0 THEN "
                        mstrSQL_Item = mstrSQL_Item & "       CASE A.KUBN WHEN 1 THEN COALESCE(A.KKEI ,0 ) "
                        mstrSQL_Item = mstrSQL_Item & "                   WHEN 2 THEN COALESCE(A.KKEI ,0 ) "
                        mstrSQL_Item = mstrSQL_Item & "                   WHEN 3 THEN COALESCE(A.KKEI ,0 ) "
                        mstrSQL_Item = mstrSQL_Item & "                   ELSE 0 END "
                        mstrSQL_Item = mstrSQL_Item & "                 ELSE 0 END AS " & str項目名
                    Case 16     '現金金額
                    Case 17
                    Case 18
                    Case 19
                    Case 20
                    Case 21
                    Case 22
                    Case 23
                    Case 24
                    Case 25     '本体金額（税抜・非課税含）
                        mstrSQL_Item = mstrSQL_Item & " ,CASE A.TAXKUBN WHEN 0 THEN "
                        mstrSQL_Item = mstrSQL_Item & "       CASE A.KUBN WHEN 1 THEN COALESCE(A.KKEI ,0 ) "
                        mstrSQL_Item = mstrSQL_Item & "                   WHEN 2 THEN COALESCE(A.KKEI ,0 ) "
                        mstrSQL_Item = mstrSQL_Item & "                   WHEN 3 THEN COALESCE(A.KKEI ,0 ) "
                        mstrSQL_Item = mstrSQL_Item & "                   ELSE 0 END "
                        mstrSQL_Item = mstrSQL_Item & "                 ELSE 0 END AS " & str項目名
                    Case 26     '税抜（非課税除く）
                        ' Only TAXKUBN 1 rows give a value here, and they give KKEIS rather than
                        ' KKEI. The TAXKUBN 0 example row above yields 0 in this column.
                        mstrSQL_Item = mstrSQL_Item & " ,CASE A.TAXKUBN WHEN 1 THEN "
                        mstrSQL_Item = mstrSQL_Item & "       CASE A.KUBN WHEN 1 THEN COALESCE(A.KKEIS ,0 ) "
                        mstrSQL_Item = mstrSQL_Item & "                   WHEN 2 THEN COALESCE(A.KKEIS ,0 ) "
                        mstrSQL_Item = mstrSQL_Item & "                   WHEN 3 THEN COALESCE(A.KKEIS ,0 ) "
                        mstrSQL_Item = mstrSQL_Item & "                   ELSE 0 END "
                        mstrSQL_Item = mstrSQL_Item & "       ELSE 0 END AS " & str項目名
                    Case 27     '非課税
                        ' Only TAXKUBN 2 rows with KUBN 1 to 3 contribute KKEI. Together with
                        ' detail 25 (TAXKUBN 0), this splits KKEI for those KUBN by tax kind.
                        mstrSQL_Item = mstrSQL_Item & " ,CASE A.TAXKUBN WHEN 2 THEN "
                        mstrSQL_Item = mstrSQL_Item & "       CASE A.KUBN WHEN 1 THEN COALESCE(A.KKEI ,0 ) "
                        mstrSQL_Item = mstrSQL_Item & "                   WHEN 2 THEN COALESCE(A.KKEI ,0 ) "
                        mstrSQL_Item = mstrSQL_Item & "                   WHEN 3 THEN COALESCE(A.KKEI ,0 ) "
                        mstrSQL_Item = mstrSQL_Item & "                   ELSE 0 END "
                        mstrSQL_Item = mstrSQL_Item & "                 ELSE 0 END AS " & str項目名
                    Case 28     '原価
                        ' Unlike details 15, 25 and 27, this ignores TAXKUBN, so it covers KKEI
                        ' for KUBN 1 to 3 whatever the tax kind.
                        mstrSQL_Item = mstrSQL_Item & " ,CASE A.KUBN WHEN 1 THEN COALESCE(A.KKEI ,0 ) "
                        mstrSQL_Item = mstrSQL_Item & "              WHEN 2 THEN COALESCE(A.KKEI ,0 ) "
                        mstrSQL_Item = mstrSQL_Item & "              WHEN 3 THEN COALESCE(A.KKEI ,0 ) "
                        mstrSQL_Item = mstrSQL_Item & "              ELSE 0 END AS " & str項目名
                    Case 39     '税表示番号
                        ' Details 39 to 42 pass a tax column through with null replaced by 0. The
                        ' alias follows the expression directly, without AS.
                        mstrSQL_Item = mstrSQL_Item & " ,COALESCE(A.TAXNO ,0 ) " & str項目名
                    Case 40     '税率
                        mstrSQL_Item = mstrSQL_Item & " ,COALESCE(A.TAXRATE ,0 ) " & str項目名
                    Case 41     '税表示番号（受上）
                        mstrSQL_Item = mstrSQL_Item & " ,COALESCE(A.TAXNO_D ,0 ) " & str項目名
                    Case 42     '税率（受上）
                        mstrSQL_Item = mstrSQL_Item & " ,COALESCE(A.TAXRATE_D ,0 ) " & str項目名
                End Select
            End If
        Next i
    End Sub

    ''' <summary>
    ''' Builds mstrSQL for the payable balance. The steps are: reset the shared fragments, set the
    ''' base WHERE, clear table checks, run sub買掛_基本, append the Z table, append the items, add the
    ''' date and key joins, then concatenate. The item and where helpers append to text set here, so
    ''' this order must be kept.
    ''' </summary>
    Private Sub sub買掛の買掛残高を取得(ByVal int取得 As Integer)
        mstrSQL = ""
        mstrSQL_Head = " SELECT "
        ' The text of gParaヒント(7).strHinto is placed directly after SELECT, ahead of every item
        ' fragment.
        mstrSQL_Head = mstrSQL_Head & gParaヒント(7).strHinto
        mstrSQL_Item = ""
        mstrSQL_From = " FROM  SITZT A "
        mstrSQL_Where = " WHERE A.KAISYA = " & gintIni会社

        ' With gintUriITAK_ON at 0 only rows with DELDATE 0 are read; otherwise rows with DELDATE
        ' 1109 are included as well.
        If gintUriITAK_ON = 0 Then      '委託ON/OFF別 091109
            mstrSQL_Where = mstrSQL_Where & "  AND A.DELDATE = 0 "
        Else
            mstrSQL_Where = mstrSQL_Where & "  AND A.DELDATE IN( 0, 1109 )"
        End If

        ' Setting gblnKubn20_Out to True drops KUBN 20 rows. Because KUBN 20 feeds only the tax
        ' terms of the balance column, this removes that tax from the total.
        If gblnKubn20_Out = False Then
            mstrSQL_Where = mstrSQL_Where & "  AND A.KUBN IN ( 1,2,3,20,21,23,29,30,31,32,33,34,35,36,37,38,39 )"
        Else
            mstrSQL_Where = mstrSQL_Where & "  AND A.KUBN IN ( 1,2,3,   21,23,29,30,31,32,33,34,35,36,37,38,39 )"
        End If

        ' SQL's != comparison also excludes rows whose ITAK is null, not only rows where it is 1.
        If gintITAK_Off = 1 Then        '委託外ＯＦＦ 091109
            mstrSQL_Where = mstrSQL_Where & "  AND A.ITAK != 1 "
        End If

        ' Ties each SITZT row to the Z rows of its store. Z is defined in the FROM text appended
        ' by sub買掛_From or sub買掛帳合_From.
        mstrSQL_Where = mstrSQL_Where & "  AND A.TENPO  = Z.ZTENPO "
        ' Grouping is reset to empty here. The item columns are SUMs, so without a GROUP BY added
        ' later the query returns one aggregated row.
        mstrSQL_Group = ""

        subTable_Chk_Clear()
        sub買掛_基本()
        ' The choice here must match sub買掛残高_Where, which joins on ZSIIRE only for the supplier
        ' form and on ZCYOUAI only for the CYOUAI form.
        If gbln帳合Type = False Then
            sub買掛_From()
        Else
            sub買掛帳合_From()
        End If
        sub買掛残高_アイテム(int取得)
        sub買掛残高_Where()
        mstrSQL = mstrSQL_Head & mstrSQL_Item & mstrSQL_From & mstrSQL_Where & mstrSQL_Group ' ORDER BY を削除
    End Sub
    ''' <summary>
    ''' Appends aggregated balance columns, one per selected detail, to mstrSQL_Item. Each term is a
    ''' SUM over DECODE on KUBN, so each KUBN adds only its own amount or tax and every other row
    ''' adds 0.
    ''' </summary>
    Private Sub sub買掛残高_アイテム(ByVal int取得 As Integer)
        Dim i As Integer
        Dim str親項目名 As String

        str親項目名 = mstr取得(int取得)

        For i = 1 To C_明細
            If gPara明細(i).blnGetFlag = True Then
                Dim str項目名 As String = str親項目名 & mstr明細(i)
                Select Case i
                    ' Column 1 equals columns 2 + 3 + 4, plus the KUBN 20 tax, minus column 6.
                    ' With KUBN 20 excluded by gblnKubn20_Out, it is exactly 2 + 3 + 4 − 6.
                    Case 1     '金額
                        ' When gblnBudumi is True the TSKKEIN and TAXSKKIN columns are used,
                        ' otherwise TKKEIN and TAXKKIN, with the same terms. Balance = amounts
                        ' of KUBN 1, 2, 3, 21, 23 plus tax of KUBN 1, 2, 3, 20, 29 minus SKEI of
                        ' KUBN 30 to 39. Example: KUBN 1 with amount 1000 and tax 100, plus
                        ' KUBN 30 with SKEI 50, gives 1050.
                        If gblnBudumi = True Then
                            mstrSQL_Item = mstrSQL_Item & " ,+SUM(DECODE (A.KUBN ,1 ,NVL(A.TSKKEIN  ,0 ),0)) "
                            mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,1 ,NVL(A.TAXSKKIN ,0 ),0)) "
                            mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,2 ,NVL(A.TSKKEIN  ,0 ),0)) "
                            mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,2 ,NVL(A.TAXSKKIN ,0 ),0)) "
                            mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,3 ,NVL(A.TSKKEIN  ,0 ),0)) "
                            mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,3 ,NVL(A.TAXSKKIN ,0 ),0)) "
                            mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,20,NVL(A.TAXSKKIN ,0 ),0)) "
                            mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,21 ,NVL(A.TSKKEIN  ,0 ),0)) "
                            mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,23 ,NVL(A.TSKKEIN  ,0 ),0)) "
                            mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,29 ,NVL(A.TAXSKKIN ,0 ),0)) "
                            mstrSQL_Item = mstrSQL_Item & "  -SUM(DECODE (A.KUBN ,30,NVL(A.SKEI   ,0 ),0)) "
                            mstrSQL_Item = mstrSQL_Item & "  -SUM(DECODE (A.KUBN ,31,NVL(A.SKEI   ,0 ),0)) "
                            mstrSQL_Item = mstrSQL_Item & "  -SUM(DECODE (A.KUBN ,32,NVL(A.SKEI   ,0 ),0)) "
                            mstrSQL_Item = mstrSQL_Item & "  -SUM(DECODE (A.KUBN ,33,NVL(A.SKEI   ,0 ),0)) "
                            mstrSQL_Item = mstrSQL_Item & "  -SUM(DECODE (A.KUBN ,34,NVL(A.SKEI   ,0 ),0)) "
                            mstrSQL_Item = mstrSQL_Item & "  -SUM(DECODE (A.KUBN ,35,NVL(A.SKEI   ,0 ),0)) "
                            mstrSQL_Item = mstrSQL_Item & "  -SUM(DECODE (A.KUBN ,36,NVL(A.SKEI   ,0 ),0)) "
                            mstrSQL_Item = mstrSQL_Item & "  -SUM(DECODE (A.KUBN ,37,NVL(A.SKEI   ,0 ),0)) "
                            mstrSQL_Item = mstrSQL_Item & "  -SUM(DECODE (A.KUBN ,38,NVL(A.SKEI   ,0 ),0)) "
                            mstrSQL_Item = mstrSQL_Item & "  -SUM(DECODE (A.KUBN ,39,NVL(A.SKEI   ,0 ),0)) AS " & str項目名
                        Else
                            mstrSQL_Item = mstrSQL_Item & " ,+SUM(DECODE (A.KUBN ,1 ,NVL(A.TKKEIN  ,0 ),0)) "
                            mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,1 ,NVL(A.TAXKKIN ,0 ),0)) "
                            mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,2 ,NVL(A.TKKEIN  ,0 ),0)) "
                            mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,2 ,NVL(A.TAXKKIN ,0 ),0)) "
                            mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,3 ,NVL(A.TKKEIN  ,0 ),0)) "
                            mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,3 ,NVL(A.TAXKKIN ,0 ),0)) "
                            mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,20,NVL(A.TAXKKIN ,0 ),0)) "
                            mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,21 ,NVL(A.TKKEIN  ,0 ),0)) "
                            mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,23 ,NVL(A.TKKEIN  ,0 ),0)) "
                            mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,29 ,NVL(A.TAXKKIN ,0 ),0)) "
                            mstrSQL_Item = mstrSQL_Item & "  -SUM(DECODE (A.KUBN ,30,NVL(A.SKEI   ,0 ),0)) "
                            mstrSQL_Item = mstrSQL_Item & "  -SUM(DECODE (A.KUBN ,31,NVL(A.SKEI   ,0 ),0)) "
                            mstrSQL_Item = mstrSQL_Item & "  -SUM(DECODE (A.KUBN ,32,NVL(A.SKEI   ,0 ),0)) "
                            mstrSQL_Item = mstrSQL_Item & "  -SUM(DECODE (A.KUBN ,33,NVL(A.SKEI   ,0 ),0)) "
                            mstrSQL_Item = mstrSQL_Item & "  -SUM(DECODE (A.KUBN ,34,NVL(A.SKEI   ,0 ),0)) "
                            mstrSQL_Item = mstrSQL_Item & "  -SUM(DECODE (A.KUBN ,35,NVL(A.SKEI   ,0 ),0)) "
                            mstrSQL_Item = mstrSQL_Item & "  -SUM(DECODE (A.KUBN ,36,NVL(A.SKEI   ,0 ),0)) "
                            mstrSQL_Item = mstrSQL_Item & "  -SUM(DECODE (A.KUBN ,37,NVL(A.SKEI   ,0 ),0)) "
                            mstrSQL_Item = mstrSQL_Item & "  -SUM(DECODE (A.KUBN ,38,NVL(A.SKEI   ,0 ),0)) "
                            mstrSQL_Item = mstrSQL_Item & "  -SUM(DECODE (A.KUBN ,39,NVL(A.SKEI   ,0 ),0)) AS " & str項目名
                        End If
                    ' Purchase total: KUBN 1 and 21 amounts. gblnBudumi selects TSKKEIN over
                    ' TKKEIN here and in the tax column below.
                    Case 2     '仕入額
                        If gblnBudumi = True Then
                            mstrSQL_Item = mstrSQL_Item & " ,+SUM(DECODE (A.KUBN ,1 ,NVL(A.TSKKEIN ,0 ),0))  "
                            mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,21 ,NVL(A.TSKKEIN  ,0 ),0)) AS " & str項目名
                        Else
                            mstrSQL_Item = mstrSQL_Item & " ,+SUM(DECODE (A.KUBN ,1 ,NVL(A.TKKEIN ,0 ),0))  "
                            mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,21 ,NVL(A.TKKEIN  ,0 ),0)) AS " & str項目名
                        End If
                    ' KUBN 2, 23 and 3 amounts, with the same gblnBudumi column choice as the
                    ' purchase total.
                    Case 3     '企画
                        If gblnBudumi = True Then
                            mstrSQL_Item = mstrSQL_Item & " ,+SUM(DECODE (A.KUBN ,2 ,NVL(A.TSKKEIN ,0 ),0)) "
                            mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,23 ,NVL(A.TSKKEIN  ,0 ),0)) "
                            mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,3 ,NVL(A.TSKKEIN ,0 ),0)) AS " & str項目名
                        Else
                            mstrSQL_Item = mstrSQL_Item & " ,+SUM(DECODE (A.KUBN ,2 ,NVL(A.TKKEIN ,0 ),0)) "
                            mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,23 ,NVL(A.TKKEIN  ,0 ),0)) "
                            mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,3 ,NVL(A.TKKEIN ,0 ),0)) AS " & str項目名
                        End If
                    ' Tax from KUBN 1, 2, 3 and 29. KUBN 20 tax appears only in the balance
                    ' column, not here.
                    Case 4     '消費税
                        If gblnBudumi = True Then
                            mstrSQL_Item = mstrSQL_Item & " ,+SUM(DECODE (A.KUBN ,1 ,NVL(A.TAXSKKIN ,0 ),0)) "
                            mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,2 ,NVL(A.TAXSKKIN ,0 ),0)) "
                            mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,29 ,NVL(A.TAXSKKIN ,0 ),0)) "
                            mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,3 ,NVL(A.TAXSKKIN ,0 ),0)) AS " & str項目名
                        Else
                            mstrSQL_Item = mstrSQL_Item & " ,+SUM(DECODE (A.KUBN ,1 ,NVL(A.TAXKKIN ,0 ),0)) "
                            mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,2 ,NVL(A.TAXKKIN ,0 ),0)) "
                            mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,29 ,NVL(A.TAXKKIN ,0 ),0)) "
                            mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,3 ,NVL(A.TAXKKIN ,0 ),0)) AS " & str項目名
                        End If
                    Case 5
                    ' Sum of SKEI for KUBN 30 to 39, taken as a positive figure. The balance
                    ' column subtracts these same terms.
                    Case 6     '値引
                        mstrSQL_Item = mstrSQL_Item & " ,+SUM(DECODE (A.KUBN ,30,NVL(A.SKEI   ,0 ),0)) "
                        mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,31,NVL(A.SKEI   ,0 ),0)) "
                        mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,32,NVL(A.SKEI   ,0 ),0)) "
                        mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,33,NVL(A.SKEI   ,0 ),0)) "
                        mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,34,NVL(A.SKEI   ,0 ),0)) "
                        mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,35,NVL(A.SKEI   ,0 ),0)) "
                        mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,36,NVL(A.SKEI   ,0 ),0)) "
                        mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,37,NVL(A.SKEI   ,0 ),0)) "
                        mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,38,NVL(A.SKEI   ,0 ),0)) "
                        mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,39,NVL(A.SKEI   ,0 ),0)) AS " & str項目名
                    Case 15     '本体金額（測定送料含）
                        ' Uses SZEI_TAISYO_K for KUBN 1 to 3 regardless of gblnBudumi.
                        mstrSQL_Item = mstrSQL_Item & " ,+SUM(DECODE (A.KUBN ,1 ,NVL(A.SZEI_TAISYO_K ,0 ),0)) "
                        mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,2 ,NVL(A.SZEI_TAISYO_K ,0 ),0)) "
                        mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,3 ,NVL(A.SZEI_TAISYO_K ,0 ),0)) AS " & str項目名
                End Select
            End If
        Next i
    End Sub
    ''' <summary>
    ''' Adds the date window and key joins to mstrSQL_Where for each gPara基本 entry whose
    ''' blnWhereFlag is set. It relies on alias Z having been placed in the FROM text first.
    ''' </summary>
    Private Sub sub買掛残高_Where()
        Dim i As Integer

        For i = 1 To C_基本
            With gPara基本(i)
                If .blnWhereFlag = True Then
                    Select Case i
                        Case 1     '計算書日付
                            ' Only rows strictly after the latest carry-forward date in Z and
                            ' strictly before the start date are summed. Example: ZDDATE 500 and
                            ' lngFrom 600 select DDATE 501 to 599. When Z has no carry-forward
                            ' row, ZDDATE is 0, so every earlier row counts.
                            mstrSQL_Where = mstrSQL_Where & "  AND  A.DDATE > Z.ZDDATE "
                            mstrSQL_Where = mstrSQL_Where & "  AND  A.DDATE < " & .lngFrom
                        Case 2     '売場（仕入先捕捉は売場仕入先にて） 
                            mstrSQL_Where = mstrSQL_Where & "  AND  A.TENPO = Z.ZTENPO "
                        ' The supplier join is made only in the supplier form, since the CYOUAI
                        ' form of Z has no ZSIIRE column.
                        Case 3     '仕入先（地区合計防止）
                            If gbln帳合Type = False Then
                                mstrSQL_Where = mstrSQL_Where & "  AND  A.SIIRE = Z.ZSIIRE "
                            End If
                        Case 4     '請求日付
                        Case 5     '取引区分
                        Case 6     '伝票日付
                        ' Entry 12 joins on CYOUAI only in the CYOUAI form, which is the only form
                        ' whose Z exposes ZCYOUAI.
                        Case 12
                            If gbln帳合Type = True Then
                                mstrSQL_Where = mstrSQL_Where & "  AND  A.CYOUAI = Z.ZCYOUAI "
                            End If
                    End Select
                End If
            End With
        Next i
    End Sub
    ''' <summary>
    ''' Builds mstrSQL for the carry-forward amounts, using the same step order as the balance
    ''' builder. Its own item and where helpers replace the balance ones.
    ''' </summary>
    Private Sub sub買掛の繰越残高を取得(ByVal int取得 As Integer)
        mstrSQL = ""
        mstrSQL_Head = " SELECT "
        mstrSQL_Head = mstrSQL_Head & gParaヒント(7).strHinto
        mstrSQL_Item = ""
        mstrSQL_From = " FROM  SITZT A "
        ' Unlike the balance query, DELDATE is fixed to 0 here whatever the 委託 settings, and only
        ' KUBN 0 rows are read.
        mstrSQL_Where = " WHERE A.KAISYA = " & gintIni会社 & " AND A.DELDATE = 0  "
        mstrSQL_Where = mstrSQL_Where & "  AND A.KUBN = 0 "
        mstrSQL_Where = mstrSQL_Where & "  AND A.TENPO  = Z.ZTENPO "
        mstrSQL_Group = ""

        subTable_Chk_Clear()
        sub買掛_基本()
        If gbln帳合Type = False Then
            sub買掛_From()
        Else
            sub買掛帳合_From()
        End If
        ' Both item and where helpers must run after the Z table is appended, because the base
        ' WHERE already refers to Z.ZTENPO.
        sub買掛繰越_アイテム(int取得)
        sub買掛繰越_Where()
        mstrSQL = mstrSQL_Head & mstrSQL_Item & mstrSQL_From & mstrSQL_Where & mstrSQL_Group ' ORDER BY を削除
    End Sub
    ''' <summary>
    ''' Appends derived table Z to mstrSQL_From for the supplier form. Each Z row holds a supplier
    ''' code, a store code, and the latest KUBN 0 DDATE for that pair before the period start, or 0
    ''' when none exists.
    ''' </summary>
    Private Sub sub買掛_From()
        mstrSQL_From = mstrSQL_From & " ,( SELECT "
        mstrSQL_From = mstrSQL_From & "     NVL(X.Wcd ,0 )  AS ZSIIRE "
        mstrSQL_From = mstrSQL_From & "    ,NVL(X.VCD ,0)   AS ZTENPO "
        mstrSQL_From = mstrSQL_From & "    ,NVL(N.NDDATE,0) AS ZDDATE "
        mstrSQL_From = mstrSQL_From & "    FROM "
        ' X is the full cross product of the company's suppliers and stores, so every pair appears
        ' even with no SITZT rows. Example: 3 suppliers and 4 stores give 12 rows.
        mstrSQL_From = mstrSQL_From & "        ( SELECT NVL(W.CD ,0) AS WCD , NVL(V.CD,0) AS VCD  "
        mstrSQL_From = mstrSQL_From & "            FROM SIIRE W , TENPO V "
        mstrSQL_From = mstrSQL_From & "           WHERE W.KAISYA = " & gintIni会社
        mstrSQL_From = mstrSQL_From & "             AND V.KAISYA = " & gintIni会社
        mstrSQL_From = mstrSQL_From & "                                                  ) X "
        mstrSQL_From = mstrSQL_From & "       ,( SELECT  "
        mstrSQL_From = mstrSQL_From & "                NVL(M.SIIRE ,0 ) AS NSIIRE ,NVL(M.TENPO ,0) AS NTENPO  "
        ' N finds, per supplier and store, the most recent carry-forward row dated before the
        ' Jtuki start date. The balance query then sums only rows after that date.
        mstrSQL_From = mstrSQL_From & "               ,MAX(NVL(M.DDATE,0)) AS NDDATE "
        mstrSQL_From = mstrSQL_From & "             FROM SITZT M "
        mstrSQL_From = mstrSQL_From & "            WHERE M.KAISYA = " & gintIni会社 & " AND M.DELDATE = 0 "
        mstrSQL_From = mstrSQL_From & "              AND M.KUBN = 0 "
        mstrSQL_From = mstrSQL_From & "              AND M.DDATE < " & gPara基本(eKihon.Jtuki).lngFrom
        mstrSQL_From = mstrSQL_From & "            GROUP BY M.SIIRE , M.TENPO  ) N"
        ' The (+) marks make N optional. Pairs with no earlier carry-forward keep their X row with
        ' NDDATE null, which NVL turns into ZDDATE 0.
        mstrSQL_From = mstrSQL_From & "         WHERE X.wCD = N.NSIIRE(+) "
        mstrSQL_From = mstrSQL_From & "           AND X.VCD = N.NTENPO(+) "

        ' The store filter applies only when its where flag is set. Equal bounds give an equality
        ' test. Bounds 0 to 99999 or more add no filter. Any other pair gives BETWEEN; for
        ' example, 10 and 50 give "BETWEEN 10 AND 50".
        With gPara基本(eKihon.Tennum)
            If .blnWhereFlag = True Then
                If .lngFrom = .lngTo Then
                    mstrSQL_From = mstrSQL_From & "  AND  X.VCD   = " & .lngFrom
                ElseIf .lngFrom = 0 And .lngTo >= 99999 Then
                Else
                    mstrSQL_From = mstrSQL_From & "  AND  X.VCD  BETWEEN " & .lngFrom & " AND " & .lngTo
                End If
            End If
        End With

        ' The supplier range on entry 3 is applied even when its where flag is off. Here the
        ' no-filter case is 0 to 999999 or more, a wider threshold than the store check.
        With gPara基本(3)
            If .lngFrom = .lngTo Then
                mstrSQL_From = mstrSQL_From & "  AND X.WCD   = " & .lngFrom
            ElseIf .lngFrom = 0 And .lngTo >= 999999 Then
            Else
                mstrSQL_From = mstrSQL_From & "  AND  X.WCD  BETWEEN " & .lngFrom & " AND " & .lngTo
            End If
        End With
        mstrSQL_From = mstrSQL_From & "  ) Z "
    End Sub
    ''' <summary>
    ''' The CYOUAI form of the Z table: the same structure as the supplier form, but keyed by the
    ''' supplier's CYOUAI code instead of its own code.
    ''' </summary>
    Private Sub sub買掛帳合_From()
        mstrSQL_From = mstrSQL_From & " ,( SELECT "
        mstrSQL_From = mstrSQL_From & "     NVL(X.WCYOUAI ,0) AS ZCYOUAI "
        mstrSQL_From = mstrSQL_From & "    ,NVL(X.VCD     ,0) AS ZTENPO "
        mstrSQL_From = mstrSQL_From & "    ,NVL(N.NDDATE  ,0) AS ZDDATE "
        mstrSQL_From = mstrSQL_From & "    FROM "
        mstrSQL_From = mstrSQL_From & "        ( SELECT NVL(W.CYOUAI ,0) AS WCYOUAI , NVL(V.CD,0) AS VCD  "
        mstrSQL_From = mstrSQL_From & "            FROM SIIRE W , TENPO V "
        mstrSQL_From = mstrSQL_From & "           WHERE W.KAISYA = " & gintIni会社
        mstrSQL_From = mstrSQL_From & "             AND V.KAISYA = " & gintIni会社
        ' The GROUP BY collapses suppliers that share a CYOUAI code, so each CYOUAI and store pair
        ' appears once in X. Without it, such pairs would repeat and multiply the summed amounts.
        mstrSQL_From = mstrSQL_From & "           GROUP BY W.CYOUAI , V.CD               ) X "
        mstrSQL_From = mstrSQL_From & "       ,( SELECT  "
        mstrSQL_From = mstrSQL_From & "                NVL(M.CYOUAI,0 ) AS NCYOUAI ,NVL(M.TENPO ,0) AS NTENPO  "
        mstrSQL_From = mstrSQL_From & "               ,MAX(NVL(M.DDATE,0)) AS NDDATE "
        mstrSQL_From = mstrSQL_From & "             FROM SITZT M "
        mstrSQL_From = mstrSQL_From & "            WHERE M.KAISYA = " & gintIni会社 & " AND M.DELDATE = 0 "
        mstrSQL_From = mstrSQL_From & "              AND M.KUBN = 0 "
        mstrSQL_From = mstrSQL_From & "              AND M.DDATE < " & gPara基本(eKihon.Jtuki).lngFrom
        ' The latest carry-forward date is taken per CYOUAI and store from SITZT's own CYOUAI
        ' column.
        mstrSQL_From = mstrSQL_From & "            GROUP BY M.CYOUAI , M.TENPO  ) N"
        mstrSQL_From = mstrSQL_From & "         WHERE X.WCYOUAI = N.NCYOUAI(+) "
        mstrSQL_From = mstrSQL_From & "           AND X.VCD = N.NTENPO(+) "

        With gPara基本(eKihon.Tennum)
            If .blnWhereFlag = True Then
                If .lngFrom = .lngTo Then
                    mstrSQL_From = mstrSQL_From & "  AND  X.VCD   = " & .lngFrom
                ElseIf .lngFrom = 0 And .lngTo >= 99999 Then
                Else
                    mstrSQL_From = mstrSQL_From & "  AND  X.VCD  BETWEEN " & .lngFrom & " AND " & .lngTo
                End If
            End If
        End With

        ' The CYOUAI range comes from the C_顧客 entry, with the same equality, no-filter and
        ' BETWEEN rules as the supplier range. This check is also made without testing
        ' blnWhereFlag.
        With gPara基本(C_顧客)
            If .lngFrom = .lngTo Then
                mstrSQL_From = mstrSQL_From & "  AND X.WCYOUAI   = " & .lngFrom
            ElseIf .lngFrom = 0 And .lngTo >= 999999 Then
            Else
                mstrSQL_From = mstrSQL_From & "  AND  X.WCYOUAI  BETWEEN " & .lngFrom & " AND " & .lngTo
            End If
        End With
        mstrSQL_From = mstrSQL_From & "  ) Z "
    End Sub
    ''' <summary>
    ''' Appends one column, the sum of ZAN over the matched KUBN 0 rows. It is added only when the
    ''' eMeisai.Jo detail is selected, so with that flag off mstrSQL_Item stays empty.
    ''' </summary>
    Private Sub sub買掛繰越_アイテム(ByVal int取得 As Integer)
        Dim str親項目名 As String

        str親項目名 = mstr取得(int取得)
        If gPara明細(eMeisai.Jo).blnGetFlag = True Then
            Dim str項目名 As String = str親項目名 & mstr明細(eMeisai.Jo)
            ' NVL makes null ZAN values count as 0. If no rows match, SUM itself yields null.
            mstrSQL_Item = mstrSQL_Item & " ,+SUM(NVL(A.ZAN ,0 ))　AS " & str項目名
        End If
    End Sub

#End Region

End Class
