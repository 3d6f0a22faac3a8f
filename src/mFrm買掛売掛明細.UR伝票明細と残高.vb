' Builds the SQL text for the receivables side of this form as three kinds of query: tax-column
' totals from URTZT, slip line details from URTZM (or JUTZT), and a balance query from URTZT with
' customer names from KMF. Each builder resets the shared fragments mstrSQL_Head, _Item, _From,
' _Where and _Group, writes the base tables and join keys, and calls subTable_Chk_Clear. It then
' appends a KAURKAN derived table Z that limits rows to customers, stores and date windows for the
' current company, store and terminal, and calls helpers that add columns and conditions. Only
' then are the fragments joined into mstrSQL, so helpers must run after the base Where is set,
' because they append " AND ..." text to it. Column aliases are the prefix mstr取得(int取得) followed
' by mstr明細(i), for each item index whose gPara明細 flag is set.
Partial Public Class mFrm買掛売掛明細
    Inherits System.Windows.Forms.Form

    ' 売掛伝票金額を取得するかを切替えるフラグ

    Private Sub subUR伝票合計_消費税を取得(ByVal int取得 As Integer)
        ' mstrSQL is emptied first and only reassigned once every fragment has been built, at the
        ' end of the method.
        mstrSQL = "" '全エリアクリア

        '作成するSQL文の基本的な部分を決定する。
        mstrSQL_Head = " SELECT "
        ' The hint text for URTZT is placed straight after SELECT, so it comes before every column
        ' that is appended later.
        mstrSQL_Head = mstrSQL_Head & gParaヒント(eDenpyou.URTZT).strHinto
        mstrSQL_Item = ""
        ' URTZT is joined to itself: A supplies the DATA3 to DATA7 amounts that are summed, and B
        ' must be a row of the same slip with the DKUBN chosen below.
        mstrSQL_From = " FROM  URTZT A ,URTZT B　"
        mstrSQL_Where = " WHERE A.KAISYA = " & gintIni会社 & " AND A.DELDATE = 0 "
        ' Only A rows with DKUBN 101 are summed; the B side of the self-join uses a different
        ' DKUBN set.
        mstrSQL_Where = mstrSQL_Where & "  AND A.DKUBN  = 101"

        ' The seven equalities pair A and B on the full slip key. If one A row matches several B
        ' rows, it repeats once per match. For example, DATA3 = 1000 with matching B rows of DKUBN
        ' 3 and 4 adds 2000 to the sum.
        mstrSQL_Where = mstrSQL_Where & "  AND A.KAISYA = B.KAISYA "
        mstrSQL_Where = mstrSQL_Where & "  AND A.S_DATE = B.S_DATE "
        mstrSQL_Where = mstrSQL_Where & "  AND A.TENPO  = B.TENPO "
        mstrSQL_Where = mstrSQL_Where & "  AND A.REGNO  = B.REGNO "
        mstrSQL_Where = mstrSQL_Where & "  AND A.KUBN   = B.KUBN "
        mstrSQL_Where = mstrSQL_Where & "  AND A.KYAKU  = B.KYAKU "
        mstrSQL_Where = mstrSQL_Where & "  AND A.DENP   = B.DENP "
        ' The same gblnContainDkubn4 switch is used in every builder here, so totals, details and
        ' balances all accept the same header DKUBN values.
        If gblnContainDkubn4 Then
            mstrSQL_Where = mstrSQL_Where & "  AND B.DKUBN IN (3, 4)"
        Else
            mstrSQL_Where = mstrSQL_Where & "  AND 3        = B.DKUBN "
        End If
        mstrSQL_Group = ""

        ' テーブルリンク用ﾌﾗｸﾞのクリア
        subTable_Chk_Clear()
        ' 合計項目のFrom,　Whereを設定する。
        subUR合計KAURKAN_ADD()
        ' 合計項目のFrom,　Whereを設定する。
        subUR売掛_基本()
        ' 合計項目のItemを設定する。
        subUR合計_消費税(int取得)
        ' 売掛部分のWhereを設定する。
        subUR合計_Where()

        ' SQL文を完成する。
        mstrSQL = mstrSQL_Head _
            & mstrSQL_Item _
            & mstrSQL_From _
            & mstrSQL_Where _
            & mstrSQL_Group
    End Sub

    'Source添付)伝票明細、伝票、残高で合計を作成する処理を統合（補助科目ごと）(20150902-_start)
    Private Sub subUR合計_消費税(ByVal int取得 As Integer)
        ' The prefix is read once and shared by every alias this method builds, so all total
        ' columns from one call carry the same prefix.
        Dim str親項目名 As String
        Dim i As Integer

        'UPGRADE_WARNING: 配列 mstr取得 の下限が 0 から 1 に変わりました。 詳細については、'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm をクリックしてください。
        str親項目名 = mstr取得(int取得)

        ' Each flagged index from 1 to C_明細 is visited, but only indexes 3 to 7 emit a column.
        ' Other flagged indexes fall through the Select and add nothing.
        For i = 1 To C_明細
            'UPGRADE_WARNING: 配列 gPara明細 の下限が 0 から 1 に変わりました。 詳細については、'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm をクリックしてください。
            If gPara明細(i).blnGetFlag = True Then
                ' ① 明細項目名を編集し、
                Dim str項目名 As String
                'UPGRADE_WARNING: 配列 mstr明細 の下限が 0 から 1 に変わりました。 詳細については、'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm をクリックしてください。
                str項目名 = str親項目名 & mstr明細(i)

                ' ② 作成するSQL文を決定する。
                Select Case i
                    ' Index i reads column A.DATAi. Coalesce maps nulls to 0 before SUM, so a
                    ' group whose values are all null gives 0 rather than NULL. The leading + does
                    ' not change the value.
                    Case 3  '税抜集計
                        mstrSQL_Item = mstrSQL_Item & " , +SUM(Coalesce(A.DATA3 ,0 )) AS " & str項目名
                    Case 4  '消費税集計
                        mstrSQL_Item = mstrSQL_Item & " , +SUM(Coalesce(A.DATA4 ,0 )) AS " & str項目名
                    Case 5  '免税集計
                        mstrSQL_Item = mstrSQL_Item & " , +SUM(Coalesce(A.DATA5 ,0 )) AS " & str項目名
                    Case 6  '非課税集計
                        mstrSQL_Item = mstrSQL_Item & " , +SUM(Coalesce(A.DATA6 ,0 )) AS " & str項目名
                    Case 7  '返品税集計
                        mstrSQL_Item = mstrSQL_Item & " , +SUM(Coalesce(A.DATA7 ,0 )) AS " & str項目名
                End Select
            End If
        Next i
        'Source添付)伝票明細、伝票、残高で合計を作成する処理を統合（補助科目ごと）(20150902-_end)
    End Sub

    ''' <summary>
    ''' Detail query: URTZM lines (A) must belong to a URTZT header (B) of the accepted DKUBN.
    ''' Product (C) and department (D) names are outer-joined, so a missing master row keeps the
    ''' line.
    ''' </summary>
    Private Sub subUR伝票明細を取得(ByVal int取得 As Integer)
        mstrSQL = "" '全エリアクリア

        '作成するSQL文の基本的な部分を決定する。
        mstrSQL_Head = " SELECT "
        ' The hint comes from the URTZM entry because A here is the detail table.
        mstrSQL_Head = mstrSQL_Head & gParaヒント(eDenpyou.URTZM).strHinto
        mstrSQL_Item = ""

        '"URTZT" と結合するテーブル名を指定する

        mstrSQL_From = " FROM  URTZM A , URTZT B , SYOHN C , BUMON D "
        'キー１項目を抽出する WHERE 句を作成する。

        '会社
        mstrSQL_Where = " WHERE A.KAISYA = " & gintIni会社 & " AND A.DELDATE = 0 "
        ' 13/05/12 売残・売掛集計 Start 
        mstrSQL_Where = mstrSQL_Where & "  AND A.KUBN IN ( 1 , 2 )"
        ' Only KUBN 1 and 2 survive this filter. subUR売掛_明細 relies on that when it splits URKEIS
        ' and URKEI into two columns by KUBN.
        mstrSQL_Where = mstrSQL_Where & "  AND A.MKUBN IN ( 0 , 1 )"
        ' 13/05/12 売残・売掛集計 End 
        mstrSQL_Where = mstrSQL_Where & "  AND A.KAISYA = B.KAISYA "
        mstrSQL_Where = mstrSQL_Where & "  AND A.S_DATE = B.S_DATE "
        mstrSQL_Where = mstrSQL_Where & "  AND A.TENPO  = B.TENPO "
        mstrSQL_Where = mstrSQL_Where & "  AND A.REGNO  = B.REGNO "
        mstrSQL_Where = mstrSQL_Where & "  AND A.KUBN   = B.KUBN "
        mstrSQL_Where = mstrSQL_Where & "  AND A.KYAKU  = B.KYAKU "
        mstrSQL_Where = mstrSQL_Where & "  AND A.DENP   = B.DENP "
        ' Same header DKUBN choice as the totals builder, so detail lines match the slips that the
        ' totals count.
        If gblnContainDkubn4 Then
            mstrSQL_Where = mstrSQL_Where & "  AND B.DKUBN IN (3, 4)"
        Else
            mstrSQL_Where = mstrSQL_Where & "  AND 3        = B.DKUBN "
        End If

        '商品
        mstrSQL_Where = mstrSQL_Where & "  AND  " & gintIni会社 & " = C.KAISYA(+)"
        ' When gintSyohnTenpoLock is 1, product rows are looked up under store 0 for every line.
        ' Otherwise the line's own store is used. The Oracle (+) keeps lines that have no product
        ' row.
        If gintSyohnTenpoLock = 1 Then
            mstrSQL_Where = mstrSQL_Where & "  AND  0 = C.TENPO(+)"
        Else
            mstrSQL_Where = mstrSQL_Where & "  AND  A.TENPO    = C.TENPO(+)"
        End If
        mstrSQL_Where = mstrSQL_Where & "  AND  A.JAN    = C.CD(+)"
        '部門
        mstrSQL_Where = mstrSQL_Where & "  AND  " & gintIni会社 & " = D.KAISYA(+)"
        ' Department is also outer-joined, and a missing name becomes ' ' through the NVL in the
        ' BUMONNM column.
        mstrSQL_Where = mstrSQL_Where & "  AND  A.BUMON  = D.CD(+)"
        mstrSQL_Group = ""

        ' テーブルリンク用ﾌﾗｸﾞのクリア
        subTable_Chk_Clear()

        ' KAURKANの結合キーの設定
        subUR明細KAURKAN_ADD() ' 00/05/23 UR

        ' 明細項目のFrom,　Whereを設定する。
        subUR売掛_基本()

        ' 明細項目のItemを設定する。
        subUR売掛_明細(int取得)

        '商品名称を別カラムに出力する
        mstrSQL_Item = mstrSQL_Item & " , NVL(C.NM   ,' ')  AS   SYOHNNM "

        '部門名称を別カラムに出力する
        mstrSQL_Item = mstrSQL_Item & " , NVL(D.NM   ,' ')  AS   BUMONNM "

        sub売掛_Where()

        ' SQL文を完成する。
        mstrSQL = mstrSQL_Head _
            & mstrSQL_Item _
            & mstrSQL_From _
            & mstrSQL_Where

    End Sub

    ''' <summary>
    ''' Adds derived table Z with one row per parent code, customer and store, carrying the largest
    ''' SDATE and EDATE. Z is in the comma FROM list, so the Where conditions below act as an inner
    ''' join.
    ''' </summary>
    Private Sub subUR明細KAURKAN_ADD()

        mstrSQL_From = mstrSQL_From & " ,(SELECT Y.CD as ZCD , K.CD as ZKYAKU ,Y.TTENPO as ZTTENPO , MAX(Y.SDATE) as ZSDATE ,MAX(Y.EDATE) as ZEDATE "
        mstrSQL_From = mstrSQL_From & " FROM KAURKAN Y , KMF K "
        mstrSQL_From = mstrSQL_From & " WHERE Y.KAISYA = " & gintIni会社
        ' KAURKAN rows are limited to the current company, store and terminal settings, so each
        ' terminal sees only its own rows.
        mstrSQL_From = mstrSQL_From & "   AND Y.TENPO  = " & gintIni店舗
        mstrSQL_From = mstrSQL_From & "   AND Y.TNMTNO = " & gintIni端末
        ' Each KMF customer is tied to the KAURKAN code of its parent. With UOYACD = 0, customer
        ' 500 matches Y.CD 500. With UOYACD = 500, customer 501 also matches Y.CD 500.
        mstrSQL_From = mstrSQL_From & "   AND Y.CD = DECODE(NVL(K.UOYACD, 0), 0, NVL(K.CD, 0), NVL(K.UOYACD, 0)) "
        'Source添付) キーに取引先コードを追加し、補助科目単位で集計する (20150916)
        mstrSQL_From = mstrSQL_From & "   AND K.KAISYA = " & gintIni会社
        ' Grouping by Y.CD, K.CD and Y.TTENPO reduces the rows for one customer and store to a
        ' single max start and max end.
        mstrSQL_From = mstrSQL_From & "   GROUP BY Y.CD , K.CD , Y.TTENPO "
        mstrSQL_From = mstrSQL_From & " ) Z"

        ' A line whose customer and store have no Z row is dropped from the detail result.
        mstrSQL_Where = mstrSQL_Where & "  AND  Z.ZKYAKU  = A.KYAKU "
        mstrSQL_Where = mstrSQL_Where & "  AND  Z.ZTTENPO = A.TENPO "

        ' With date checking on, the line date must fall in Z's window. If ZSDATE equals S_DATE,
        ' the line is kept when gblnKAZanGetSDateOut is False (<=) and dropped when it is True
        ' (<).
        If gblnKAUTKAN_Date_OFF = False Then  '           期間外取引処理を行う:２．処理を行う
            If gblnKAZanGetSDateOut = False Then
                mstrSQL_Where = mstrSQL_Where & "  AND   Z.ZSDATE <= A.S_DATE "
            Else
                mstrSQL_Where = mstrSQL_Where & "  AND  Z.ZSDATE < A.S_DATE "
            End If
            mstrSQL_Where = mstrSQL_Where & " AND Z.ZEDATE >= A.S_DATE "
        Else                                    '期間外処理を行わない:１．処理を行わない
            ' With date checking off, Z still filters by customer and store, but the date range
            ' becomes the fixed Jtuki bounds, inclusive at both ends and written into the text as
            ' literals.
            mstrSQL_Where = mstrSQL_Where & " AND " & gPara基本(eKihon.Jtuki).lngFrom & " <= A.S_DATE "
            mstrSQL_Where = mstrSQL_Where & " AND " & gPara基本(eKihon.Jtuki).lngTo & " >= A.S_DATE "
        End If

    End Sub

    ''' <summary>
    ''' Adds one detail column per flagged index. Indexes with no branch below, or with an empty
    ''' branch, add no column.
    ''' </summary>
    Private Sub subUR売掛_明細(ByVal int取得 As Integer)
        Dim str親項目名 As String
        Dim i As Integer

        'UPGRADE_WARNING: 配列 mstr取得 の下限が 0 から 1 に変わりました。 詳細については、'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm をクリックしてください。
        str親項目名 = mstr取得(int取得)

        For i = 1 To C_明細
            'UPGRADE_WARNING: 配列 gPara明細 の下限が 0 から 1 に変わりました。 詳細については、'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm をクリックしてください。
            If gPara明細(i).blnGetFlag = True Then
                ' ① 明細項目名を編集し、
                Dim str項目名 As String
                'UPGRADE_WARNING: 配列 mstr明細 の下限が 0 から 1 に変わりました。 詳細については、'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm をクリックしてください。
                str項目名 = str親項目名 & mstr明細(i)

                ' ② 作成するSQL文を決定する。
                Select Case i
                    ' Indexes 35, 36, 1 and 25 have empty branches, so they emit nothing, the same
                    ' as an index not listed.
                    Case 35 '標準価格
                    Case 36 '標準価格
                    Case 1  'mstr明細(1) = "売上日"
                    Case 3  'mstr明細(3) = "売上額"
                        ' For KUBN 2 this column gets URKEIS and for KUBN 1 it gets 0; index 7
                        ' does the reverse. A line with KUBN 2 and URKEIS 500 gives 500 here and 0
                        ' in the index 7 column.
                        mstrSQL_Item = mstrSQL_Item & " ,DECODE (A.KUBN ,2 ,NVL(A.URKEIS ,0 ),0) AS " & str項目名
                    Case 7  'mstr明細(7) = "売上額(税込)"
                        mstrSQL_Item = mstrSQL_Item & " ,DECODE (A.KUBN ,1 ,NVL(A.URKEIS ,0 ),0) AS " & str項目名
                    Case 9 'mstr明細(9) = "点数"
                        mstrSQL_Item = mstrSQL_Item & " ,NVL(A.KOSU  ,0 ) AS " & str項目名
                    Case 10 'mstr明細(10) = "行数"
                        mstrSQL_Item = mstrSQL_Item & " ,NVL(A.GYO  ,0 ) AS " & str項目名
                    Case 11 'mstr明細(11) = "部門"
                        mstrSQL_Item = mstrSQL_Item & " ,NVL(A.BUMON ,0 ) AS " & str項目名
                    Case 12 'mstr明細(12) = "商品"
                        ' From here on some columns drop AS. Oracle accepts an alias written
                        ' directly after the expression, so the column name is the same.
                        mstrSQL_Item = mstrSQL_Item & " ,NVL(A.JAN ,0 ) " & str項目名
                    Case 18 'mstr明細(18) = "消費税額"
                        mstrSQL_Item = mstrSQL_Item & " ,NVL(A.URKINS ,0 ) " & str項目名
                    Case 21 'mstr明細(21) = "課税区分"
                        mstrSQL_Item = mstrSQL_Item & " ,NVL(A.TAXKUBN ,0 ) " & str項目名
                    Case 22 'mstr明細(22) = "伝票金額"
                        mstrSQL_Item = mstrSQL_Item & " ,NVL(A.URKIN ,0 ) " & str項目名
                    Case 23 'mstr明細(23) = "売上額(税抜)"
                        mstrSQL_Item = mstrSQL_Item & " ,DECODE (A.KUBN ,2 ,NVL(A.URKEI ,0 ),0) AS " & str項目名
                    Case 24 'mstr明細(24) = "売上額(税込)"
                        mstrSQL_Item = mstrSQL_Item & " ,DECODE (A.KUBN ,1 ,NVL(A.URKEI ,0 ),0) AS " & str項目名
                    Case 25  'mstr明細(25) = "--"
                    Case 26  'mstr明細(26) = "番号"
                        mstrSQL_Item = mstrSQL_Item & " ,NVL(A.TAXNO ,0 ) " & str項目名
                    Case 29  'mstr明細(29) = "売上金額"
                        ' With gblnGetUkin False, no column with this alias exists in the result
                        ' at all, rather than a column holding 0.
                        If gblnGetUkin = True Then
                            mstrSQL_Item = mstrSQL_Item & " ,NVL(A.UKIN ,0 ) " & str項目名
                        End If
                    Case 30 'mstr明細(30) = "売上金額(消費税)"
                        If gblnGetUkin = True Then
                            mstrSQL_Item = mstrSQL_Item & " ,NVL(A.UKINS ,0 ) " & str項目名
                        End If
                    Case 31 'mstr明細(31) = "値引金額"
                        mstrSQL_Item = mstrSQL_Item & " ,NVL(A.NEBK ,0 ) " & str項目名
                    Case 32  'mstr明細(32) = "値引金額(消費税)"
                        mstrSQL_Item = mstrSQL_Item & " ,NVL(A.NEBKS ,0 ) " & str項目名
                    Case 33  'mstr明細(33) = "ポイント利用額"
                        mstrSQL_Item = mstrSQL_Item & " ,NVL(A.DATEPAIED ,0 ) " & str項目名
                    Case 34 'mstr明細(34) = "ポイント"
                        mstrSQL_Item = mstrSQL_Item & " ,NVL(A.APPLYPOINT ,0 ) " & str項目名
                End Select
            End If
        Next i

    End Sub

    ''' <summary>
    ''' Of all the gPara基本 entries, only index 2 (store) adds a condition, and only when its Where
    ''' flag is set.
    ''' </summary>
    Private Sub subUR明細_Where()
        Dim i As Integer
        For i = 1 To C_基本
            'UPGRADE_WARNING: 配列 gPara基本 の下限が 0 から 1 に変わりました。 詳細については、'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm をクリックしてください。
            With gPara基本(i)
                If .blnWhereFlag = True Then
                    ' ② 作成するSQL文を決定する。
                    Select Case i
                        Case 5
                        Case 6
                        Case 1 'mstr基本(1) = "伝票日付"
                        Case 2 'mstr基本(2) = "店舗"
                            ' From = To = 5 gives "A.TENPO = 5". From 0 with To 99999 or more adds
                            ' nothing. From 3 and To 7 gives BETWEEN 3 AND 7. From = To = 0 takes
                            ' the first branch.
                            If .lngFrom = .lngTo Then
                                mstrSQL_Where = mstrSQL_Where & "  AND  A.TENPO = " & .lngFrom
                            ElseIf (.lngFrom = 0 And .lngTo >= 99999) Then
                                '(全店検索)
                            Else
                                mstrSQL_Where = mstrSQL_Where & "  AND  A.TENPO BETWEEN " & .lngFrom & " AND " & .lngTo
                            End If
                        Case 3 'mstr基本(3) = "計上先本支店"
                        Case 4 'mstr基本(4) = "私用区分"
                    End Select
                End If
            End With
        Next i
    End Sub


    ''' <summary>
    ''' Detail query written with ANSI joins. gblnUseJUTZT switches the line source to JUTZT, which
    ''' reaches the URTZM line as C. Otherwise URTZM is A and C is the product master.
    ''' </summary>
    Private Sub subUR伝票明細_Aを取得(ByVal int取得 As Integer)

        mstrSQL = "" '全エリアクリア

        '作成するSQL文の基本的な部分を決定する。
        mstrSQL_Head = " SELECT "
        ' The URTZM hint is used even when A is JUTZT.
        mstrSQL_Head = mstrSQL_Head & gParaヒント(eDenpyou.URTZM).strHinto
        'WHERE句'作成

        '会社
        mstrSQL_Where = " WHERE A.KAISYA = " & gintIni会社 & " AND A.DELDATE = 0 "
        ' The Where text is started before any From helper runs, because subUR明細KAURKAN_ADD_A2
        ' appends its date range to it.
        If gblnUseJUTZT = True Then
            ' JUTZT lines use KUBN 11 and 12. subUR明細_URTZT_ADD_A subtracts 10 so they meet URTZT
            ' headers with KUBN 1 and 2.
            mstrSQL_Where = mstrSQL_Where & "  AND A.KUBN IN ( 11 , 12 )"
        Else
            mstrSQL_Where = mstrSQL_Where & "  AND A.KUBN IN ( 1 , 2 )"
            mstrSQL_Where = mstrSQL_Where & "  AND A.MKUBN IN ( 0 , 1 )"
        End If

        '"URTZT" と結合するテーブル名を指定する

        mstrSQL_Item = ""
        '課コードの取得を追加（JUTZT）
        If gblnUseJUTZT = True Then
            ' In JUTZT mode the first column is NIBSEQ1, aliased with the prefix plus "_NIBSEQ1".
            ' With prefix "X" the alias is X_NIBSEQ1.
            mstrSQL_Item = mstrSQL_Item & " ,NVL(A.NIBSEQ1  ,0 ) AS " & mstr取得(int取得) & "_NIBSEQ1"
            mstrSQL_From = " FROM  JUTZT A "
            '計上先本支店は売掛集計の元データのURTZMで設定されている。
            mstrSQL_From = mstrSQL_From & " LEFT JOIN URTZM C ON A.KAISYA=C.KAISYA AND A.S_DATE=C.S_DATE AND A.TENPO=C.TENPO AND A.REGNO=C.REGNO AND A.DENP=C.DENP AND A.GYO=C.GYO AND A.BGYO=C.BGYO AND C.MKUBN IN (0, 1) "
        Else
            mstrSQL_From = " FROM  URTZM A "
        End If
        ' The URTZT join is appended after A and C are in place, because its ON clause refers to
        ' A.
        subUR明細_URTZT_ADD_A()

        'UR()商品マスタ参照を商品名称ではなく、スーパータグに置き換える対応 2005/10/05
        If gblnUseJUTZT = True Then
            ' Alias C is URTZM in JUTZT mode and SYOHN otherwise. The department join here and the
            ' C columns read in subUR売掛_明細_A depend on that.
            mstrSQL_From = mstrSQL_From & " LEFT JOIN BUMON D ON  C.KAISYA = D.KAISYA  AND C.BUMON = D.CD "
        Else
            ' Same store-0 versus line-store choice for product lookup as in subUR伝票明細を取得.
            If gintSyohnTenpoLock = 1 Then
                mstrSQL_From = mstrSQL_From & " LEFT JOIN SYOHN C ON  A.KAISYA = C.KAISYA  AND 0 = C.TENPO AND A.JAN = C.CD "
            Else
                mstrSQL_From = mstrSQL_From & " LEFT JOIN SYOHN C ON  A.KAISYA = C.KAISYA  AND A.TENPO = C.TENPO AND A.JAN = C.CD "
            End If
        End If

        mstrSQL_Group = ""

        ' テーブルリンク用ﾌﾗｸﾞのクリア
        subTable_Chk_Clear()

        ' KAURKANの結合キーの設定
        If gblnKaurkanTenpoOff = True Then
            '00/06/03 追加ブロック追加 
            subUR明細KAURKAN_ADD_A3()
        ElseIf gblnKAUTKAN_Date_OFF = True Then '00/05/23 UR
            ' Only one Z variant is added. gblnKaurkanTenpoOff wins over gblnKAUTKAN_Date_OFF, and
            ' the grouped variant is used only when both are off.
            subUR明細KAURKAN_ADD_A2() '00/05/23 UR
        Else
            subUR明細KAURKAN_ADD_A() '00/05/23 UR
        End If

        ' 明細項目のFrom,　Whereを設定する。
        subUR売掛_基本_A()


        ' Item columns are appended after NIBSEQ1, so in JUTZT mode NIBSEQ1 is always the first
        ' column.
        subUR売掛_明細_A(int取得)

        ' 売掛部分のWhereを設定する。
        sub売掛_Where()

        ' SQL文を完成する。
        mstrSQL = mstrSQL_Head _
            & mstrSQL_Item _
            & mstrSQL_From _
            & mstrSQL_Where

    End Sub

    ''' <summary>
    ''' INNER JOIN, so a line with no URTZT header of the accepted DKUBN on the same slip key is
    ''' dropped.
    ''' </summary>
    Private Sub subUR明細_URTZT_ADD_A()

        mstrSQL_From = mstrSQL_From & " INNER JOIN URTZT B ON ( "

        mstrSQL_From = mstrSQL_From & "      A.KAISYA = B.KAISYA "
        mstrSQL_From = mstrSQL_From & "  AND A.S_DATE = B.S_DATE "
        mstrSQL_From = mstrSQL_From & "  AND A.TENPO  = B.TENPO "
        mstrSQL_From = mstrSQL_From & "  AND A.REGNO  = B.REGNO "
        If gblnUseJUTZT = True Then
            ' A JUTZT line with KUBN 12 meets the header with KUBN 2.
            mstrSQL_From = mstrSQL_From & "  AND A.KUBN - 10 = B.KUBN "
        Else
            mstrSQL_From = mstrSQL_From & "  AND A.KUBN   = B.KUBN "
        End If
        mstrSQL_From = mstrSQL_From & "  AND A.KYAKU  = B.KYAKU "
        mstrSQL_From = mstrSQL_From & "  AND A.DENP   = B.DENP "
        If gblnContainDkubn4 Then
            ' Both branches close the ON parenthesis opened above, so the DKUBN condition must
            ' stay the last one written.
            mstrSQL_From = mstrSQL_From & "  AND B.DKUBN IN (3,4) ) "
        Else
            mstrSQL_From = mstrSQL_From & "  AND 3        = B.DKUBN ) "
        End If
    End Sub

    ''' <summary>
    ''' Z has one row per customer and store, with the largest SIMEDATE and EDATE. A line is kept
    ''' only when SIMEDATE &lt; S_DATE &lt;= EDATE, so a line dated exactly on ZSIMEDATE is
    ''' excluded.
    ''' </summary>
    Private Sub subUR明細KAURKAN_ADD_A()

        mstrSQL_From = mstrSQL_From & " INNER JOIN ( "
        mstrSQL_From = mstrSQL_From & " SELECT K.CD as ZKYAKU,　Y.TTENPO as ZTTENPO , MAX(Y.SIMEDATE) as ZSIMEDATE , MAX(Y.EDATE) as ZEDATE "
        mstrSQL_From = mstrSQL_From & " FROM KAURKAN Y , KMF K "
        mstrSQL_From = mstrSQL_From & " WHERE Y.KAISYA = " & gintIni会社
        mstrSQL_From = mstrSQL_From & "   AND Y.TENPO  = " & gintIni店舗
        mstrSQL_From = mstrSQL_From & "   AND Y.TNMTNO = " & gintIni端末
        ' The same parent-code rule as in subUR明細KAURKAN_ADD decides which KMF customers belong to
        ' each KAURKAN code.
        mstrSQL_From = mstrSQL_From & "   AND Y.CD = DECODE(NVL(K.UOYACD, 0), 0, NVL(K.CD, 0), NVL(K.UOYACD, 0)) "
        'UR()補助科目を取引先毎の集計に変更 2006/01/25_start
        mstrSQL_From = mstrSQL_From & "   AND K.KAISYA = " & gintIni会社
        ' Unlike subUR明細KAURKAN_ADD, Y.CD is not a group key, so windows under different parent
        ' codes for one customer and store are merged by MAX.
        mstrSQL_From = mstrSQL_From & "   GROUP BY  K.CD , Y.TTENPO"
        'UR()補助科目を取引先毎の集計に変更 2006/01/25_end
        mstrSQL_From = mstrSQL_From & " ) Z"

        mstrSQL_From = mstrSQL_From & "  ON (     Z.ZTTENPO   =  A.TENPO "
        mstrSQL_From = mstrSQL_From & "       AND Z.ZKYAKU    =  A.KYAKU "
        'UR()補助科目を取引先毎の集計に変更 2006/01/25_start
        mstrSQL_From = mstrSQL_From & "       AND Z.ZSIMEDATE <  A.S_DATE "
        'UR()補助科目を取引先毎の集計に変更 2006/01/25_end
        mstrSQL_From = mstrSQL_From & "       AND Z.ZEDATE    >= A.S_DATE ) "

    End Sub

    ''' <summary>
    ''' Z matches on customer only and has no GROUP BY. A customer with k KAURKAN rows for this
    ''' terminal repeats each line k times. The date range comes from Jtuki instead.
    ''' </summary>
    Private Sub subUR明細KAURKAN_ADD_A2()

        mstrSQL_From = mstrSQL_From & " INNER JOIN ( "
        mstrSQL_From = mstrSQL_From & " SELECT Y.CD as ZKYAKU "
        mstrSQL_From = mstrSQL_From & " FROM KAURKAN Y "
        mstrSQL_From = mstrSQL_From & " WHERE Y.KAISYA = " & gintIni会社
        mstrSQL_From = mstrSQL_From & "   AND Y.TENPO  = " & gintIni店舗
        mstrSQL_From = mstrSQL_From & "   AND Y.TNMTNO = " & gintIni端末
        mstrSQL_From = mstrSQL_From & " ) Z"
        mstrSQL_From = mstrSQL_From & "  ON ( Z.ZKYAKU    =  A.KYAKU ) " '00/10/13 UR クリック時取得可へ
        ' Lower bound is exclusive and upper bound inclusive. With From 100 and To 200, S_DATE 100
        ' is dropped and 200 is kept.
        mstrSQL_Where = mstrSQL_Where & " AND A.S_DATE > " & gPara基本(eKihon.Jtuki).lngFrom
        mstrSQL_Where = mstrSQL_Where & " AND A.S_DATE <=" & gPara基本(eKihon.Jtuki).lngTo

    End Sub

    ' 00/06/03 追加ブロック追加　　　スタート 
    Private Sub subUR明細KAURKAN_ADD_A3()

        ' Each KAURKAN row keeps its own SIMEDATE and EDATE, with no store match and no grouping.
        ' A line appears once for each window it falls in.
        mstrSQL_From = mstrSQL_From & " INNER JOIN ( "
        mstrSQL_From = mstrSQL_From & " SELECT Y.CD as ZKYAKU, Y.SIMEDATE as ZSIMEDATE, Y.EDATE as ZEDATE "

        mstrSQL_From = mstrSQL_From & " FROM KAURKAN Y "
        mstrSQL_From = mstrSQL_From & " WHERE Y.KAISYA = " & gintIni会社
        mstrSQL_From = mstrSQL_From & "   AND Y.TENPO  = " & gintIni店舗
        mstrSQL_From = mstrSQL_From & "   AND Y.TNMTNO = " & gintIni端末

        mstrSQL_From = mstrSQL_From & " ) Z"
        mstrSQL_From = mstrSQL_From & "  ON ( Z.ZKYAKU    =  A.KYAKU AND Z.ZSIMEDATE < A.S_DATE AND Z.ZEDATE >= A.S_DATE ) " '00/06/03 追加

    End Sub
    ' 00/06/03 追加ブロック追加　　　エンド

    Private Sub subUR売掛_明細_A(ByVal int取得 As Integer)
        ' For each flagged index, JUTZT mode reads amount columns from C (the URTZM line) and
        ' otherwise from A. Index 10 reads A.GYO in both modes, and indexes 34 and 36 to 38 read C
        ' in both modes.
        Dim str親項目名 As String
        Dim i As Integer

        'UPGRADE_WARNING: 配列 mstr取得 の下限が 0 から 1 に変わりました。 詳細については、'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm をクリックしてください。
        str親項目名 = mstr取得(int取得)

        For i = 1 To C_明細
            'UPGRADE_WARNING: 配列 gPara明細 の下限が 0 から 1 に変わりました。 詳細については、'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm をクリックしてください。
            If gPara明細(i).blnGetFlag = True Then
                ' ① 明細項目名を編集し、
                Dim str項目名 As String
                'UPGRADE_WARNING: 配列 mstr明細 の下限が 0 から 1 に変わりました。 詳細については、'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm をクリックしてください。
                str項目名 = str親項目名 & mstr明細(i)

                ' ② 作成するSQL文を決定する。
                Select Case i
                    Case 3
                        If gblnUseJUTZT = True Then
                            mstrSQL_Item = mstrSQL_Item & " ,NVL(C.UKIN  ,0 ) AS " & str項目名
                        Else
                            mstrSQL_Item = mstrSQL_Item & " ,NVL(A.UKIN  ,0 ) AS " & str項目名
                        End If
                    Case 4
                        If gblnUseJUTZT = True Then
                            mstrSQL_Item = mstrSQL_Item & " ,NVL(C.UKINS  ,0 ) AS " & str項目名
                        Else
                            mstrSQL_Item = mstrSQL_Item & " ,NVL(A.UKINS  ,0 ) AS " & str項目名
                        End If
                    Case 5
                        If gblnUseJUTZT = True Then
                            mstrSQL_Item = mstrSQL_Item & " ,NVL(C.URKIN  ,0 ) AS " & str項目名
                        Else
                            mstrSQL_Item = mstrSQL_Item & " ,NVL(A.URKIN  ,0 ) AS " & str項目名
                        End If
                    Case 6
                        If gblnUseJUTZT = True Then
                            mstrSQL_Item = mstrSQL_Item & " ,NVL(C.URKINs  ,0 ) AS " & str項目名
                        Else
                            mstrSQL_Item = mstrSQL_Item & " ,NVL(A.URKINs  ,0 ) AS " & str項目名
                        End If
                    Case 7
                        If gblnUseJUTZT = True Then
                            mstrSQL_Item = mstrSQL_Item & " ,NVL(C.URKEI  ,0 ) AS " & str項目名
                        Else
                            mstrSQL_Item = mstrSQL_Item & " ,NVL(A.URKEI  ,0 ) AS " & str項目名
                        End If
                    Case 8
                        If gblnUseJUTZT = True Then
                            mstrSQL_Item = mstrSQL_Item & " ,NVL(C.URKEIS ,0 ) AS " & str項目名
                        Else
                            mstrSQL_Item = mstrSQL_Item & " ,NVL(A.URKEIS ,0 ) AS " & str項目名
                        End If
                    Case 9 'mstr明細(9) = "点数"
                        If gblnUseJUTZT = True Then
                            mstrSQL_Item = mstrSQL_Item & " ,NVL(C.KOSU  ,0 ) AS " & str項目名
                        Else
                            mstrSQL_Item = mstrSQL_Item & " ,NVL(A.KOSU  ,0 ) AS " & str項目名
                        End If
                    Case 10
                        If gblnUseJUTZT = True Then
                            mstrSQL_Item = mstrSQL_Item & " ,NVL(A.GYO  ,0 ) AS " & str項目名
                        Else
                            mstrSQL_Item = mstrSQL_Item & " ,NVL(A.GYO  ,0 ) AS " & str項目名
                        End If
                    Case 11 'mstr明細(11) = "部門"
                        If gblnUseJUTZT = True Then
                            mstrSQL_Item = mstrSQL_Item & " ,NVL(C.BUMON ,0 ) AS " & str項目名
                        Else
                            mstrSQL_Item = mstrSQL_Item & " ,NVL(A.BUMON ,0 ) AS " & str項目名
                        End If

                    Case 12 'mstr明細(12) = "商品"
                        If gblnUseJUTZT = True Then
                            mstrSQL_Item = mstrSQL_Item & " ,NVL(C.JAN ,0 ) " & str項目名
                        Else
                            mstrSQL_Item = mstrSQL_Item & " ,NVL(A.JAN ,0 ) " & str項目名
                        End If
                    Case 34 'mstr明細(34) = "単価"
                        If gblnUseJUTZT = True Then
                            mstrSQL_Item = mstrSQL_Item & " ,NVL(C.TEIKA   ,0 ) " & str項目名
                        Else
                            mstrSQL_Item = mstrSQL_Item & " ,NVL(C.TEIKA   ,0 ) " & str項目名
                        End If
                    Case 35 'mstr明細(35) = "商品名"
                        If gblnUseJUTZT = True Then
                            ' In JUTZT mode the name depends on A.MKUBN: 9 gives MEMO1, 1 gives
                            ' SNM, and any other value gives the department name from D.
                            mstrSQL_Item = mstrSQL_Item & " ,CASE WHEN A.MKUBN = 9 THEN NVL(A.MEMO1, ' ') WHEN A.MKUBN = 1 THEN NVL(A.SNM, ' ') ELSE NVL(D.NM, ' ') END " & str項目名
                        Else
                            mstrSQL_Item = mstrSQL_Item & " ,NVL(C.NM      ,' ') " & str項目名
                        End If

                    Case 36 'mstr明細(36) = "品番"
                        If gblnUseJUTZT = True Then
                            mstrSQL_Item = mstrSQL_Item & " ,NVL(C.HINBAN   ,' ') " & str項目名
                        Else
                            mstrSQL_Item = mstrSQL_Item & " ,NVL(C.HINBAN   ,' ') " & str項目名
                        End If
                    Case 37 'mstr明細(37) = "色"
                        If gblnUseJUTZT = True Then
                            mstrSQL_Item = mstrSQL_Item & " ,NVL(C.COLOR   ,' ') " & str項目名
                        Else
                            mstrSQL_Item = mstrSQL_Item & " ,NVL(C.COLOR   ,' ') " & str項目名
                        End If
                    Case 38 'mstr明細(38) = "サイズ"
                        If gblnUseJUTZT = True Then
                            mstrSQL_Item = mstrSQL_Item & " ,NVL(C.SSIZE   ,' ') " & str項目名
                        Else
                            mstrSQL_Item = mstrSQL_Item & " ,NVL(C.SSIZE   ,' ') " & str項目名
                        End If
                End Select
            End If
        Next i

    End Sub

    ''' <summary>
    ''' Balance query: URTZT headers for the accepted DKUBN list, with customer name and kana from
    ''' KMF picked by MIN.
    ''' </summary>
    Private Sub subUR売掛残高を取得(ByVal int取得 As Integer)
        mstrSQL = "" '全エリアクリア

        '作成するSQL文の基本的な部分を決定する。
        mstrSQL_Head = " SELECT "
        mstrSQL_Head = mstrSQL_Head & gParaヒント(eDenpyou.URTZT).strHinto
        mstrSQL_Item = ""
        mstrSQL_From = " FROM  URTZT A , KMF B "
        mstrSQL_Where = " WHERE A.KAISYA = " & gintIni会社 & " AND A.DELDATE = 0 "
        ' The DKUBN list always contains 3 and 30 to 40. gblnDkubn0_Get adds 0 and
        ' gblnContainDkubn4 adds 4; with both set the list begins 0,3,4.
        If gblnDkubn0_Get = False Then
            If gblnContainDkubn4 Then
                mstrSQL_Where = mstrSQL_Where & "  AND A.DKUBN IN ( 3,4,30,31,32,33,34,35,36,37,38,39,40 )"
            Else
                mstrSQL_Where = mstrSQL_Where & "  AND A.DKUBN IN ( 3,30,31,32,33,34,35,36,37,38,39,40 )"
            End If
        Else
            If gblnContainDkubn4 Then
                mstrSQL_Where = mstrSQL_Where & "  AND A.DKUBN IN ( 0,3,4,30,31,32,33,34,35,36,37,38,39,40 )"
            Else
                mstrSQL_Where = mstrSQL_Where & "  AND A.DKUBN IN ( 0,3,30,31,32,33,34,35,36,37,38,39,40 )"
            End If
        End If

        '計上先補助科目部門コード
        mstrSQL_Where = mstrSQL_Where & "  AND  " & gintIni会社 & " = B.KAISYA(+)"
        ' KMF is joined on Z.ZCD, which is the KAURKAN code, so the name and kana shown are those
        ' of the code Z grouped under, not of A.KYAKU. Z itself is added by subUR残高KAURKAN_ADD.
        mstrSQL_Where = mstrSQL_Where & "  AND  Z.ZCD    = B.CD(+)"
        mstrSQL_Group = ""

        ' テーブルリンク用ﾌﾗｸﾞのクリア
        subTable_Chk_Clear()

        ' KAURKANの結合キーの設定
        subUR残高KAURKAN_ADD() ' 00/06/05 UR

        ' 売掛残高が対象とする区分を条件に追加
        subUR売掛_基本()

        ' 残高項目のItemを設定する。
        subUR売掛残高_アイテム(int取得)

        ' 取引先名称、取引先カナを最終カラムに追加
        mstrSQL_Item = mstrSQL_Item & " , MIN(NVL(B.NM   ,' ')) AS   KYAKUNM "

        ' ｶﾅ補助科目名称の追加 00/05/25 UR
        mstrSQL_Item = mstrSQL_Item & " , MIN(NVL(B.KANA ,' ')) AS   KYAKUKANA "

        ' 残高項目のWhereを設定する。
        subUR売掛残高_Where()

        ' SQL文を完成する。
        mstrSQL = mstrSQL_Head _
            & mstrSQL_Item _
            & mstrSQL_From _
            & mstrSQL_Where _
            & mstrSQL_Group
    End Sub

    ''' <summary>
    ''' Z keeps the largest SIMEDATE and SDATE per code, customer and store. Balances then take
    ''' headers after SIMEDATE and before SDATE, instead of the SDATE-to-EDATE window used for
    ''' details.
    ''' </summary>
    Private Sub subUR残高KAURKAN_ADD()

        'UR()補助科目を取引先毎の集計に変更 2006/01/25_start
        mstrSQL_From = mstrSQL_From & " ,(SELECT Y.CD as ZCD , K.CD as ZKYAKU ,Y.TTENPO as ZTTENPO , MAX(Y.SIMEDATE) as ZSIMEDATE , MAX(Y.SDATE) as ZSDATE　"
        'UR()補助科目を取引先毎の集計に変更 2006/01/25_end
        mstrSQL_From = mstrSQL_From & " FROM KAURKAN Y , KMF K "
        mstrSQL_From = mstrSQL_From & " WHERE Y.KAISYA = " & gintIni会社
        mstrSQL_From = mstrSQL_From & "   AND Y.TENPO  = " & gintIni店舗
        ' Same company, store and terminal limits as the other Z builders.
        mstrSQL_From = mstrSQL_From & "   AND Y.TNMTNO = " & gintIni端末
        'UR()補助科目を取引先毎の集計に変更 2006/01/25_start
        mstrSQL_From = mstrSQL_From & "   AND Y.CD = DECODE(NVL(K.UOYACD, 0), 0, NVL(K.CD, 0), NVL(K.UOYACD, 0)) "
        mstrSQL_From = mstrSQL_From & "   AND K.KAISYA = " & gintIni会社
        ' Grouping matches subUR明細KAURKAN_ADD, so each header meets at most one Z row per parent
        ' code for its customer and store.
        mstrSQL_From = mstrSQL_From & "   GROUP BY Y.CD , K.CD , Y.TTENPO "
        'UR()補助科目を取引先毎の集計に変更 2006/01/25_end
        mstrSQL_From = mstrSQL_From & " ) Z"

        mstrSQL_Where = mstrSQL_Where & "  AND  Z.ZKYAKU  = A.KYAKU "
        mstrSQL_Where = mstrSQL_Where & "  AND  Z.ZTTENPO = A.TENPO "

        ' The lower bound is always exclusive. If ZSDATE equals S_DATE, the header is kept only
        ' when gblnKAZanGetEDateIN is True.
        If gblnKAUTKAN_Date_OFF = False Then    'As_is 有効期限を見る場合
            mstrSQL_Where = mstrSQL_Where & "  AND  Z.ZSIMEDATE < A.S_DATE "
            If gblnKAZanGetEDateIN = False Then
                mstrSQL_Where = mstrSQL_Where & "  AND  Z.ZSDATE    > A.S_DATE "
            Else
                mstrSQL_Where = mstrSQL_Where & "  AND  Z.ZSDATE    >= A.S_DATE "
            End If
        Else
            '期間外処理を行わない
            mstrSQL_Where = mstrSQL_Where & " AND " & gPara基本(eKihon.Jtuki).lngFrom & " < A.S_DATE "
            ' With date checking off, the Jtuki bounds apply instead: the lower bound is
            ' exclusive, and the upper bound is exclusive or inclusive under the same
            ' gblnKAZanGetEDateIN flag.
            If gblnKAZanGetEDateIN = False Then
                mstrSQL_Where = mstrSQL_Where & " AND " & gPara基本(eKihon.Jtuki).lngTo & " > A.S_DATE "
            Else
                mstrSQL_Where = mstrSQL_Where & " AND " & gPara基本(eKihon.Jtuki).lngTo & " >= A.S_DATE "
            End If
        End If

    End Sub

End Class
