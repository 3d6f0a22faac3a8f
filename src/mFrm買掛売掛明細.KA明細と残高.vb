' Builds SQL text for the payables detail and balance inquiries, using Oracle functions such as
' DECODE and NVL, by concatenating into the form-level fields mstrSQL_Head, mstrSQL_Item,
' mstrSQL_From, mstrSQL_Where and mstrSQL_Group and then joining them into mstrSQL. subKA伝票明細を取得
' and subKA買掛残高を取得 each reset those fields, set the base table and fixed filters, then call
' helpers in a fixed order: subTable_Chk_Clear, a KAURKAN join helper, sub買掛_基本, a column builder
' and subKA繰越_Where. The column builders walk detail slots 1 to C_明細 and append one column for
' each slot whose blnGetFlag is set, aliased as mstr取得(int取得) followed by mstr明細(index).
' gblnBudumi switches most amount expressions between two parallel sets of amount columns. Because
' every helper appends rather than assigns, calling one twice or out of order duplicates or
' misplaces SQL text.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Partial Public Class mFrm買掛売掛明細
    Inherits Form


    '初期値


    '* 機能：買掛売掛_合計項目の取得
    '* 引数：int取得
    '* 戻値：なし

    Private Sub subKA買掛_合計(ByVal int取得 As Integer)
        '## 2004.02.17 Add ##
        Dim str明細Name As String
        ' Appends one aggregate column per enabled slot to mstrSQL_Item, so the query it feeds
        ' must either group by every non-aggregated column or hold only aggregates. Each amount is
        ' a sum of SUM(DECODE(A.KUBN, k, NVL(col,0), 0)) terms: a row's amount counts only when
        ' its KUBN equals k, and a null amount counts as zero.
        Dim intIndex As Integer
        Dim str取得 As String
        '## ここまで ##
        '** 項目セットのヘッダーの取得 **
        str取得 = mstr取得(int取得)
        '** 項目数分のデータを抽出** 
        For intIndex = 1 To C_明細
            '** 項目 ON ? **
            If gPara明細(intIndex).blnGetFlag Then
                '## 修正 2004.02.17 ##
                str明細Name = str取得 & mstr明細(intIndex)
                '## ここまで ##
                '** 項目数でデータを取得 **
                Select Case intIndex
                    ' Slot 1 produces no column here, so enabling it adds nothing to the aggregate
                    ' select list.
                    Case 1 '## コード 
                        ''## 合計は会社・店舗のみ。従ってコードの場合は、データは取得しない

                    Case 2 '## 期先残高
                        ' gblnBudumi True picks the TSK-prefixed amount columns and False the
                        ' TK-prefixed ones; cases 2 to 4, 13 to 15 and 22 to 25 all follow this
                        ' same switch.
                        If gblnBudumi = True Then
                            ' The leading comma needs at least one column already in the select
                            ' list. Example: rows (KUBN 1, 300), (KUBN 21, 200) and (KUBN 2, 50)
                            ' give 300 + 200 = 500, since the KUBN 2 row adds 0 to both terms.
                            mstrSQL_Item = mstrSQL_Item & " ,+SUM(DECODE (A.KUBN ,1 ,NVL(A.TSKKEIN ,0 ),0))  "
                            mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,21 ,NVL(A.TSKKEIN  ,0 ),0)) AS " & str明細Name
                        Else
                            mstrSQL_Item = mstrSQL_Item & " ,+SUM(DECODE (A.KUBN ,1 ,NVL(A.TKKEIN ,0 ),0))  "
                            mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,21 ,NVL(A.TKKEIN  ,0 ),0)) AS " & str明細Name
                        End If
                    ' Sums KUBN 2, 23 and 3; each DECODE tests a different KUBN, so a single row
                    ' lands in at most one of the three terms.
                    Case 3 '## 仕入還品
                        If gblnBudumi = True Then
                            mstrSQL_Item = mstrSQL_Item & " ,+SUM(DECODE (A.KUBN ,2 ,NVL(A.TSKKEIN ,0 ),0)) "
                            mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,23 ,NVL(A.TSKKEIN  ,0 ),0)) "
                            mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,3 ,NVL(A.TSKKEIN ,0 ),0)) AS " & str明細Name
                        Else
                            mstrSQL_Item = mstrSQL_Item & " ,+SUM(DECODE (A.KUBN ,2 ,NVL(A.TKKEIN ,0 ),0)) "
                            mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,23 ,NVL(A.TKKEIN  ,0 ),0)) "
                            mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,3 ,NVL(A.TKKEIN ,0 ),0)) AS " & str明細Name
                        End If
                    ' Sums the tax column over KUBN 20, 29, 1, 2 and 3. subKA買掛残高を取得 drops KUBN 20
                    ' rows when gblnKubn20_Out is True, so on that query this total would come
                    ' only from the other four codes.
                    Case 4 '## 消費税
                        If gblnBudumi = True Then
                            mstrSQL_Item = mstrSQL_Item & " ,+SUM(DECODE (A.KUBN ,20,NVL(A.TAXSKKIN ,0 ),0)) "
                            mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,29 ,NVL(A.TAXSKKIN ,0 ),0)) "
                            mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,1 ,NVL(A.TAXSKKIN ,0 ),0)) "
                            mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,2 ,NVL(A.TAXSKKIN ,0 ),0)) "
                            mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,3 ,NVL(A.TAXSKKIN ,0 ),0)) AS " & str明細Name
                        Else
                            mstrSQL_Item = mstrSQL_Item & " ,+SUM(DECODE (A.KUBN ,20,NVL(A.TAXKKIN ,0 ),0)) "
                            mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,29 ,NVL(A.TAXKKIN ,0 ),0)) "
                            mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,1 ,NVL(A.TAXKKIN ,0 ),0)) "
                            mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,2 ,NVL(A.TAXKKIN ,0 ),0)) "
                            mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,3 ,NVL(A.TAXKKIN ,0 ),0)) AS " & str明細Name
                        End If
                    ' Discount, fee and SORYO are added for every row whatever its KUBN, with no
                    ' gblnBudumi switch; a null in any one of them counts as zero instead of
                    ' making the row's share null.
                    Case 5 '## ネ引・手数料
                        ''## 手数料、値引対象額

                        mstrSQL_Item = mstrSQL_Item & " ,+SUM(NVL(A.NEBIKI ,0 )) "
                        mstrSQL_Item = mstrSQL_Item & "  +SUM(NVL(A.TESURYO,0 )) "
                        mstrSQL_Item = mstrSQL_Item & "  +SUM(NVL(A.SORYO  ,0 )) AS " & str明細Name

                    ' Adds SKEI for KUBN 30 through 39, one DECODE per code, with no gblnBudumi
                    ' switch; another code would need its own term.
                    Case 6 '## 値戻計
                        mstrSQL_Item = mstrSQL_Item & " ,+SUM(DECODE (A.KUBN ,30,NVL(A.SKEI   ,0 ),0)) "
                        mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,31,NVL(A.SKEI   ,0 ),0)) "
                        mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,32,NVL(A.SKEI   ,0 ),0)) "
                        mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,33,NVL(A.SKEI   ,0 ),0)) "
                        mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,34,NVL(A.SKEI   ,0 ),0)) "
                        mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,35,NVL(A.SKEI   ,0 ),0)) "
                        mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,36,NVL(A.SKEI   ,0 ),0)) "
                        mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,37,NVL(A.SKEI   ,0 ),0)) "
                        mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,38,NVL(A.SKEI   ,0 ),0)) "
                        mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,39,NVL(A.SKEI   ,0 ),0)) AS " & str明細Name

                    ' MAX returns the largest S_DATE in the group; nulls become 0, so the result
                    ' is 0 only when every row's date is null or 0.
                    Case 7 '## 最終計上日
                        mstrSQL_Item = mstrSQL_Item & "  ,MAX(NVL(A.S_DATE ,0 )) AS " & str明細Name

                    ' Store, KUBN and slip number each report only the largest value in the group,
                    ' not every value.
                    Case 8 '## 店舗－ＩＤ
                        mstrSQL_Item = mstrSQL_Item & "  ,MAX(NVL(A.TENPO ,0 )) AS " & str明細Name

                    Case 9 '## 区分
                        mstrSQL_Item = mstrSQL_Item & "  ,MAX(NVL(A.KUBN ,0 )) AS " & str明細Name

                    Case 10 '## 伝票番号
                        mstrSQL_Item = mstrSQL_Item & "  ,MAX(NVL(A.DENP   ,0 )) AS " & str明細Name

                    ' The discount (KUBN 11) and return (KUBN 12) amounts each come from a single
                    ' DECODE term.
                    Case 13 '## 値引高Today
                        If gblnBudumi = True Then
                            mstrSQL_Item = mstrSQL_Item & " ,+SUM(DECODE (A.KUBN ,11 ,NVL(A.TSKKEIN ,0 ),0)) AS " & str明細Name
                        Else
                            mstrSQL_Item = mstrSQL_Item & " ,+SUM(DECODE (A.KUBN ,11 ,NVL(A.TKKEIN ,0 ),0)) AS " & str明細Name
                        End If
                    Case 14 '## 返品高Today
                        If gblnBudumi = True Then
                            mstrSQL_Item = mstrSQL_Item & " ,+SUM(DECODE (A.KUBN ,12 ,NVL(A.TSKKEIN ,0 ),0)) AS " & str明細Name
                        Else
                            mstrSQL_Item = mstrSQL_Item & " ,+SUM(DECODE (A.KUBN ,12 ,NVL(A.TKKEIN ,0 ),0)) AS " & str明細Name
                        End If
                    ' The tax base sums SZEI_TAISYO_SK or SZEI_TAISYO_K over KUBN 1, 2 and 3, the
                    ' tax column's codes minus 20 and 29.
                    Case 15 '## 消費税対象額
                        If gblnBudumi = True Then
                            mstrSQL_Item = mstrSQL_Item & " ,+SUM(DECODE (A.KUBN ,1 ,NVL(A.SZEI_TAISYO_SK ,0 ),0)) "
                            mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,2 ,NVL(A.SZEI_TAISYO_SK ,0 ),0)) "
                            mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,3 ,NVL(A.SZEI_TAISYO_SK ,0 ),0)) AS " & str明細Name
                        Else
                            mstrSQL_Item = mstrSQL_Item & " ,+SUM(DECODE (A.KUBN ,1 ,NVL(A.SZEI_TAISYO_K ,0 ),0)) "
                            mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,2 ,NVL(A.SZEI_TAISYO_K ,0 ),0)) "
                            mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,3 ,NVL(A.SZEI_TAISYO_K ,0 ),0)) AS " & str明細Name
                        End If

                    ' A null memo becomes a single space, and MAX returns the highest memo text in
                    ' the group.
                    Case 16 '## 摘要（メモ）
                        mstrSQL_Item = mstrSQL_Item & " , MAX(NVL(A.MEMO ,' ' )) AS " & str明細Name
                    ' The alias follows the expression directly without AS, which SQL also
                    ' accepts.
                    Case 19 '## 仕入先コード
                        mstrSQL_Item = mstrSQL_Item & " ,MAX(NVL(A.SIIRE ,0 )) " & str明細Name

                    ' Slots 22 to 25 repeat slots 2, 3, 13 and 14 with the same KUBN codes but
                    ' read the columns ending in S instead of N.
                    Case 22 '## 期先残高
                        If gblnBudumi = True Then
                            mstrSQL_Item = mstrSQL_Item & " ,+SUM(DECODE (A.KUBN ,1 ,NVL(A.TSKKEIS ,0 ),0))  "
                            mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,21 ,NVL(A.TSKKEIS  ,0 ),0)) AS " & str明細Name
                        Else
                            mstrSQL_Item = mstrSQL_Item & " ,+SUM(DECODE (A.KUBN ,1 ,NVL(A.TKKEIS ,0 ),0))  "
                            mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,21 ,NVL(A.TKKEIS  ,0 ),0)) AS " & str明細Name
                        End If
                    Case 23 '## 仕入還品
                        If gblnBudumi = True Then
                            mstrSQL_Item = mstrSQL_Item & " ,+SUM(DECODE (A.KUBN ,2 ,NVL(A.TSKKEIS ,0 ),0)) "
                            mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,23 ,NVL(A.TSKKEIS  ,0 ),0)) "
                            mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,3 ,NVL(A.TSKKEIS ,0 ),0)) AS " & str明細Name
                        Else
                            mstrSQL_Item = mstrSQL_Item & " ,+SUM(DECODE (A.KUBN ,2 ,NVL(A.TKKEIS ,0 ),0)) "
                            mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,23 ,NVL(A.TKKEIS  ,0 ),0)) "
                            mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,3 ,NVL(A.TKKEIS ,0 ),0)) AS " & str明細Name
                        End If
                    Case 24 '## 値引高Today
                        If gblnBudumi = True Then
                            mstrSQL_Item = mstrSQL_Item & " ,+SUM(DECODE (A.KUBN ,11 ,NVL(A.TSKKEIS ,0 ),0)) AS " & str明細Name
                        Else
                            mstrSQL_Item = mstrSQL_Item & " ,+SUM(DECODE (A.KUBN ,11 ,NVL(A.TKKEIS ,0 ),0)) AS " & str明細Name
                        End If
                    Case 25 '## 返品高Today
                        If gblnBudumi = True Then
                            mstrSQL_Item = mstrSQL_Item & " ,+SUM(DECODE (A.KUBN ,12 ,NVL(A.TSKKEIS ,0 ),0)) AS " & str明細Name
                        Else
                            mstrSQL_Item = mstrSQL_Item & " ,+SUM(DECODE (A.KUBN ,12 ,NVL(A.TKKEIS ,0 ),0)) AS " & str明細Name
                        End If

                End Select
            End If
        Next
    End Sub

    '* 機能：買掛売掛_合計項目の取得
    '* 引数：int取得
    '* 戻値：なし

    Private Sub subKA買掛明細_合計(ByVal int取得 As Integer)
        '## 2004.02.17 Add ##
        Dim str明細Name As String
        ' Emits row-level columns with no SUM or MAX, using CASE and COALESCE instead of DECODE
        ' and NVL and with no gblnBudumi switch. Each amount CASE returns the row's KKEIN when
        ' KUBN matches and 0 for any other KUBN.
        Dim intIndex As Integer
        Dim str取得 As String
        '## ここまで ##
        '** 項目セットのヘッダーの取得 **
        str取得 = mstr取得(int取得)
        '** 項目数分のデータを抽出** 
        For intIndex = 1 To C_明細
            '** 項目 ON ? **
            If gPara明細(intIndex).blnGetFlag Then
                '## 修正 2004.02.17 ##
                str明細Name = str取得 & mstr明細(intIndex)
                '## ここまで ##
                '** 項目数でデータを取得 **
                Select Case intIndex
                    ' Slots 1, 5, 6, 16, 19 and 22 to 25 have empty cases, so enabling them adds
                    ' no column in this builder.
                    Case 1 '## コード 
                    Case 2 '## 期入荷高
                        mstrSQL_Item = mstrSQL_Item & " ,CASE A.KUBN WHEN 1 THEN COALESCE(A.KKEIN ,0 ) ELSE 0 END AS " & str明細Name
                    Case 3 '## 返品高
                        ' The return amount takes KKEIN for KUBN 2 or 3 and 0 for any other KUBN.
                        mstrSQL_Item = mstrSQL_Item & " ,CASE A.KUBN WHEN 2 THEN COALESCE(A.KKEIN ,0 ) WHEN 3 THEN COALESCE(A.KKEIN ,0 ) ELSE 0 END AS " & str明細Name
                    Case 4 '## 消費税
                        ' Tax is KKEIS minus KKEI, but only for rows with TAXKUBN 0 and KUBN 1, 2
                        ' or 3; any other TAXKUBN or KUBN gives 0.
                        mstrSQL_Item = mstrSQL_Item & " ,CASE A.TAXKUBN WHEN 0 THEN "
                        ' COALESCE wraps the difference, so a null in either column yields 0.
                        ' Example: KKEIS 1080 and KKEI 1000 give 80.
                        mstrSQL_Item = mstrSQL_Item & "       CASE A.KUBN WHEN 1 THEN COALESCE(A.KKEIS - A.KKEI ,0 ) "
                        mstrSQL_Item = mstrSQL_Item & "                   WHEN 2 THEN COALESCE(A.KKEIS - A.KKEI ,0 ) "
                        mstrSQL_Item = mstrSQL_Item & "                   WHEN 3 THEN COALESCE(A.KKEIS - A.KKEI ,0 ) "
                        mstrSQL_Item = mstrSQL_Item & "                   ELSE 0 END "
                        mstrSQL_Item = mstrSQL_Item & "       ELSE 0 END AS " & str明細Name
                    Case 5 '## ネ引・手数料
                    Case 6 '## 値戻計
                    Case 13 '## 値引高Today
                        mstrSQL_Item = mstrSQL_Item & " ,CASE A.KUBN WHEN 11 THEN COALESCE(A.KKEIN ,0 ) ELSE 0 END AS " & str明細Name
                    Case 14 '## 返品高Today
                        mstrSQL_Item = mstrSQL_Item & " ,CASE A.KUBN WHEN 12 THEN COALESCE(A.KKEIN ,0 ) ELSE 0 END AS " & str明細Name
                    Case 15 '## 消費税
                        ' Uses the same TAXKUBN and KUBN gating as the tax column above but
                        ' returns KKEI itself as the taxable base.
                        mstrSQL_Item = mstrSQL_Item & " ,CASE A.TAXKUBN WHEN 0 THEN "
                        mstrSQL_Item = mstrSQL_Item & "       CASE A.KUBN WHEN 1 THEN COALESCE(A.KKEI ,0 ) "
                        mstrSQL_Item = mstrSQL_Item & "                   WHEN 2 THEN COALESCE(A.KKEI ,0 ) "
                        mstrSQL_Item = mstrSQL_Item & "                   WHEN 3 THEN COALESCE(A.KKEI ,0 ) "
                        mstrSQL_Item = mstrSQL_Item & "                   ELSE 0 END "
                        mstrSQL_Item = mstrSQL_Item & "       ELSE 0 END AS " & str明細Name
                    Case 16 '## 摘要（メモ）
                    Case 19 '## 仕入先コード
                    Case 22 '## 期入荷高
                    Case 23 '## 返品高
                    Case 24 '## 値引高Today
                    Case 25 '## 返品高Today
                    ' Slots 39 to 42 pass the tax number and rate columns straight through, with
                    ' null becoming 0; subKA買掛_明細 emits the same four expressions.
                    Case 39 '## 消費税基本税率NO
                        mstrSQL_Item = mstrSQL_Item & " ,COALESCE(A.TAXNO ,0 ) " & str明細Name
                    Case 40 '## 消費税基本税率
                        mstrSQL_Item = mstrSQL_Item & " ,COALESCE(A.TAXRATE ,0 ) " & str明細Name
                    Case 41 '## 消費税軽減税率NO
                        mstrSQL_Item = mstrSQL_Item & " ,COALESCE(A.TAXNO_D ,0 ) " & str明細Name
                    Case 42 '## 消費税軽減税率
                        mstrSQL_Item = mstrSQL_Item & " ,COALESCE(A.TAXRATE_D ,0 ) " & str明細Name
                End Select
            End If
        Next
    End Sub

    '* 機能：買掛売掛_伝票明細一覧による仕入を取得
    '* 引数：int取得
    '* 戻値：なし

    Private Sub subKA伝票明細を取得(ByVal int取得 As Integer)
        ' Builds the slip-detail query over SITZM into mstrSQL. Every part is reset or reassigned
        ' here first because the helpers called below only append to it.
        mstrSQL = ""
        '** 基本項目、共通 **
        mstrSQL_Head = " SELECT "
        ' gParaヒント index 6 supplies the text placed right after SELECT; the balance query uses
        ' index 7.
        mstrSQL_Head = mstrSQL_Head & gParaヒント(6).strHinto
        '** 項目取得 **
        mstrSQL_Item = ""

        '** From & Where fixed ***
        mstrSQL_From = " FROM  SITZM A "

        '取得情報にNameが入っている場合はSYOHNとBUMONをLeftJoin
        If gblnGetNm Then
            '商品マスタの取得時のロック対応
            '   1：チェックが入っている場合 - > 無条件で店舗＝0
            '   0：チェックが入っていない場合 - > 店舗が0で取得出来なければ、あれば入っている店舗
            If gintSyohnTenpoLock = 1 Then
                ' With gintSyohnTenpoLock 1 the product name always comes from the store-0 SYOHN
                ' row; otherwise it comes from the row for the slip's own store. As these are LEFT
                ' JOINs, a missing master row keeps the slip and gives a null name, which the NVL
                ' at the end turns into a space.
                mstrSQL_From = mstrSQL_From & " LEFT JOIN SYOHN ON (SYOHN.KAISYA=A.KAISYA AND SYOHN.TENPO=0 AND SYOHN.CD=A.JAN) "
            Else
                mstrSQL_From = mstrSQL_From & " LEFT JOIN SYOHN ON (SYOHN.KAISYA=A.KAISYA AND SYOHN.TENPO=A.TENPO AND SYOHN.CD=A.JAN) "
            End If
            ' BUMON is matched on company and department code only, with no store condition.
            mstrSQL_From = mstrSQL_From & " LEFT JOIN BUMON ON (BUMON.KAISYA=A.KAISYA AND BUMON.CD=A.BUMON) "
        End If

        ' The company filter opens mstrSQL_Where with WHERE, so every later addition, including
        ' those from the helpers, starts with AND.
        mstrSQL_Where = " WHERE A.KAISYA = " & gintIni会社


        ' With gintUriITAK_ON 0 only rows with DELDATE 0 pass; any other value also admits DELDATE
        ' 1109.
        If gintUriITAK_ON = 0 Then
            mstrSQL_Where = mstrSQL_Where & "  AND A.DELDATE = 0 "
        Else
            mstrSQL_Where = mstrSQL_Where & "  AND A.DELDATE IN( 0, 1109 )"
        End If

        ' Detail rows are limited to KUBN 1, 2 and 3, the only codes that the amount columns of
        ' subKA買掛_明細 test.
        mstrSQL_Where = mstrSQL_Where & "  AND A.KUBN IN ( 1,2,3 )"
        mstrSQL_Where = mstrSQL_Where & "  AND A.MKUBN IN ( 0 , 1 )"

        ' gintITAK_Off 1 excludes rows whose ITAK is 1; any other value applies no ITAK filter.
        If gintITAK_Off = 1 Then '委託チェック <> 指定なしの場合
            mstrSQL_Where = mstrSQL_Where & "  AND A.ITAK != 1 "
        End If

        'groupBY
        mstrSQL_Group = ""
        'Table_Chk??????
        Call subTable_Chk_Clear()
        'KAURKEＪＯＩＮ
        Call subKA明細KAURKAN_ADD()
        '基本
        Call sub買掛_基本()
        '共通明細項目取得 - mclsDBKAS - 
        Call subKA買掛_明細(int取得)
        '繰越データのWhereの作成 追加  19990901
        Call subKA繰越_Where()
        '名称情報の取得の追加
        If gblnGetNm Then
            ' The name columns are appended after all item columns, so they are the last two in
            ' the select list and exist only when gblnGetNm also added the joins above.
            mstrSQL_Item = mstrSQL_Item & " , NVL(SYOHN.NM   ,' ')  AS   SYOHNNM "
            mstrSQL_Item = mstrSQL_Item & " , NVL(BUMON.NM   ,' ')  AS   BUMONNM "
        End If

        ' No GROUP BY is appended, so the detail query returns one row per matching SITZM row,
        ' each kept only if it meets the KAURKAN conditions added by subKA明細KAURKAN_ADD.
        mstrSQL = mstrSQL_Head & mstrSQL_Item & mstrSQL_From & mstrSQL_Where
    End Sub

    '** KAURKANとのJOIN **
    Private Sub subKA明細KAURKAN_ADD()
        'KAURKANから仕入先 + 店舗 - > 個別計上日・締め日

        mstrSQL_From = mstrSQL_From & " ,(SELECT Y.CD as ZSIIRE ,Y.TTENPO as ZTTENPO ,Y.SDATE as ZSDATE ,Y.EDATE as ZEDATE "
        ' Appends rather than assigns, so mstrSQL_From must already hold the base table and
        ' mstrSQL_Where must already open with WHERE; both callers set them before calling.
        mstrSQL_From = mstrSQL_From & " FROM KAURKAN Y  "
        ' The subquery is joined by a comma after any LEFT JOINs and is tied to A only through the
        ' WHERE conditions added below.
        mstrSQL_From = mstrSQL_From & " WHERE Y.KAISYA = " & gintIni会社
        mstrSQL_From = mstrSQL_From & "   AND Y.TENPO  = " & gintIni店舗
        ' KAURKAN rows are limited to the current company, store and terminal number.
        mstrSQL_From = mstrSQL_From & "   AND Y.TNMTNO = " & gintIni端末 & " ) Z"

        ' gbln帳合Type False matches the KAURKAN code against A.SIIRE, and True matches it against
        ' A.CYOUAI.
        If gbln帳合Type = False Then
            mstrSQL_Where = mstrSQL_Where & "  AND  Z.ZSIIRE  = A.SIIRE "
        Else
            mstrSQL_Where = mstrSQL_Where & "  AND  Z.ZSIIRE  = A.CYOUAI "
        End If

        ' The store match is added in both supplier modes.
        mstrSQL_Where = mstrSQL_Where & "  AND  Z.ZTTENPO =  A.TENPO "
        '繰越データを取得するか  ＯＮ : 0     OFF	1
        If gblnKAUTKAN_Date_OFF = False Then
            '通常によりKAURKANからの個別計上日時とSITMZ.DDATEとの比較
            mstrSQL_Where = mstrSQL_Where & " AND Z.ZSDATE <= A.DDATE "
            ' Both bounds are inclusive: with ZSDATE 10 and ZEDATE 20, DDATE 10 and 20 both pass.
            ' When gblnKAUTKAN_Date_OFF is True the same inclusive range uses lngFrom and lngTo of
            ' gPara基本(eKihon.Jtuki), and KAURKAN then only supplies the supplier and store match.
            mstrSQL_Where = mstrSQL_Where & " AND Z.ZEDATE >= A.DDATE "
        Else
            '問い合わせの計上期間は日付Fromより大きい
            mstrSQL_Where = mstrSQL_Where & " AND " & gPara基本(eKihon.Jtuki).lngFrom & " <= A.DDATE "
            'と日付Toより小さい
            mstrSQL_Where = mstrSQL_Where & " AND " & gPara基本(eKihon.Jtuki).lngTo & " >= A.DDATE "
        End If

    End Sub

    '* 機能：買掛売掛_明細項目の取得
    '* 引数：int取得
    '* 戻値：なし

    Private Sub subKA買掛_明細(ByVal int取得 As Integer)
        '## 2004.02.17 Add ##
        Dim str明細Name As String
        ' Row-level builder used by the detail query: each enabled slot adds one plain expression
        ' per row, with DECODE returning the row amount only when KUBN matches. gblnBudumi True
        ' picks the SD-prefixed amount columns and False the D-prefixed ones.
        Dim intIndex As Integer
        Dim str取得 As String
        '## ここまで ##
        '** 項目セットのヘッダーの取得 **
        str取得 = mstr取得(int取得)
        '** 項目数分のデータを抽出** 
        For intIndex = 1 To C_明細
            '** 項目 ON ? **
            If gPara明細(intIndex).blnGetFlag Then
                '## 修正 2004.02.17 ##
                str明細Name = str取得 & mstr明細(intIndex)
                '## ここまで ##
                '** 項目数でデータを取得 **
                Select Case intIndex
                    ' Slots 1, 4, 5, 6, 15, 16 and 22 to 25 have empty cases, and slots 7, 8 and
                    ' 14 have no case, so none of them adds a column here.
                    Case 1 '## コード 
                    Case 2 '## 期入荷高
                        If gblnBudumi = True Then
                            mstrSQL_Item = mstrSQL_Item & " ,DECODE (A.KUBN ,1 ,NVL(A.SDKEIN ,0 ),0) AS " & str明細Name
                        Else
                            mstrSQL_Item = mstrSQL_Item & " ,DECODE (A.KUBN ,1 ,NVL(A.DKEIN ,0 ),0) AS " & str明細Name
                        End If
                    Case 3 '## 返品高
                        ' For one row at most one DECODE is nonzero, so the sum is the row's
                        ' amount when KUBN is 2 or 3 and 0 otherwise; KUBN 3 with 120 gives 0 +
                        ' 120.
                        If gblnBudumi = True Then
                            mstrSQL_Item = mstrSQL_Item & " ,DECODE (A.KUBN ,2 ,NVL(A.SDKEIN ,0 ),0) "
                            mstrSQL_Item = mstrSQL_Item & "  + DECODE (A.KUBN ,3 ,NVL(A.SDKEIN ,0 ),0) AS " & str明細Name

                        Else
                            mstrSQL_Item = mstrSQL_Item & " ,DECODE (A.KUBN ,2 ,NVL(A.DKEIN ,0 ),0) "
                            mstrSQL_Item = mstrSQL_Item & "  + DECODE (A.KUBN ,3 ,NVL(A.DKEIN ,0 ),0) AS " & str明細Name
                        End If
                    Case 4 '## 消費税

                    Case 5 '## ネ引・手数料

                    Case 6 '## 値戻計
                    ' From slot 9 on, the same index means a different column than in subKA買掛_合計:
                    ' here 9 and 10 are KOSU and GYO, while there they are KUBN and DENP.
                    Case 9 '## 個数
                        mstrSQL_Item = mstrSQL_Item & " ,NVL(A.KOSU  ,0 ) AS " & str明細Name

                    Case 10 '行
                        mstrSQL_Item = mstrSQL_Item & " ,NVL(A.GYO  ,0 ) AS " & str明細Name

                    ' Slot 11 returns the department code; a null becomes 0, as with JAN and GYO.
                    Case 11
                        mstrSQL_Item = mstrSQL_Item & " ,NVL(A.BUMON ,0 ) AS " & str明細Name

                    Case 12 '## 商品コード
                        mstrSQL_Item = mstrSQL_Item & " ,NVL(A.JAN ,0 ) " & str明細Name

                    ' The discount amount is read with no KUBN test, so it is returned for every
                    ' row type.
                    Case 13 '## 値引高
                        If gblnBudumi = True Then
                            mstrSQL_Item = mstrSQL_Item & " ,NVL(A.SDKINN ,0 ) " & str明細Name
                        Else
                            mstrSQL_Item = mstrSQL_Item & " ,NVL(A.DKINN ,0 ) " & str明細Name
                        End If

                    Case 15 '## 消費税対象額

                    Case 16 '## 摘要（メモ）

                    ' The supplier column is always A.SIIRE, even when gbln帳合Type makes the
                    ' KAURKAN match use A.CYOUAI.
                    Case 19 '## 仕入先コード
                        mstrSQL_Item = mstrSQL_Item & " ,NVL(A.SIIRE ,0 ) " & str明細Name

                    Case 22 '## 期入荷高

                    Case 23 '## 返品高

                    Case 24 '## 値引高Today

                    Case 25 '## 返品高Today

                    Case 39 '## 消費税基本税率NO
                        mstrSQL_Item = mstrSQL_Item & " ,COALESCE(A.TAXNO ,0 ) " & str明細Name
                    Case 40 '## 消費税基本税率
                        mstrSQL_Item = mstrSQL_Item & " ,COALESCE(A.TAXRATE ,0 ) " & str明細Name
                    Case 41 '## 消費税軽減税率NO
                        mstrSQL_Item = mstrSQL_Item & " ,COALESCE(A.TAXNO_D ,0 ) " & str明細Name
                    Case 42 '## 消費税軽減税率
                        mstrSQL_Item = mstrSQL_Item & " ,COALESCE(A.TAXRATE_D ,0 ) " & str明細Name
                End Select
            End If
        Next
    End Sub

    '* 機能：買掛売掛_買掛残高による仕入を取得
    '* 引数：int取得
    '* 戻値：なし

    Private Sub subKA買掛残高を取得(ByVal int取得 As Integer)
        ' int取得 35 builds a row-level query over SITZM; any other value builds one over SITZT. The
        ' value is tested in four separate Select Case blocks, so a new mode has to be handled in
        ' each of them.
        mstrSQL = ""
        '** 基本項目、共通 **
        mstrSQL_Head = " SELECT "
        mstrSQL_Head = mstrSQL_Head & gParaヒント(7).strHinto
        '** 項目取得 **
        mstrSQL_Item = ""

        '** From & Where fixed ***
        Select Case int取得
            ' The table choice also decides which of the two KUBN filters below applies.
            Case 35
                mstrSQL_From = " FROM  SITZM A "
            Case Else
                mstrSQL_From = " FROM  SITZT A "
        End Select
        mstrSQL_Where = " WHERE A.KAISYA = " & gintIni会社

        ' This is the same DELDATE rule as in the detail query.
        If gintUriITAK_ON = 0 Then
            mstrSQL_Where = mstrSQL_Where & "  AND A.DELDATE = 0 "
        Else
            mstrSQL_Where = mstrSQL_Where & "  AND A.DELDATE IN( 0, 1109 )"
        End If


        ' Mode 35 uses the same KUBN and MKUBN filter as the detail query; other modes widen KUBN
        ' to 1, 2, 3, 20, 21, 23, 29 and 30 to 39 and apply no MKUBN filter.
        Select Case int取得
            Case 35
                mstrSQL_Where = mstrSQL_Where & "  AND A.KUBN IN ( 1,2,3 )"
                mstrSQL_Where = mstrSQL_Where & "  AND A.MKUBN IN ( 0 , 1 )"
            Case Else
                ' gblnKubn20_Out True removes only KUBN 20 from the list.
                If gblnKubn20_Out = False Then
                    mstrSQL_Where = mstrSQL_Where & "  AND A.KUBN IN ( 1,2,3,20,21,23,29,30,31,32,33,34,35,36,37,38,39 )"
                Else
                    mstrSQL_Where = mstrSQL_Where & "  AND A.KUBN IN ( 1,2,3,   21,23,29,30,31,32,33,34,35,36,37,38,39 )"
                End If
        End Select
        ' This is the same ITAK exclusion as in the detail query.
        If gintITAK_Off = 1 Then '委託チェック <> 指定なしの場合
            mstrSQL_Where = mstrSQL_Where & "  AND A.ITAK != 1 "
        End If

        'groupBY
        mstrSQL_Group = ""
        'Table_Chk??????
        subTable_Chk_Clear()
        'KAURKEＪＯＩＮ
        subKA残高KAURKAN_ADD()
        '基本
        sub買掛_基本()
        ' subKA残高明細_アイテム supplies the columns for mode 35 and subKA残高_アイテム supplies them for every
        ' other mode; both run after the KAURKAN join and before subKA繰越_Where.
        Select Case int取得
            Case 35
                '共通明細項目取得 - mclsDBKAS - 
                Call subKA残高明細_アイテム(int取得)
            Case Else
                subKA残高_アイテム(int取得)
        End Select
        '繰越データのWhereの作成 追加  19990901
        Call subKA繰越_Where()
        ' Only the non-35 modes append mstrSQL_Group, which was cleared above, so any GROUP BY
        ' text comes from the calls made after that reset; mode 35 returns ungrouped rows.
        Select Case int取得
            Case 35
                mstrSQL = mstrSQL_Head & mstrSQL_Item & mstrSQL_From & mstrSQL_Where
            Case Else
                mstrSQL = mstrSQL_Head & mstrSQL_Item & mstrSQL_From & mstrSQL_Where & mstrSQL_Group
        End Select

    End Sub

    '** KAURKANとのJOIN **
    Private Sub subKA残高KAURKAN_ADD()
        'KAURKANから仕入先 + 店舗 - > 個別計上日・締め日

        mstrSQL_From = mstrSQL_From & " ,(SELECT Y.CD as ZSIIRE ,Y.TTENPO as ZTTENPO , Y.SIMEDATE as ZSIMEDATE , Y.SDATE as ZSDATE　"
        ' Uses the same KAURKAN subquery shape as subKA明細KAURKAN_ADD, but exposes SIMEDATE and
        ' SDATE instead of EDATE.
        mstrSQL_From = mstrSQL_From & " FROM KAURKAN Y  "
        mstrSQL_From = mstrSQL_From & " WHERE Y.KAISYA = " & gintIni会社
        mstrSQL_From = mstrSQL_From & "   AND Y.TENPO  = " & gintIni店舗
        mstrSQL_From = mstrSQL_From & "   AND Y.TNMTNO = " & gintIni端末 & " ) Z"

        ' gbln帳合Type chooses A.SIIRE or A.CYOUAI exactly as in the detail join.
        If gbln帳合Type = False Then
            mstrSQL_Where = mstrSQL_Where & "  AND  Z.ZSIIRE  = A.SIIRE "
        Else
            mstrSQL_Where = mstrSQL_Where & "  AND  Z.ZSIIRE  = A.CYOUAI "
        End If

        ' The store match is added in both supplier modes.
        mstrSQL_Where = mstrSQL_Where & "  AND  Z.ZTTENPO = A.TENPO "
        '繰越データを取得するか  ＯＮ : 0     OFF	1
        If gblnKAUTKAN_Date_OFF = False Then
            '通常によりKAURKANからの個別計上日時とSITMZ.DDATEとの比較
            mstrSQL_Where = mstrSQL_Where & "  AND  Z.ZSIMEDATE < A.DDATE "
            '開始日で比較するかをチェックする
            If gblnKAZanGetEDateIN = False Then
                ' The lower end is always excluded: DDATE must be after ZSIMEDATE and before
                ' ZSDATE, or up to and including ZSDATE when gblnKAZanGetEDateIN is True. With
                ' ZSIMEDATE 10 and ZSDATE 20, DDATE 11 to 19 passes, or 11 to 20 with the flag.
                mstrSQL_Where = mstrSQL_Where & "  AND  Z.ZSDATE    > A.DDATE "
            Else
                mstrSQL_Where = mstrSQL_Where & "  AND  Z.ZSDATE    >= A.DDATE "
            End If
        Else
            '問い合わせの計上期間は日付Fromより大きい
            mstrSQL_Where = mstrSQL_Where & " AND " & gPara基本(eKihon.Jtuki).lngFrom & " < A.DDATE "
            'と日付Toより小さい
            If gblnKAZanGetEDateIN = False Then
                ' With gblnKAUTKAN_Date_OFF True the same shape uses lngFrom and lngTo: lngFrom is
                ' always excluded and lngTo is included only with gblnKAZanGetEDateIN, unlike the
                ' detail query, where both bounds are inclusive.
                mstrSQL_Where = mstrSQL_Where & " AND " & gPara基本(eKihon.Jtuki).lngTo & " > A.DDATE "
            Else
                mstrSQL_Where = mstrSQL_Where & " AND " & gPara基本(eKihon.Jtuki).lngTo & " >= A.DDATE "
            End If
        End If

    End Sub

End Class
