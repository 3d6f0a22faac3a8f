' Builds Oracle SELECT statements for receivable balances, period totals, tax balances and
' carry-forward sums by filling the form's shared string fields mstrSQL_Head, mstrSQL_Item,
' mstrSQL_From, mstrSQL_Where and mstrSQL_Group, then joining them into mstrSQL. Each 取得 method
' resets those fields and writes its base table and fixed WHERE terms. It then calls
' subTable_Chk_Clear, sub売掛_基本, a FROM builder, an item builder and a WHERE builder in that order,
' so each later piece appends to text the earlier ones wrote. sub売掛_From adds a derived table Z
' giving, per customer and shop, the latest date of KUBN 0 / DKUBN 100 rows before the period
' start, and the balance WHERE builders bound A.S_DATE by Z.ZS_DATE. Item builders turn each
' flagged gPara明細 slot into one aliased column, and WHERE builders turn each flagged gPara基本 slot
' into conditions.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic

Partial Public Class mFrm買掛売掛明細
	Inherits System.Windows.Forms.Form

    '----- 2012/06/11 ADD START -----
    '----- 2012/06/11 ADD END -----

    '------------------------------------------------------------------------------------------------------------------------------------------
    ' 処  理  名 : 売掛の明細項目を作成
    ' カテゴリ   : where条件を設定する
    ' 構文       : Sub sub売掛_明細(byVal int取得 int)
    ' 返り値     : なし
    ' 機能説明   : GPara画面に保持している設定を基にSQL文のアイテム文を組み上げる
    ' 備考       :
    '------------------------------------------------------------------------------------------------------------------------------------------
    ' 作成       : 2005/07/27
    ' 変更       : 2012/06/11 No.1 グリッド13列に対応
    ' 変更       : 2013/04/22 No.2 未設定
    '------------------------------------------------------------------------------------------------------------------------------------------
    Private Sub sub売掛_明細(ByVal int取得 As Integer)


        '----- No.1 MOD START -----

        ' 項目名作成
        Dim str親項目名 As String
        Dim str項目名 As String
        Dim int1 As Integer

        ' Every column built below is aliased as this prefix, chosen by int取得, followed by the
        ' slot's suffix from mstr明細, so the alias depends on both int取得 and the slot; the prefix
        ' is read once, outside the loop.
        str親項目名 = mstr取得(int取得)

        ' Walks the detail slots 1 through C_明細 and adds a column only for those whose blnGetFlag
        ' is True; with no flag set, mstrSQL_Item is left unchanged. Each fragment begins with a
        ' comma, so at least one select column must already follow SELECT before this runs.
        For int1 = 1 To C_明細
            If gPara明細(int1).blnGetFlag = True Then       ' 取得フラグあり

                str項目名 = str親項目名 & mstr明細(int1)

                Select Case int1

                    ' Jo adds no column in this per-line builder even when its flag is set,
                    ' whereas sub売掛残高_アイテム and sub売掛繰越_アイテム do emit a Jo column.
                    Case eMeisai.Jo
                    Case eMeisai.SHsire                     ' 仕入
                        ' DECODE yields URKEIS only when KUBN is 2 and 0 otherwise, while HHhaki
                        ' below takes KUBN 1. Under the KUBN IN (1, 2) filter of
                        ' sub売掛前残高分の伝票明細を取得, each line lands in exactly one of the two columns: a
                        ' KUBN 1 line with URKEIS 500 gives 仕入 0 and 返品 500.
                        mstrSQL_Item = mstrSQL_Item & " ,DECODE (A.KUBN ,2 ,NVL(A.URKEIS ,0 ),0) AS " & str項目名

                    Case eMeisai.HHhaki                     ' 返品
                        mstrSQL_Item = mstrSQL_Item & " ,DECODE (A.KUBN ,1 ,NVL(A.URKEIS ,0 ),0) AS " & str項目名

                    Case eMeisai.KKkosu                     ' 個数
                        mstrSQL_Item = mstrSQL_Item & " ,NVL(A.KOSU  ,0 ) AS " & str項目名

                    Case eMeisai.KKgyo                      ' 行数
                        mstrSQL_Item = mstrSQL_Item & " ,NVL(A.GYO  ,0 ) AS " & str項目名

                    Case eMeisai.BMnum                      ' 部門
                        mstrSQL_Item = mstrSQL_Item & " ,NVL(A.BUMON ,0 ) AS " & str項目名

                    Case eMeisai.JAcode                     ' JANコード
                        ' This and several later fragments omit AS before the alias; Oracle treats
                        ' the bare alias the same way as one written with AS.
                        mstrSQL_Item = mstrSQL_Item & " ,NVL(A.JAN ,0 ) " & str項目名

                    Case eMeisai.Str粗利                    ' 売仕金額用 2007.03.26 add
                        mstrSQL_Item = mstrSQL_Item & " ,NVL(A.URKINS ,0 ) " & str項目名

                    Case eMeisai.TAXKBN                  ' 税区分 add 2019/11/21
                        mstrSQL_Item = mstrSQL_Item & " ,NVL(A.TAXKUBN ,0 ) " & str項目名

                    Case eMeisai.Stk_UR                     ' 売上金額
                        mstrSQL_Item = mstrSQL_Item & " ,NVL(A.URKIN ,0 ) " & str項目名

                    Case eMeisai.Stk_SH                     ' 仕入金額
                        ' Same KUBN split as SHsire and HHhaki, but on URKEI rather than URKEIS,
                        ' so the two pairs of columns are separate amounts taken from one row.
                        mstrSQL_Item = mstrSQL_Item & " ,DECODE (A.KUBN ,2 ,NVL(A.URKEI ,0 ),0) AS " & str項目名

                    Case eMeisai.Stk_HH                     ' 返品金額
                        mstrSQL_Item = mstrSQL_Item & " ,DECODE (A.KUBN ,1 ,NVL(A.URKEI ,0 ),0) AS " & str項目名

                    Case eMeisai.Gkshr                      ' 実際入金額

                        ' Gkshr and Gstksr emit UKIN and UKINS only when gblnGetUkin is True. When
                        ' it is False, the slot is skipped even with blnGetFlag set, so the result
                        ' has no column with that alias and anything reading the result must not
                        ' expect it.
                        If gblnGetUkin = False Then       ' 入金額を取得するか、しないか
                            ' 2007.03.07 del
                        Else
                            mstrSQL_Item = mstrSQL_Item & " ,NVL(A.UKIN ,0 ) " & str項目名
                        End If

                    Case eMeisai.Gstksr                     ' 実際入金手数料

                        If gblnGetUkin = False Then       ' 入金額を取得するか、しないか
                            ' 2007.03.07 del
                        Else
                            mstrSQL_Item = mstrSQL_Item & " ,NVL(A.UKINS ,0 ) " & str項目名
                        End If


                End Select

            End If

        Next

        '----- No.1 MOD END -----

    End Sub
    '------------------------------------------------------------------------------------------------------------------------------------------
    ' 処  理  名 : 売掛前残高 明細単位 取得
    ' カテゴリ   : 売掛未払全体
    ' 構文       : Sub sub売掛前残高分の明細を取得()
    ' 返り値     : なし
    ' 機能説明   : 売掛債権の前残高部分情報をGET
    '            :
    ' 備考       :
    '------------------------------------------------------------------------------------------------------------------------------------------
    ' 作成       : 2004/09/14
    ' 変更       : 
    '------------------------------------------------------------------------------------------------------------------------------------------
    Private Sub sub売掛前残高分の伝票明細を取得(ByVal int取得 As Integer)

        ' 初期化
        mstrSQL = ""
        ' The text in gParaヒント for URTZM is placed straight after SELECT and before any item, so
        ' it belongs to the statement head rather than to the item list.
        mstrSQL_Head = " SELECT "
        mstrSQL_Head = mstrSQL_Head & gParaヒント(eDenpyou.URTZM).strHinto
        mstrSQL_Item = ""
        ' URTZM lines (A) are read with their URTZT rows (B). sub売掛_From later appends ", (SELECT
        ' ...) Z" to this string, so the base tables must be written first.
        mstrSQL_From = " FROM  URTZM A , URTZT B "
        ' The WHERE keyword is written only here. Every later term, including those added by
        ' sub売掛_From and sub売掛残高_Where, starts with AND and depends on this having run first.
        mstrSQL_Where = " WHERE A.KAISYA = " & gintIni会社 & " AND A.DELDATE = 0 "                 ' 基本部診断
        ' Only KUBN 1 and 2 lines are kept, matching the two KUBN values that sub売掛_明細 splits into
        ' its 仕入 and 返品 columns; MKUBN is limited to 0 and 1.
        mstrSQL_Where = mstrSQL_Where & "  AND A.KUBN IN ( 1 , 2 )"
        mstrSQL_Where = mstrSQL_Where & "  AND A.MKUBN IN ( 0 , 1 )"
        ' The seven equalities through DENP tie each A line to URTZT rows with the same company,
        ' date, shop, REGNO, KUBN, customer and DENP. The B.DKUBN test below therefore decides
        ' which A lines survive, by the DKUBN of their matching B row.
        mstrSQL_Where = mstrSQL_Where & "  AND A.KAISYA = B.KAISYA "
        mstrSQL_Where = mstrSQL_Where & "  AND A.S_DATE = B.S_DATE "
        mstrSQL_Where = mstrSQL_Where & "  AND A.TENPO  = B.TENPO "
        mstrSQL_Where = mstrSQL_Where & "  AND A.REGNO  = B.REGNO "
        mstrSQL_Where = mstrSQL_Where & "  AND A.KUBN   = B.KUBN "
        mstrSQL_Where = mstrSQL_Where & "  AND A.KYAKU  = B.KYAKU "
        mstrSQL_Where = mstrSQL_Where & "  AND A.DENP   = B.DENP "
        ' With gblnContainDkubn4 True, lines whose B row has DKUBN 4 count as well as DKUBN 3;
        ' otherwise only DKUBN 3 counts. The same flag drives the DKUBN lists in sub売掛の売掛残高を取得 and
        ' the sums in sub売掛残高_アイテム, so these stay consistent when it changes.
        If gblnContainDkubn4 = True Then
            mstrSQL_Where = mstrSQL_Where & "  AND B.DKUBN IN (3, 4) "
        Else
            mstrSQL_Where = mstrSQL_Where & "  AND 3        = B.DKUBN "
        End If
        ' Z is referred to before it exists in mstrSQL_From. The term only becomes valid SQL once
        ' sub売掛_From appends the Z subquery, which must therefore be called before mstrSQL is
        ' assembled.
        mstrSQL_Where = mstrSQL_Where & "  AND A.TENPO  = Z.ZTENPO "
        ' Cleared so that a GROUP BY left by an earlier build cannot carry over; this getter does
        ' not append it to mstrSQL anyway.
        mstrSQL_Group = ""

        subTable_Chk_Clear()

        '----------------------------
        ' すべてのチェックがOFF状態
        '----------------------------
        ' 売上情報をGET
        sub売掛_基本()
        ' Adds Z, which holds per customer and shop the latest KUBN 0 / DKUBN 100 date before
        ' gPara基本(eKihon.Jtuki).lngFrom, together with the A.KYAKU join to it. The cutoff uses
        ' lngFrom whether or not the Jtuki where flag is set.
        sub売掛_From()

        ' 項目取得処理に関する分岐
        sub売掛_明細(int取得)

        ' 売上情報をGET
        sub売掛残高_Where()

        ' mstrSQL_Group is not appended here, unlike the other getters in this file; this matches
        ' the plain per-line columns from sub売掛_明細, which contain no aggregates.
        mstrSQL = mstrSQL_Head & mstrSQL_Item & mstrSQL_From & mstrSQL_Where

    End Sub
    '------------------------------------------------------------------------------------------------------------------------------------------
    ' 処  理  名 : 対象額残高情報を取得
    ' カテゴリ   : 売掛税請全体
    ' 構文       : Sub sub対象額残高を取得()
    ' 返り値     : なし
    ' 機能説明   : 対象額残高情報をGET
    '            :
    ' 備考       :
    '------------------------------------------------------------------------------------------------------------------------------------------
    ' 作成       : 2004/09/08
    ' 変更       : 2011/11/29 Ver4.0.0.0-100 制御終了 add
    '------------------------------------------------------------------------------------------------------------------------------------------
    Private Sub sub対象額残高を取得(ByVal int取得 As Integer)
        ' 初期化
        mstrSQL = ""
        mstrSQL_Head = " SELECT "
        mstrSQL_Head = mstrSQL_Head & gParaヒント(eDenpyou.URTZT).strHinto
        mstrSQL_Item = ""
        ' Only URTZT rows with DKUBN 0 are read. With sub売掛残高_アイテム as the item builder, the Jo,
        ' SHsire and HHhaki sums need DKUBN 3 or 4, so those contributions come out 0 here. Jo
        ' therefore reduces to minus the KUBN 30 sum, and SHbnrui, HHbnrui and the Zan columns
        ' carry the values.
        mstrSQL_From = " FROM  URTZT A "
        mstrSQL_Where = " WHERE A.KAISYA = " & gintIni会社 & " AND A.DELDATE = 0 "                 ' 基本部診断

        ' 請求書部分のchk
        mstrSQL_Where = mstrSQL_Where & "   AND A.DKUBN = 0 "

        ' 店単位のJOINでok

        mstrSQL_Where = mstrSQL_Where & "  AND A.TENPO  = Z.ZTENPO "
        mstrSQL_Group = ""
        subTable_Chk_Clear()

        ' 基本の設定
        sub売掛_基本()
        sub売掛_From()
        sub売掛残高_アイテム(int取得)

        ' Bounds the date by S_DATE after Z.ZS_DATE and up to lngFrom inclusive. A row dated
        ' exactly lngFrom is counted here, while sub売掛残高_Where stops just before lngFrom.
        sub対象額残高_Where()

        ' The parts are joined in a fixed order. mstrSQL_Group comes last and stays empty unless
        ' one of the calls above filled it.
        mstrSQL = mstrSQL_Head & mstrSQL_Item & mstrSQL_From & mstrSQL_Where & mstrSQL_Group

    End Sub
    '------------------------------------------------------------------------------------------------------------------------------------------
    ' 処  理  名 : 対象額残高情報を取得
    ' カテゴリ   : 売掛税請全体
    ' 構文       : Sub sub対象額伝票合計を取得()
    ' 返り値     : なし
    ' 機能説明   : 対象額残高情報をGET
    '            :
    ' 備考       :
    '------------------------------------------------------------------------------------------------------------------------------------------
    ' 作成       : 2004/09/08
    ' 変更       : 2011/11/29 Ver4.0.0.0-100 制御終了 del
    ' 変更       :            Ver4.0.0.0-100 制御終了 add
    '------------------------------------------------------------------------------------------------------------------------------------------
    Private Sub sub対象額伝票合計を取得(ByVal int取得 As Integer)
        ' 初期化
        mstrSQL = ""
        mstrSQL_Head = " SELECT "
        mstrSQL_Head = mstrSQL_Head & gParaヒント(eDenpyou.URTZT).strHinto

        mstrSQL_Item = ""
        mstrSQL_From = " FROM  URTZT A "
        ' Keeps DKUBN 0 and 30 to 40. Unlike the balance getters, no A.TENPO = Z.ZTENPO term is
        ' added here. FROM comes from sub売掛明細_From, items come from sub売掛_アイテム, and dates and
        ' shops are filtered as ranges on A by sub対象額伝票合計_Where.
        mstrSQL_Where = " WHERE A.KAISYA = " & gintIni会社 & " AND A.DELDATE = 0 "                 ' 基本部診断

        ' 請求書部分のchk
        mstrSQL_Where = mstrSQL_Where & "  AND A.DKUBN IN ( 0,30,31,32,33,34,35,36,37,38,39,40 )"

        ' 店単位のJOINでok

        mstrSQL_Group = ""
        subTable_Chk_Clear()

        sub売掛_基本()
        sub売掛明細_From()
        sub売掛_アイテム(int取得)

        sub対象額伝票合計_Where()

        mstrSQL = mstrSQL_Head & mstrSQL_Item & mstrSQL_From & mstrSQL_Where & mstrSQL_Group

    End Sub
    '------------------------------------------------------------------------------------------------------------------------------------------
    ' 処  理  名 : 対象額残高情報のwhere条件を設定する
    ' カテゴリ   : where条件を設定する
    ' 構文       : Sub Sub対象額残高_Where()
    ' 返り値     : なし
    ' 機能説明   : GPara画面に保持している設定を基にSQL文のwhere条件を組み上げる
    ' 備考       : 基本設定が受注情報であることを前提としている
    '------------------------------------------------------------------------------------------------------------------------------------------
    ' 作成       : 2004/09/08
    ' 変更       : 2011/11/29 Ver4.0.0.0-100 制御終了 add
    '------------------------------------------------------------------------------------------------------------------------------------------
    Private Sub sub対象額残高_Where()
        ' 初期化

        ' インジケータ情報の取得
        Dim int1 As Integer

        'UPGRADE_WARNING: オブジェクト gPara基本(int1).blnWhereFlag の既定プロパティを解決できませんでした。 詳細については、'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"' をクリックしてください。

        For int1 = eKihon.Jtuki To C_基本

            'UPGRADE_WARNING: オブジェクト gPara基本() の既定プロパティを解決できませんでした。 詳細については、'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"' をクリックしてください。
            With gPara基本(int1)
                ' Each gPara基本 slot from eKihon.Jtuki to C_基本 adds terms only if its blnWhereFlag
                ' is set; slots not named in the Select Case add nothing even when flagged.
                If .blnWhereFlag Then
                    Select Case int1

                        Case eKihon.Jtuki
                            mstrSQL_Where = mstrSQL_Where & "  AND  A.S_DATE > Z.ZS_DATE "
                            ' Only lngFrom is used; lngTo of the date slot has no effect on this
                            ' balance query.
                            mstrSQL_Where = mstrSQL_Where & "  AND  A.S_DATE <= " & .lngFrom

                        Case eKihon.Tennum            ' 店舗CD
                            ' Tennum and Kyaku only repeat the joins to Z. The actual shop range
                            ' and customer filter are applied inside Z by sub売掛_From, so these
                            ' terms do not narrow the rows further.
                            mstrSQL_Where = mstrSQL_Where & "  AND  A.TENPO = Z.ZTENPO "

                        Case eKihon.Kyaku             ' 2002.10.20 add
                            mstrSQL_Where = mstrSQL_Where & "  AND  A.KYAKU = Z.ZKYAKU "

                    End Select
                End If
            End With
        Next

    End Sub
    '------------------------------------------------------------------------------------------------------------------------------------------
    ' 処  理  名 : 対象額残高伝票金額のwhere条件を設定する
    ' カテゴリ   : where条件を設定する
    ' 構文       : Sub Sub対象額残高伝票金額_Where()
    ' 返り値     : なし
    ' 機能説明   : GPara画面に保持している設定を基にSQL文のwhere条件を組み上げる
    ' 備考       : 基本設定が受注情報であることを前提としている
    '------------------------------------------------------------------------------------------------------------------------------------------
    ' 作成       : 2004/09/08
    ' 変更       : 2011/11/29 Ver4.0.0.0-100 制御終了 add
    ' 変更       :            Ver4.0.0.0-100 制御終了 MOD 「対象額残高_Where()」を基にしたはずが動いてない。
    '------------------------------------------------------------------------------------------------------------------------------------------
    Private Sub sub対象額伝票合計_Where()
        ' 初期化

        ' インジケータ情報の取得
        Dim int1 As Integer

        'UPGRADE_WARNING: オブジェクト gPara基本(int1).blnWhereFlag の既定プロパティを解決できませんでした。 詳細については、'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"' をクリックしてください。
        For int1 = eKihon.Jtuki To C_基本

            'UPGRADE_WARNING: オブジェクト gPara基本() の既定プロパティを解決できませんでした。 詳細については、'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"' をクリックしてください。
            With gPara基本(int1)
                ' Unlike the balance WHERE builders, this one applies the date and shop slots as
                ' ranges on A directly instead of relative to Z.
                If .blnWhereFlag Then        ' インジケータ項目を面倒くさいが、一つ一つ記述
                    Select Case int1

                        Case eKihon.Jtuki            ' 受注日付From
                            ' Equal bounds give one equality term. Otherwise, a From of 0 with a
                            ' To of 99999999 or more is treated as the whole range and adds
                            ' nothing, and any other pair becomes an inclusive BETWEEN.
                            If .lngFrom = .lngTo Then
                                mstrSQL_Where = mstrSQL_Where & "  AND  A.S_DATE = " & .lngFrom
                            Else
                                'UPGRADE_WARNING: オブジェクト .lngFromの既定プロパティを解決できませんでした。 詳細については、'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"' をクリックしてください。
                                '----- 20100220 Change START engine begin -----
                                If .lngFrom = 0 And .lngTo >= 99999999 Then
                                    'add 2019/11/21 --S
                                Else
                                    mstrSQL_Where = mstrSQL_Where & "  AND  A.S_DATE BETWEEN " & .lngFrom & " AND " & .lngTo

                                End If
                                '----- 20100220 Change END engine begin -----
                            End If
                        Case eKihon.Tennum            ' 店舗CD
                            ' The same rules apply to shop codes, with 99999 as the open upper
                            ' bound. From 3 To 3 gives A.TENPO = 3, From 0 To 99999 adds no term,
                            ' From 10 To 20 gives A.TENPO BETWEEN 10 AND 20, and From 0 To 0 gives
                            ' A.TENPO = 0.
                            If .lngFrom = .lngTo Then
                                mstrSQL_Where = mstrSQL_Where & "  AND  A.TENPO = " & .lngFrom
                            Else
                                'UPGRADE_WARNING: オブジェクト .lngFromの既定プロパティを解決できませんでした。 詳細については、'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"' をクリックしてください。
                                If .lngFrom = 0 And .lngTo >= 99999 Then
                                    'add 2019/11/21 --S
                                Else
                                    mstrSQL_Where = mstrSQL_Where & "  AND  A.TENPO BETWEEN " & .lngFrom & " AND " & .lngTo

                                End If
                            End If
                            'add 2019/11/21 --E
                        Case eKihon.Kyaku             ' 2002.10.20 add
                            ' The customer slot adds only the join to Z rather than a range on
                            ' A.KYAKU, so Z must be present in the FROM built for this query.
                            mstrSQL_Where = mstrSQL_Where & "  AND  A.KYAKU = Z.ZKYAKU "

                    End Select
                End If
            End With
        Next

    End Sub
    '------------------------------------------------------------------------------------------------------------------------------------------
    ' 処  理  名 : 売掛請求残高を取得
    ' カテゴリ   : 伝票区分0・3を取得
    ' 構文       : Sub sub売掛の売掛残高を取得(ByVal int取得 as integer)
    ' 返り値     : なし
    ' 機能説明   : 売掛の残高情報（売掛区分=０の部分）をGET
    '            :
    ' 備考       :
    '------------------------------------------------------------------------------------------------------------------------------------------
    ' 作成       : 2002/10/3
    ' 変更       : 2011/11/29 Ver4.0.0.0-100 制御終了 add
    '------------------------------------------------------------------------------------------------------------------------------------------
    Private Sub sub売掛の売掛残高を取得(ByVal int取得 As Integer)
        ' 初期化
        mstrSQL = ""
        mstrSQL_Head = " SELECT "
        mstrSQL_Head = mstrSQL_Head & gParaヒント(eDenpyou.URTZT).strHinto
        mstrSQL_Item = ""
        mstrSQL_From = " FROM  URTZT A "
        mstrSQL_Where = " WHERE A.KAISYA = " & gintIni会社 & " AND A.DELDATE = 0 "                 ' 基本部診断

        ' 請求書部分のchk
        If gblnDkubn0_Get = False Then
            ' Four DKUBN lists come from two flags. gblnDkubn0_Get adds DKUBN 0 and
            ' gblnContainDkubn4 adds DKUBN 4, while 3 and 30 to 40 are always present. Both True
            ' gives 0,3,4,30..40; both False gives 3,30..40.
            If gblnContainDkubn4 = True Then
                mstrSQL_Where = mstrSQL_Where & "  AND A.DKUBN IN ( 3,4,30,31,32,33,34,35,36,37,38,39,40 )" 'DKUBNが0のレコードは不要
            Else
                mstrSQL_Where = mstrSQL_Where & "  AND A.DKUBN IN ( 3,30,31,32,33,34,35,36,37,38,39,40 )" 'DKUBNが0のレコードは不要
            End If
        Else
            If gblnContainDkubn4 = True Then
                mstrSQL_Where = mstrSQL_Where & "  AND A.DKUBN IN ( 0,3,4,30,31,32,33,34,35,36,37,38,39,40 )"
            Else
                mstrSQL_Where = mstrSQL_Where & "  AND A.DKUBN IN ( 0,3,30,31,32,33,34,35,36,37,38,39,40 )"
            End If
        End If

        ' 店単位のJOINでok

        mstrSQL_Where = mstrSQL_Where & "  AND A.TENPO  = Z.ZTENPO "
        mstrSQL_Group = ""
        subTable_Chk_Clear()

        ' 基本の設定
        sub売掛_基本()
        sub売掛_From()
        ' sub売掛残高_アイテム sums by DKUBN and KUBN, so the list chosen above decides which rows feed
        ' each column. The DKUBN 4 rows let in by gblnContainDkubn4 are the same ones its DKUBN 4
        ' branches count.
        sub売掛残高_アイテム(int取得)

        ' Uses the exclusive upper bound before lngFrom, so this query sums the balance before the
        ' period and leaves out rows dated on the start date.
        sub売掛残高_Where()

        mstrSQL = mstrSQL_Head & mstrSQL_Item & mstrSQL_From & mstrSQL_Where & mstrSQL_Group

    End Sub
    '------------------------------------------------------------------------------------------------------------------------------------------
    ' 処  理  名 : 売仕明細項目を作成
    ' カテゴリ   : where条件を設定する
    ' 構文       : Sub sub売掛残高_アイテム(byVal int取得 int)
    ' 返り値     : なし
    ' 機能説明   : GPara画面に保持している設定を基にSQL文のアイテム文を組み上げる
    ' 備考       :
    '------------------------------------------------------------------------------------------------------------------------------------------
    ' 作成       : 2001/11/29
    ' 変更       : 2007/03/07 入金額、入金手数料を当月実績から除くための制御を追加
    ' 変更       : 2011/11/29 Ver4.0.0.0-100 得意先直納ミスの対応 add(該当頁には他にも変更あり。)
    '------------------------------------------------------------------------------------------------------------------------------------------
    Private Sub sub売掛残高_アイテム(ByVal int取得 As Integer)


        ' 項目名作成
        Dim str親項目名 As String
        Dim str項目名 As String
        Dim int1 As Integer

        str親項目名 = mstr取得(int取得)

        For int1 = eMeisai.Jo To C_明細
            ' As in sub売掛_明細, a slot adds a column only if blnGetFlag is True. Here every column
            ' is an aggregate, SUM or MIN, over the rows the caller's WHERE keeps.
            If gPara明細(int1).blnGetFlag = True Then       ' 取得フラグあり

                str項目名 = str親項目名 & mstr明細(int1)

                Select Case int1

                    Case eMeisai.Jo                         ' 合計
                        If gblnContainDkubn4 = True Then
                            ' Jo is the KUBN 1 plus KUBN 2 DATA1 amounts on DKUBN 3 rows (and on
                            ' DKUBN 4 rows when gblnContainDkubn4 is True), minus the KUBN 30
                            ' DATA1 sum. For example, 100 on KUBN 1/DKUBN 3, 50 on KUBN 2/DKUBN 3
                            ' and 20 on KUBN 30 give 130. A DKUBN 4 row of 40 adds only with the
                            ' flag on.
                            mstrSQL_Item = mstrSQL_Item & " , +SUM(DECODE (A.KUBN ,1 ,DECODE(A.DKUBN,3,NVL(A.DATA1,0 ),4,NVL(A.DATA1,0 ),0),0)) "
                            mstrSQL_Item = mstrSQL_Item & "   +SUM(DECODE (A.KUBN ,2 ,DECODE(A.DKUBN,3,NVL(A.DATA1,0 ),4,NVL(A.DATA1,0 ),0),0)) "
                        Else
                            mstrSQL_Item = mstrSQL_Item & " , +SUM(DECODE (A.KUBN ,1 ,DECODE(A.DKUBN,3,NVL(A.DATA1,0 ),0),0)) "
                            mstrSQL_Item = mstrSQL_Item & "   +SUM(DECODE (A.KUBN ,2 ,DECODE(A.DKUBN,3,NVL(A.DATA1,0 ),0),0)) "
                        End If
                        ' KUBN 30 rows are subtracted whatever their DKUBN, and HHbnrui below
                        ' returns the same sum as a positive column. When all are selected, Jo
                        ' plus HHbnrui equals SHsire plus HHhaki.
                        mstrSQL_Item = mstrSQL_Item & "   -SUM(DECODE (A.KUBN ,30,NVL(A.DATA1 ,0 ),0)) AS " & str項目名  '相殺の場合はマイナスする。

                    Case eMeisai.SHsire                     ' 仕入
                        If gblnContainDkubn4 = True Then
                            mstrSQL_Item = mstrSQL_Item & " , +SUM(DECODE (A.KUBN ,2 ,DECODE(A.DKUBN,3,NVL(A.DATA1,0 ),4,NVL(A.DATA1,0 ),0),0)) AS " & str項目名
                        Else
                            mstrSQL_Item = mstrSQL_Item & " , +SUM(DECODE (A.KUBN ,2 ,DECODE(A.DKUBN,3,NVL(A.DATA1,0 ),0),0)) AS " & str項目名
                        End If

                    Case eMeisai.SHbnrui
                        ' Unlike its neighbours, this column sums DATA10 of DKUBN 0 rows of any
                        ' KUBN.
                        mstrSQL_Item = mstrSQL_Item & " , +SUM(DECODE (A.DKUBN ,0,NVL(A.DATA10 ,0 ),0)) AS " & str項目名

                    Case eMeisai.HHhaki                     ' 返品
                        If gblnContainDkubn4 = True Then
                            mstrSQL_Item = mstrSQL_Item & " , +SUM(DECODE (A.KUBN ,1 ,DECODE(A.DKUBN,3,NVL(A.DATA1,0 ),4,NVL(A.DATA1,0 ),0),0)) AS " & str項目名
                        Else
                            mstrSQL_Item = mstrSQL_Item & " , +SUM(DECODE (A.KUBN ,1 ,DECODE(A.DKUBN,3,NVL(A.DATA1,0 ),0),0)) AS " & str項目名
                        End If

                    Case eMeisai.HHbnrui                    ' 相殺
                        mstrSQL_Item = mstrSQL_Item & " , +SUM(DECODE (A.KUBN ,30,NVL(A.DATA1 ,0 ),0)) AS " & str項目名

                    Case eMeisai.JAmemo                     ' JANコード add
                        ' MIN picks the smallest MEMO1 text in the group. Nulls become a single
                        ' space first, so a group whose MEMO1 values are all null returns ' '
                        ' rather than null; RFkey below does the same with MEMO2.
                        mstrSQL_Item = mstrSQL_Item & " , MIN(NVL(A.MEMO1  ,' ')) AS " & str項目名
                    Case eMeisai.RFkey                      ' 連携キー add
                        mstrSQL_Item = mstrSQL_Item & " , MIN(NVL(A.MEMO2  ,' ')) AS " & str項目名

                    Case eMeisai.ZanUR                      ' 売上金額
                        ' ZanUR adds two separate sums, DATA10 and DATA11. ZanSH, ZanHH and ZanNK
                        ' below each sum one column with no KUBN or DKUBN test, so they take every
                        ' row the caller's WHERE keeps.
                        mstrSQL_Item = mstrSQL_Item & " , +SUM( NVL(A.DATA10, 0) ) "
                        mstrSQL_Item = mstrSQL_Item & "   +SUM( NVL(A.DATA11, 0) ) AS " & str項目名

                    Case eMeisai.ZanSH                      ' 仕入金額
                        mstrSQL_Item = mstrSQL_Item & " , +SUM( NVL(A.DATA7, 0) ) AS " & str項目名

                    Case eMeisai.ZanHH                      ' 返品金額
                        mstrSQL_Item = mstrSQL_Item & " , +SUM( NVL(A.DATA8, 0) ) AS " & str項目名

                    Case eMeisai.ZanNK                      ' 実際入金額
                        mstrSQL_Item = mstrSQL_Item & " , +SUM( NVL(A.DATA9, 0) ) AS " & str項目名

                End Select

            End If

        Next

        If gPara明細(eMeisai.Jo).blnGetFlag = True Then       ' 取得フラグあり
            str項目名 = str親項目名 & mstr明細(eMeisai.Jo)
        End If

    End Sub
    '------------------------------------------------------------------------------------------------------------------------------------------
    ' 処  理  名 : 売掛残高情報のwhere条件を設定する
    ' カテゴリ   : where条件を設定する
    ' 構文       : Sub sub売掛残高_Where()
    ' 返り値     : なし
    ' 機能説明   : GPara画面に保持している設定を基にSQL文のwhere条件を組み上げる
    ' 備考       : 基本設定が受注情報であることを前提としている
    '------------------------------------------------------------------------------------------------------------------------------------------
    ' 作成       : 2004/10/03
    ' 変更       : 2011/11/29 Ver4.0.0.0-100 制御終了 add
    '------------------------------------------------------------------------------------------------------------------------------------------
    Private Sub sub売掛残高_Where()
        ' 初期化

        ' インジケータ情報の取得
        Dim int1 As Integer

        ' Same slot walk as sub対象額残高_Where; the only difference is the strict upper date bound
        ' written for the Jtuki slot.
        For int1 = eKihon.Jtuki To C_基本

            With gPara基本(int1)
                If .blnWhereFlag Then        ' インジケータ項目を面倒くさいが、一つ一つ記述
                    Select Case int1

                        Case eKihon.Jtuki            ' 2007.02.23 add 前々本支部の条件を付与
                            mstrSQL_Where = mstrSQL_Where & "  AND  A.S_DATE > Z.ZS_DATE "
                            ' Rows dated on lngFrom are left out, so with Z.ZS_DATE as the lower
                            ' bound this covers lines after the last KUBN 0 / DKUBN 100 date and
                            ' before the period start. When no such row exists, ZS_DATE is 0 and
                            ' every earlier positive S_DATE is included.
                            mstrSQL_Where = mstrSQL_Where & "  AND  A.S_DATE < " & .lngFrom
                        Case eKihon.Tennum            ' 店舗CD
                            mstrSQL_Where = mstrSQL_Where & "  AND  A.TENPO = Z.ZTENPO "
                        Case eKihon.Kyaku             ' 2002.10.20 add
                            mstrSQL_Where = mstrSQL_Where & "  AND  A.KYAKU = Z.ZKYAKU "
                    End Select
                End If
            End With
        Next

    End Sub
    '------------------------------------------------------------------------------------------------------------------------------------------
    ' 処  理  名 : 消費税残高を取得
    ' カテゴリ   : 作成中（rep-lib,frm-lib)
    ' 構文       : Sub sub消費税残高を取得()
    ' 返り値     : なし
    ' 機能説明   : 売掛の消費税残高情報(税区分=0or5,伝票区分=Z)をGET
    '            :
    ' 備考       :
    '------------------------------------------------------------------------------------------------------------------------------------------
    ' 作成       : 2004/09/08
    ' 変更       : 2011/11/29 Ver4.0.0.0-100 制御終了 add
    '------------------------------------------------------------------------------------------------------------------------------------------
    Private Sub sub消費税残高を取得(ByVal int取得 As Integer)
        ' 初期化
        mstrSQL = ""
        mstrSQL_Head = " SELECT "
        mstrSQL_Head = mstrSQL_Head & gParaヒント(eDenpyou.URTZT).strHinto
        mstrSQL_Item = ""
        mstrSQL_From = " FROM  URTZT A "
        mstrSQL_Where = " WHERE A.KAISYA = " & gintIni会社 & " AND A.DELDATE = 0 "                 ' 基本部診断

        ' 請求書部分のchk
        mstrSQL_Where = mstrSQL_Where & "   AND A.DKUBN = 0 "

        ' 店単位のJOINでok

        mstrSQL_Where = mstrSQL_Where & "  AND A.TENPO  = Z.ZTENPO "
        mstrSQL_Group = ""
        subTable_Chk_Clear()

        ' 基本の設定
        sub売掛_基本()
        sub売掛_From()
        sub売掛残高_アイテム(int取得)

        ' This getter matches sub対象額残高を取得 in base table, DKUBN 0 filter, FROM and items.
        ' sub消費税残高_Where writes the same terms as sub対象額残高_Where, including the inclusive upper
        ' date bound.
        sub消費税残高_Where()

        mstrSQL = mstrSQL_Head & mstrSQL_Item & mstrSQL_From & mstrSQL_Where & mstrSQL_Group

    End Sub
    '------------------------------------------------------------------------------------------------------------------------------------------
    ' 処  理  名 : 消費税伝票合計を取得
    ' カテゴリ   : 作成中（rep-lib,frm-lib)
    ' 構文       : Sub sub消費税伝票合計を取得()
    ' 返り値     : なし
    ' 機能説明   : 売掛の消費税残高情報(税区分=0or5,伝票区分=Z)をGET
    '            :
    ' 備考       :
    '------------------------------------------------------------------------------------------------------------------------------------------
    ' 作成       : 2004/09/08
    ' 変更       : 2011/11/29 Ver4.0.0.0-100 制御終了 add
    '------------------------------------------------------------------------------------------------------------------------------------------
    Private Sub sub消費税伝票合計を取得(ByVal int取得 As Integer)
        ' 初期化
        mstrSQL = ""
        mstrSQL_Head = " SELECT "
        mstrSQL_Head = mstrSQL_Head & gParaヒント(eDenpyou.URTZT).strHinto
        mstrSQL_Item = ""
        mstrSQL_From = " FROM  URTZT A "
        mstrSQL_Where = " WHERE A.KAISYA = " & gintIni会社 & " AND A.DELDATE = 0 "                 ' 基本部診断

        ' 請求書部分のchk
        mstrSQL_Where = mstrSQL_Where & "   AND A.DKUBN = 0 "

        ' 店単位のJOINでok

        mstrSQL_Group = ""

        subTable_Chk_Clear()

        ' 基本の設定
        sub売掛_基本()
        ' Unlike sub対象額伝票合計を取得, only DKUBN 0 rows are kept here. The FROM, the items and the range
        ' WHERE built by sub消費税伝票合計_Where have the same shape.
        sub売掛明細_From()       '--03.04.08 修正
        sub売掛_アイテム(int取得)

        sub消費税伝票合計_Where()

        mstrSQL = mstrSQL_Head & mstrSQL_Item & mstrSQL_From & mstrSQL_Where & mstrSQL_Group

    End Sub
    '------------------------------------------------------------------------------------------------------------------------------------------
    ' 処  理  名 : 消費税残高情報のwhere条件を設定する
    ' カテゴリ   : where条件を設定する
    ' 構文       : Sub sub消費税残高_Where()
    ' 返り値     : なし
    ' 機能説明   : GPara画面に保持している設定を基にSQL文のwhere条件を組み上げる
    ' 備考       : 基本設定が受注情報であることを前提としている
    '------------------------------------------------------------------------------------------------------------------------------------------
    ' 作成       : 2004/09/08
    ' 変更       : 2011/11/29 Ver4.0.0.0-100 add
    '------------------------------------------------------------------------------------------------------------------------------------------
    Private Sub sub消費税残高_Where()
        ' 初期化

        ' インジケータ情報の取得
        Dim int1 As Integer

        For int1 = eKihon.Jtuki To C_基本

            With gPara基本(int1)
                If .blnWhereFlag Then        ' インジケータ項目を面倒くさいが、一つ一つ記述
                    Select Case int1

                        Case eKihon.Jtuki
                            mstrSQL_Where = mstrSQL_Where & "  AND  A.S_DATE > Z.ZS_DATE "
                            mstrSQL_Where = mstrSQL_Where & "  AND  A.S_DATE <= " & .lngFrom
                        Case eKihon.Tennum            ' 店舗CD
                            mstrSQL_Where = mstrSQL_Where & "  AND  A.TENPO = Z.ZTENPO "
                        Case eKihon.Kyaku             ' 2002.10.20 add
                            mstrSQL_Where = mstrSQL_Where & "  AND  A.KYAKU = Z.ZKYAKU "
                    End Select
                End If
            End With
        Next

    End Sub
    '------------------------------------------------------------------------------------------------------------------------------------------
    ' 処  理  名 : 消費税伝票合計のwhere条件を設定する
    ' カテゴリ   : where条件を設定する
    ' 構文       : Sub sub消費税伝票合計_Where()
    ' 返り値     : なし
    ' 機能説明   : GPara画面に保持している設定を基にSQL文のwhere条件を組み上げる
    ' 備考       : 基本設定が受注情報であることを前提としている
    '------------------------------------------------------------------------------------------------------------------------------------------
    ' 作成       : 2004/09/08
    ' 変更       : 2011/11/29 Ver4.0.0.0-100 add
    '------------------------------------------------------------------------------------------------------------------------------------------
    Private Sub sub消費税伝票合計_Where()
        ' 初期化

        ' インジケータ情報の取得
        Dim int1 As Integer

        For int1 = eKihon.Jtuki To C_基本

            With gPara基本(int1)
                If .blnWhereFlag Then        ' インジケータ項目を面倒くさいが、一つ一つ記述
                    Select Case int1

                        Case eKihon.Jtuki            ' 受注日付From
                            ' Equal bounds give equality, From 0 with To 99999999 or more adds no
                            ' date term, and other pairs become an inclusive BETWEEN. These are
                            ' the same rules as sub対象額伝票合計_Where, and the shop slot follows them
                            ' with 99999.
                            If .lngFrom = .lngTo Then
                                mstrSQL_Where = mstrSQL_Where & "  AND  A.S_DATE = " & .lngFrom
                            Else
                                'UPGRADE_WARNING: オブジェクト .lngFromの既定プロパティを解決できませんでした。 詳細については、'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"' をクリックしてください。
                                '----- 20100220 Change START engine begin -----
                                If .lngFrom = 0 And .lngTo >= 99999999 Then
                                Else
                                    mstrSQL_Where = mstrSQL_Where & "  AND  A.S_DATE BETWEEN " & .lngFrom & " AND " & .lngTo

                                End If
                                '----- 20100220 Change END engine begin -----
                            End If
                        Case eKihon.Tennum            ' 店舗CD
                            If .lngFrom = .lngTo Then
                                mstrSQL_Where = mstrSQL_Where & "  AND  A.TENPO = " & .lngFrom
                            Else
                                'UPGRADE_WARNING: オブジェクト .lngFromの既定プロパティを解決できませんでした。 詳細については、'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"' をクリックしてください。
                                If .lngFrom = 0 And .lngTo >= 99999 Then
                                Else
                                    mstrSQL_Where = mstrSQL_Where & "  AND  A.TENPO BETWEEN " & .lngFrom & " AND " & .lngTo

                                End If

                            End If
                        Case eKihon.Kyaku             ' 2002.10.20 add
                            mstrSQL_Where = mstrSQL_Where & "  AND  A.KYAKU = Z.ZKYAKU "
                    End Select
                End If
            End With
        Next

    End Sub
    '------------------------------------------------------------------------------------------------------------------------------------------
    ' 処  理  名 : 売掛繰越残高を取得(0.0%のとき繰越)
    ' カテゴリ   : 伝票区分0・"繰越残高"を取得
    ' 構文       : Sub sub売掛の繰越残高を取得(ByVal int取得 as integer)
    ' 返り値     : なし
    ' 機能説明   : 売掛の残高情報（売掛区分=０の部分）をGET
    '            :
    ' 備考       :
    '------------------------------------------------------------------------------------------------------------------------------------------
    ' 作成       : 2002/10/3
    ' 変更       : 2011/11/29 Ver4.0.0.0-100 制御終了 add
    '------------------------------------------------------------------------------------------------------------------------------------------
    Private Sub sub売掛の繰越残高を取得(ByVal int取得 As Integer)
        ' 初期化
        mstrSQL = ""
        mstrSQL_Head = " SELECT "
        mstrSQL_Head = mstrSQL_Head & gParaヒント(eDenpyou.URTZT).strHinto
        mstrSQL_Item = ""
        mstrSQL_From = " FROM  URTZT A "
        ' The KUBN 0 / DKUBN 100 filter added next selects the same kind of rows whose latest date
        ' before lngFrom becomes Z.ZS_DATE in sub売掛_From.
        mstrSQL_Where = " WHERE A.KAISYA = " & gintIni会社 & " AND A.DELDATE = 0 "                 ' 基本部診断

        ' 請求書部分のchk
        mstrSQL_Where = mstrSQL_Where & "  AND A.KUBN = 0 AND  DKUBN = 100 "

        ' 店単位のJOINでok

        mstrSQL_Where = mstrSQL_Where & "  AND A.TENPO  = Z.ZTENPO "
        mstrSQL_Group = ""
        subTable_Chk_Clear()

        ' 基本の設定
        sub売掛_基本()
        sub売掛_From()
        ' sub売掛繰越_アイテム adds at most one column of its own, the Jo DATA1 sum, so the query returns
        ' only that sum beside what sub売掛_基本 placed in the statement.
        sub売掛繰越_アイテム(int取得)

        sub売掛繰越_Where()

        mstrSQL = mstrSQL_Head & mstrSQL_Item & mstrSQL_From & mstrSQL_Where & mstrSQL_Group

    End Sub
    '------------------------------------------------------------------------------------------------------------------------------------------
    ' 処  理  名 : 売掛FROMを作成（店舗マスター＋売上台帳）
    ' カテゴリ   : FROM項目を設定する
    ' 構文       : Sub Call_売掛_From()
    ' 返り値     : なし
    ' 機能説明   : GPara☆保持している設定を基に売掛押し出し処理を行う
    ' 備考       :
    '------------------------------------------------------------------------------------------------------------------------------------------
    ' 作成       : 2004/09/08
    ' 変更       : 2004/12/06 Table項目 N.DATE , N.KYAKU , N.TENPO , X.WKIN へ変更
    ' 　         : 2007/02/23 W2017 前々回支部を追加
    ' 　         ：2011/11/29 Ver4.0.0.0-100 制御終了 add
    '------------------------------------------------------------------------------------------------------------------------------------------
    Private Sub sub売掛_From()
        ' 基本の設定

        mstrSQL_From = mstrSQL_From & " ,(SELECT "
        ' Z exposes three columns. ZKYAKU and ZTENPO come from the customer/shop pairs in X, and
        ' ZS_DATE is the largest NDATE from N for that pair, which is 0 when N has no match.
        mstrSQL_From = mstrSQL_From & "    NVL(X.Wcd ,0 )      AS ZKYAKU "
        mstrSQL_From = mstrSQL_From & "   ,NVL(X.VCD ,0)       AS ZTENPO "
        mstrSQL_From = mstrSQL_From & "   ,MAX(NVL(N.NDATE,0)) AS ZS_DATE "
        mstrSQL_From = mstrSQL_From & "   FROM "
        ' X pairs every W row of the company having kakflg 0 with every TENPO row of the company,
        ' since no condition links W and V. WUOYACD is carried along for the customer filter
        ' further down.
        mstrSQL_From = mstrSQL_From & "       ( SELECT  NVL(W.CD ,0) AS WCD , NVL(V.CD,0) AS VCD , NVL(W.UOYACD,0) AS WUOYACD "
        mstrSQL_From = mstrSQL_From & "           FROM  KMF W , TENPO V "
        mstrSQL_From = mstrSQL_From & "          WHERE W.KAISYA = " & gintIni会社
        mstrSQL_From = mstrSQL_From & "            AND W.kakflg = 0 "
        With gPara基本(eKihon.km客区分)
            ' The KYAKUKUBN filter applies only when its where flag is set. It uses the same
            ' equal, 0-to-99999 and BETWEEN rules as the shop filter.
            If .blnWhereFlag Then
                If .lngFrom = .lngTo Then
                    mstrSQL_From = mstrSQL_From & "  AND  W.KYAKUKUBN = " & .lngFrom
                Else
                    If .lngFrom = 0 And .lngTo >= 99999 Then
                        'add 2019/11/21 --S
                    Else
                        mstrSQL_From = mstrSQL_From & "  AND  W.KYAKUKUBN BETWEEN " & .lngFrom & " AND " & .lngTo
                        'add 2019/11/21 --E
                    End If
                End If
            End If
        End With
        mstrSQL_From = mstrSQL_From & "            AND V.KAISYA = " & gintIni会社

        ' 2007/02/23 前々回課番の設定を追加 Start
        mstrSQL_From = mstrSQL_From & "                                     ) X "
        mstrSQL_From = mstrSQL_From & "      ,( select NVL(M.KYAKU,0) AS NKYAKU ,NVL(M.TENPO,0) AS NTENPO "
        ' N gives, per KYAKU and TENPO, the latest S_DATE among the company's undeleted KUBN 0 /
        ' DKUBN 100 rows dated before the period start.
        mstrSQL_From = mstrSQL_From & "              ,NVL(MAX(M.S_DATE),0) AS NDATE "
        mstrSQL_From = mstrSQL_From & "          FROM URTZT M "
        mstrSQL_From = mstrSQL_From & "         WHERE M.KAISYA = " & gintIni会社.ToString & " AND M.DELDATE = 0 "              ' 2011.11.29 Ver4.0.0.0-100 制御終了 add
        ' The cutoff reads gPara基本(eKihon.Jtuki).lngFrom directly, without checking that slot's
        ' blnWhereFlag, so it must hold a usable value whenever this builder runs.
        mstrSQL_From = mstrSQL_From & "           AND M.S_DATE <" & gPara基本(eKihon.Jtuki).lngFrom
        mstrSQL_From = mstrSQL_From & "           AND M.KUBN = 0 "
        mstrSQL_From = mstrSQL_From & "           AND M.DKUBN = 100 "
        mstrSQL_From = mstrSQL_From & "         GROUP BY M.KYAKU , M.TENPO  ) N "
        ' (+) makes N the optional side of an Oracle outer join, so X pairs with no matching N row
        ' remain, with NDATE null and hence ZS_DATE 0. This is Z's only WHERE keyword, so the shop
        ' and customer terms below start with AND.
        mstrSQL_From = mstrSQL_From & " WHERE X.wCD     = N.Nkyaku(+) "
        mstrSQL_From = mstrSQL_From & "   AND X.VCD     = N.NTENPO(+) "

        ' 2007/02/23 前々回支部の設定を追加　End

        'UPGRADE_WARNING: オブジェクト gPara基本(eKihon.Tennum).blnWhereFlag の既定プロパティを解決できませんでした。 詳細については、'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"' をクリックしてください。
        With gPara基本(eKihon.Tennum)
            'UPGRADE_WARNING: オブジェクト gPara基本(eKihon.Tennum) の既定プロパティを解決できませんでした。 詳細については、'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"' をクリックしてください。
            If .blnWhereFlag Then       ' 2003.05.01 add
                ' The shop filter on X.VCD sits inside Z, so shops outside the range produce no Z
                ' row. Through the A.TENPO = Z.ZTENPO join, the matching A rows drop out as well.
                If .lngFrom = .lngTo Then
                    mstrSQL_From = mstrSQL_From & "  AND  X.VCD = " & .lngFrom
                Else
                    If .lngFrom = 0 And .lngTo >= 99999 Then
                        'add 2019/11/21 --S
                    Else
                        mstrSQL_From = mstrSQL_From & "  AND  X.VCD BETWEEN " & .lngFrom & " AND " & .lngTo
                        'add 2019/11/21 --E
                    End If
                End If
            End If
        End With

        ' 着番号
        With gPara基本(eKihon.Kyaku)
            ' Unlike the other slots, this customer filter is applied without checking
            ' blnWhereFlag. The compared code is WUOYACD when it is non-zero, else WCD: WCD 120
            ' with WUOYACD 100 is tested as 100, and with WUOYACD 0 as 120. From 0 with To at
            ' least 9999999999999 adds nothing, and equal bounds of 0 give = 0.
            If .lngFrom = .lngTo Then
                mstrSQL_From = mstrSQL_From & "  AND DECODE(NVL(X.WUOYACD,0),0,NVL(X.WCD,0),NVL(X.WUOYACD,0)) = " & .lngFrom
            Else
                If .lngFrom = 0 And .lngTo >= 9999999999999 Then
                    'add 2019/11/21 --S
                Else
                    mstrSQL_From = mstrSQL_From & "  AND DECODE(NVL(X.WUOYACD,0),0,NVL(X.WCD,0),NVL(X.WUOYACD,0)) BETWEEN " & .lngFrom & " AND " & .lngTo
                    'add 2019/11/21 --E
                End If
            End If
        End With
        ' Grouping leaves one Z row per customer code and shop code. A join of A on TENPO and
        ' KYAKU therefore meets at most one Z row; KYAKU is tied here, TENPO by each caller.
        mstrSQL_From = mstrSQL_From & " GROUP BY X.WCD , X.VCD "
        mstrSQL_From = mstrSQL_From & "  ) Z "
        ' This is appended to mstrSQL_Where, so the caller must already have written its WHERE
        ' head for this AND to attach.
        mstrSQL_Where = mstrSQL_Where & "  AND  A.KYAKU = Z.ZKYAKU "


    End Sub
    '------------------------------------------------------------------------------------------------------------------------------------------
    ' 処  理  名 : 売掛繰越明細項目を作成　売掛明細金額という列名があっているのかでよく考えなければならない・・・仕入・返品・売出・金額
    ' カテゴリ   : where条件を設定する
    ' 構文       : Sub sub売掛繰越_アイテム(byVal int取得 int)
    ' 返り値     : なし
    ' 機能説明   : GPara画面に保持している設定を基にSQL文のアイテム文を組み上げる
    ' 備考       :
    '------------------------------------------------------------------------------------------------------------------------------------------
    ' 作成       : 2002/10/3
    ' 変更       : 2011/11/29 Ver4.0.0.0-100 制御終了 add
    '------------------------------------------------------------------------------------------------------------------------------------------
    Private Sub sub売掛繰越_アイテム(ByVal int取得 As Integer)

        ' 項目名作成
        Dim str親項目名 As String
        Dim str項目名 As String

        str親項目名 = mstr取得(int取得)

        ' Only the Jo slot is looked at; every other detail flag is ignored, and with Jo off no
        ' column is added. The Jo column is the plain DATA1 sum with no KUBN or DKUBN split,
        ' because the caller already restricts to KUBN 0 / DKUBN 100.
        If gPara明細(eMeisai.Jo).blnGetFlag = True Then       ' 取得フラグあり

            str項目名 = str親項目名 & mstr明細(eMeisai.Jo)

            ' 合計を表示
            mstrSQL_Item = mstrSQL_Item & " ,+SUM(NVL(A.DATA1 ,0 ))　AS " & str項目名
        End If

    End Sub


End Class
