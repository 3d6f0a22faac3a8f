' Builds Oracle SELECT statements for customer totals from URTZT slip rows and leaves the finished
' text in mstrSQL. Each builder resets the shared pieces mstrSQL_Head, _Item, _From, _Where and
' _Group, then helper methods append to them in a fixed order. The last step joins the pieces in
' that order. The first builder outer-joins KMF for customer names. The A and B builders each pick
' one of three KAURKAN joins from global flags. Column lists come from gPara明細 flags and range
' filters from gPara基本 flags. Because all builders write the same module fields, each one must
' finish before another starts, and mstrSQL holds only the last statement built.
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic

Partial Public Class mFrm買掛売掛明細
    Inherits System.Windows.Forms.Form

#Region " 定数の宣言 "

#End Region

#Region " 変数の宣言（モジュール内）"

#End Region

#Region " public変数の宣言 "
#End Region

    ''' <summary>
    ''' Builds mstrSQL from company, DELDATE = 0 and a DKUBN list; int取得 picks the mstr取得 prefix
    ''' used for every column alias. DKUBN 0 is kept only when gblnDkubn0_Get is True, and DKUBN 4
    ''' only when gblnContainDkubn4 is True. With gblnDkubn0_Get False, the item columns that decode
    ''' on DKUBN 0 (cases 2, 4, 5 and 6) sum to 0.
    ''' </summary>
    Private Sub subUR伝票合計を取得(int取得 As Integer)

        '請求書現残の計算時にのみ利用される。

        mstrSQL = ""
        mstrSQL_Head = " SELECT "
        mstrSQL_Head = mstrSQL_Head & gParaヒント(eDenpyou.URTZT).strHinto & "" '得意先
        mstrSQL_Item = "" 'コード類名称/ヒント項目
        mstrSQL_From = " FROM  URTZT A , KMF B "
        mstrSQL_Where = " WHERE A.KAISYA = " & gintIni会社 & " AND A.DELDATE = 0 "
        If gblnDkubn0_Get = False Then
            If gblnContainDkubn4 Then
                mstrSQL_Where += "  AND A.DKUBN IN ( 3,4,30,31,32,33,34,35,36,37,38,39,40 )"
            Else
                mstrSQL_Where += "  AND A.DKUBN IN ( 3,30,31,32,33,34,35,36,37,38,39,40 )"
            End If
        Else
            If gblnContainDkubn4 Then
                mstrSQL_Where += "  AND A.DKUBN IN ( 0,3,4,30,31,32,33,34,35,36,37,38,39,40 )"
            Else
                mstrSQL_Where += "  AND A.DKUBN IN ( 0,3,30,31,32,33,34,35,36,37,38,39,40 )"
            End If
        End If

        ' The (+) marks make KMF B an Oracle outer join, so slips whose Z.ZCD has no KMF row still
        ' count, and the name columns fall back to ' ' through NVL. Z is named here before
        ' subUR合計KAURKAN_ADD appends it to FROM; that works because the pieces are only joined at
        ' the end.
        mstrSQL_Where = mstrSQL_Where & "  AND  " & gintIni会社 & " = B.KAISYA(+)"
        mstrSQL_Where = mstrSQL_Where & "  AND  Z.ZCD" & "    = B.CD(+)"
        mstrSQL_Group = "" 'コード類名称/ヒント項目

        Call subTable_Chk_Clear() '前処理
        Call subUR合計KAURKAN_ADD()

        Call subUR売掛_基本()

        ' The flagged detail columns are appended before these four, so KYAKUNM, KYAKUKANA,
        ' TAXKUBN and TANTO come after them in the select list.
        Call subUR合計_アイテム(int取得)
        mstrSQL_Item = mstrSQL_Item & " , MIN(NVL(B.NM   ,' ')) AS   KYAKUNM "
        mstrSQL_Item = mstrSQL_Item & " , MIN(NVL(B.KANA ,' ')) AS   KYAKUKANA " '得意先日本語カナ
        mstrSQL_Item = mstrSQL_Item & " , MIN(NVL(B.TAXKUBN ,0 )) AS   TAXKUBN "
        ' TANTO is the MAX over the grouped rows, so a group with several staff codes returns the
        ' largest code.
        mstrSQL_Item = mstrSQL_Item & " , MAX(NVL(A.TANTO ,0)) AS   TANTO "
        Call subUR合計_Where()

        mstrSQL = mstrSQL_Head & mstrSQL_Item & mstrSQL_From & mstrSQL_Where & mstrSQL_Group

    End Sub

    ''' <summary>
    ''' Adds the comma-joined KAURKAN subquery Z and ties each slip to Z by customer and TTENPO. It
    ''' then adds the date window that decides which slips belong to the period.
    ''' </summary>
    Private Sub subUR合計KAURKAN_ADD()
        mstrSQL_From = mstrSQL_From & " ,(SELECT Y.CD as ZCD , K.CD as ZKYAKU ,Y.TTENPO as ZTTENPO , MAX(Y.SDATE) as ZSDATE ,MAX(Y.EDATE) as ZEDATE "
        mstrSQL_From = mstrSQL_From & " FROM KAURKAN Y , KMF K "
        mstrSQL_From = mstrSQL_From & " WHERE Y.KAISYA = " & gintIni会社
        mstrSQL_From = mstrSQL_From & "   AND Y.TENPO  = " & gintIni店舗
        mstrSQL_From = mstrSQL_From & "   AND Y.TNMTNO = " & gintIni端末
        ' Matches each KMF customer to its parent code, or to itself when UOYACD is 0 or null. For
        ' example, K.CD 120 with UOYACD 100 and K.CD 100 with UOYACD 0 both join KAURKAN rows with
        ' CD 100.
        mstrSQL_From = mstrSQL_From & "   AND Y.CD = DECODE(NVL(K.UOYACD, 0), 0, NVL(K.CD, 0), NVL(K.UOYACD, 0)) "
        mstrSQL_From = mstrSQL_From & "   AND K.KAISYA = " & gintIni会社
        ' Grouping on Y.CD, K.CD and Y.TTENPO gives one Z row per pair of KAURKAN code and
        ' customer per TTENPO. The latest SDATE and EDATE are taken, so a slip matches at most
        ' once per such row.
        mstrSQL_From = mstrSQL_From & "   GROUP BY Y.CD , K.CD , Y.TTENPO "
        mstrSQL_From = mstrSQL_From & " ) Z"
        mstrSQL_Where = mstrSQL_Where & "  AND  Z.ZKYAKU" & "  = A.KYAKU "
        mstrSQL_Where = mstrSQL_Where & "  AND  Z.ZTTENPO = A.TENPO "

        ' By default a slip counts when ZSDATE <= S_DATE <= ZEDATE. With gblnKAZanGetSDateOut the
        ' start becomes exclusive, so a slip dated exactly ZSDATE drops out.
        If (gblnKAUTKAN_Date_OFF = False) Then
            If (gblnKAZanGetSDateOut = False) Then
                mstrSQL_Where = mstrSQL_Where & "  AND   Z.ZSDATE <= A.S_DATE "
            Else
                mstrSQL_Where = mstrSQL_Where & "  AND  Z.ZSDATE < A.S_DATE "
            End If
            mstrSQL_Where = mstrSQL_Where & " AND Z.ZEDATE >= A.S_DATE "
        Else
            ' With KAURKAN dates off, the Jtuki From and To bounds are both inclusive. With From
            ' 100 and To 130, slips dated 100 and 130 are both counted.
            mstrSQL_Where = mstrSQL_Where & " AND " & gPara基本(eKihon.Jtuki).lngFrom & " <= A.S_DATE " '締日
            mstrSQL_Where = mstrSQL_Where & " AND " & gPara基本(eKihon.Jtuki).lngTo & " >= A.S_DATE " '締日
        End If
    End Sub

    ''' <summary>
    ''' Appends one aliased column per flagged detail index, named mstr取得(int取得) &amp; mstr明細(i).
    ''' Each column starts with " , ", so the hint columns in mstrSQL_Head must already supply the
    ''' first select column.
    ''' </summary>
    Private Sub subUR合計_アイテム(ByVal int取得 As Integer)
        '*****************************************************
        '明細項目を作成する
        '*****************************************************
        Dim i As Integer
        Dim str親項目名 As String
        Dim str項目名 As String

        '取得データを作成
        str親項目名 = mstr取得(int取得)

        ' gPara明細 and mstr明細 are read up to index 42, though the cases end at 40, so flags set on
        ' 41 and 42 add nothing. Each alias is mstr取得(int取得) followed by mstr明細(i), so the names
        ' must stay unique within one query.
        For i = 1 To C_明細
            If gPara明細(i).blnGetFlag = True Then
                str項目名 = str親項目名 & mstr明細(i)

                Select Case i
                    ' Empty branches (1, 12–15, 18, 19, 21–24, 28–34 and 37–40) add no column even
                    ' when their flag is set.
                    Case 1 '-----
                    Case 2 '買掛、返品
                        ' DECODE returns NVL(DATA11, 0) only for DKUBN 0 rows and 0 otherwise, so
                        ' the SUM covers DKUBN 0 rows alone. The leading + is unary and leaves the
                        ' value unchanged.
                        mstrSQL_Item = mstrSQL_Item & " , +SUM(DECODE (A.DKUBN ,0,NVL(A.DATA11 ,0 ),0)) AS " & str項目名
                    Case 3 '仕入
                        If gblnContainDkubn4 Then
                            ' For KUBN 2 rows, DATA1 counts when DKUBN is 3, and also when it is 4
                            ' if gblnContainDkubn4 is set.
                            mstrSQL_Item = mstrSQL_Item & " , +SUM(DECODE (A.KUBN ,2 ,DECODE(A.DKUBN,3,NVL(A.DATA1,0 ),4,NVL(A.DATA1,0 ),0),0)) AS " & str項目名
                        Else
                            mstrSQL_Item = mstrSQL_Item & " , +SUM(DECODE (A.KUBN ,2 ,DECODE(A.DKUBN,3,NVL(A.DATA1,0 ),0),0)) AS " & str項目名
                        End If
                    Case 4 '仕入戻し
                        mstrSQL_Item = mstrSQL_Item & " , +SUM(DECODE (A.DKUBN ,0,NVL(A.DATA10 ,0 ),0)) AS " & str項目名
                    Case 5 '入出庫
                        ' Two SUMs joined by +. For KUBN 1, DKUBN 0 rows with DATA10 totalling 500
                        ' and DATA11 totalling -200, the column is 300.
                        mstrSQL_Item = mstrSQL_Item & " , +SUM(DECODE (A.KUBN ,1 ,DECODE(A.DKUBN,0,NVL(A.DATA10,0 ),0),0)) "
                        mstrSQL_Item = mstrSQL_Item & "   +SUM(DECODE (A.KUBN ,1 ,DECODE(A.DKUBN,0,NVL(A.DATA11,0 ),0),0)) AS " & str項目名
                    Case 6 '相殺
                        mstrSQL_Item = mstrSQL_Item & " , +SUM(DECODE (A.KUBN ,2 ,DECODE(A.DKUBN,0,NVL(A.DATA10,0 ),0),0)) "
                        mstrSQL_Item = mstrSQL_Item & "   +SUM(DECODE (A.KUBN ,2 ,DECODE(A.DKUBN,0,NVL(A.DATA11,0 ),0),0)) AS " & str項目名
                    Case 7 '売上
                        If gblnContainDkubn4 Then
                            mstrSQL_Item = mstrSQL_Item & " , +SUM(DECODE (A.KUBN ,1 ,DECODE(A.DKUBN,3,NVL(A.DATA1,0 ),4,NVL(A.DATA1,0 ),0),0)) AS " & str項目名
                        Else
                            mstrSQL_Item = mstrSQL_Item & " , +SUM(DECODE (A.KUBN ,1 ,DECODE(A.DKUBN,3,NVL(A.DATA1,0 ),0),0)) AS " & str項目名
                        End If
                    Case 8 '売上戻し
                        ' Without gblnIsF0910IS, every KUBN 30 row adds its DATA1. With it, only
                        ' rows whose DKUBN is 30 to 38 add, so DKUBN 39 and 40 rows are left out.
                        If gblnIsF0910IS = False Then
                            mstrSQL_Item = mstrSQL_Item & " , +SUM(DECODE (A.KUBN ,30,NVL(A.DATA1 ,0 ),0)) AS " & str項目名
                        Else
                            mstrSQL_Item = mstrSQL_Item & " , +SUM(DECODE (A.KUBN, 30, CASE WHEN A.DKUBN BETWEEN 30 AND 38 THEN NVL(A.DATA1,0) ELSE 0 END , 0 )) AS " & str項目名
                        End If
                    Case 9 '仮勘定
                        mstrSQL_Item = mstrSQL_Item & " , +SUM(DECODE (A.KUBN ,30 ,DECODE(A.DKUBN,39,NVL(A.DATA1,0 ),0),0)) AS " & str項目名
                    Case 10 '値引
                        ' Rows other than DKUBN 0 feed 0 into the MIN. When a group has such a row
                        ' and all TANTO values are positive, the result is 0.
                        mstrSQL_Item = mstrSQL_Item & " , +MIN(DECODE (A.DKUBN ,0,NVL(A.TANTO ,0 ),0)) AS " & str項目名
                    Case 11 '返品
                        mstrSQL_Item = mstrSQL_Item & " , +MIN(DECODE (A.KUBN ,30,NVL(A.TANTO ,0 ),0)) AS " & str項目名
                    Case 12 '-----
                    Case 13 '-----
                    Case 14 '-----
                    Case 15 '-----
                    Case 16 'ヒント1
                        mstrSQL_Item = mstrSQL_Item & " , MIN(NVL(A.MEMO1  ,' ')) AS " & str項目名
                    Case 17 'ヒント2
                        mstrSQL_Item = mstrSQL_Item & " , MIN(NVL(A.MEMO2  ,' ')) AS " & str項目名
                    Case 18 '-----
                    Case 19 'ヒント3
                    Case 20 'SUMALL
                        ' Sums DATA10 and DATA11 over every row that passed WHERE, whatever its
                        ' KUBN or DKUBN.
                        mstrSQL_Item = mstrSQL_Item & " , +SUM( NVL(A.DATA10, 0)) "
                        mstrSQL_Item = mstrSQL_Item & "   +SUM( NVL(A.DATA11, 0)) AS " & str項目名
                    Case 21 '-----
                    Case 22 '-----
                    Case 23 '-----
                    Case 24 '-----
                    Case 25 '消費税課税
                        mstrSQL_Item = mstrSQL_Item & " , +SUM( NVL(A.DATA7, 0) ) AS " & str項目名
                    Case 26 '非課税
                        mstrSQL_Item = mstrSQL_Item & " , +SUM( NVL(A.DATA8, 0) ) AS " & str項目名
                    Case 27 '消費税
                        mstrSQL_Item = mstrSQL_Item & " , +SUM( NVL(A.DATA9, 0) ) AS " & str項目名
                    Case 28 '-----
                    Case 29 '-----
                    Case 30 '-----
                    Case 31 '-----
                    Case 32 '-----
                    Case 33 '-----
                    Case 34 '-----
                    Case 35 'ヒント4
                        ' This DECODE has no default, so rows other than DKUBN 0 give NULL, which
                        ' MAX ignores. The result is the largest MEMO1 among DKUBN 0 rows, or NULL
                        ' when the group has none.
                        mstrSQL_Item = mstrSQL_Item & " , Max(DECODE (A.DKUBN ,0,NVL(A.MEMO1 ,' ' ))) AS " & str項目名
                    Case 36 'ヒント5
                        mstrSQL_Item = mstrSQL_Item & " , MAX(DECODE (A.DKUBN ,0,NVL(A.MEMO2 ,' ' ))) AS " & str項目名
                    Case 37 '-----
                    Case 38 '-----
                    Case 39 '-----
                    Case 40 '-----
                End Select
            End If
        Next i

    End Sub

    ''' <summary>
    ''' Adds WHERE filters for flagged gPara基本 entries, using lngFrom and lngTo of each. All three
    ''' builders call this last, after their item columns.
    ''' </summary>
    Private Sub subUR合計_Where()
        '*****************************************************
        '基本項目の条件を作成する
        '*****************************************************
        For i As Integer = 1 To C_基本
            With gPara基本(i)

                If .blnWhereFlag = True Then
                    Select Case i
                        ' Only cases 2, 14 and 15 add a filter; 1 and 3–6 add nothing, and the
                        ' other indexes have no Case.
                        Case 1                          '締日
                        Case 2                          '店舗
                            If .lngFrom = .lngTo Then
                                mstrSQL_Where = mstrSQL_Where & "  AND  A.TENPO = " & .lngFrom
                            Else
                                ' From 5 to 5 gives "A.TENPO = 5", and from 1 to 10 gives BETWEEN
                                ' 1 AND 10. From 0 with To at 99999 or more is taken as the full
                                ' range and adds nothing.
                                If .lngFrom = 0 And .lngTo >= 99999 Then
                                    '中止
                                Else
                                    mstrSQL_Where = mstrSQL_Where & "  AND  A.TENPO BETWEEN " & .lngFrom & " AND " & .lngTo
                                End If
                            End If
                        Case 3                          '性格区分
                        Case 4                          '色
                        Case 5                          '素材
                        Case 6                          '分類
                        Case 14                         '部門
                            If .lngFrom = .lngTo Then
                                mstrSQL_Where = mstrSQL_Where & "  AND  A.DATA2 = " & .lngFrom
                            Else
                                ' Same pattern on A.DATA2, but 0 to 99 or more counts as the full
                                ' range.
                                If .lngFrom = 0 And .lngTo >= 99 Then
                                    '中止
                                Else
                                    mstrSQL_Where = mstrSQL_Where & "  AND  A.DATA2 BETWEEN " & .lngFrom & " AND " & .lngTo
                                End If
                            End If
                        Case 15                         'ライン
                            If .lngFrom = .lngTo Then
                                ' A.DATA1 is also the amount many item columns sum, so this filter
                                ' restricts which rows feed those totals.
                                mstrSQL_Where = mstrSQL_Where & "  AND  A.DATA1 = " & .lngFrom
                            Else
                                If .lngFrom = 0 And .lngTo >= 99 Then
                                    '中止
                                Else
                                    mstrSQL_Where = mstrSQL_Where & "  AND  A.DATA1 BETWEEN " & .lngFrom & " AND " & .lngTo
                                End If
                            End If

                    End Select
                End If
            End With
        Next i
    End Sub

#Region "マルチデータ伝票（A）の取得"

    '*****************************************************
    '得意先マルチデータの取得
    '伝票データA伝票データであり抽出条件を満たすもの
    '取得項目後に+がないものは符号反転
    '*****************************************************
    Private Sub subUR伝票合計_Aを取得(ByVal int取得 As Integer)

        '請求書現残の計算時にのみ利用される。

        mstrSQL = ""
        mstrSQL_Head = " SELECT "
        mstrSQL_Head = mstrSQL_Head & gParaヒント(eDenpyou.URTZT).strHinto & "" '得意先
        mstrSQL_Item = "" 'コード類名称/ヒント項目
        mstrSQL_From = " FROM  URTZT A "
        mstrSQL_Where = " WHERE A.KAISYA = " & gintIni会社 & " AND A.DELDATE = 0 "
        ' DKUBN 0 is always kept here, unlike the first builder, and DKUBN 4 only with
        ' gblnContainDkubn4.
        If gblnContainDkubn4 Then
            mstrSQL_Where += "  AND A.DKUBN IN ( 0,3,4,30,31,32,33,34,35,36,37,38,39,40 )"
        Else
            mstrSQL_Where += "  AND A.DKUBN IN ( 0,3,30,31,32,33,34,35,36,37,38,39,40 )"
        End If
        mstrSQL_Group = "" 'コード類名称/ヒント項目

        Call subTable_Chk_Clear() '前処理

        ' Exactly one KAURKAN join is added: A3 when store matching is off, otherwise A2 when
        ' KAURKAN dates are off, else A. Each appends an INNER JOIN, so slips without a matching
        ' KAURKAN row are dropped.
        If gblnKaurkanTenpoOff Then   'KAURKANのTENPO取得しない
            Call subUR合計KAURKAN_ADD_A3()
        Else
            '日付についてKAURKANを見ない
            If gblnKAUTKAN_Date_OFF Then
                Call subUR合計KAURKAN_ADD_A2()
            Else
                Call subUR合計KAURKAN_ADD_A()
            End If 'gblnKAURKAN_Date_OFF
        End If 'gblnKaurkanTenpoOff
        ' This extra INNER JOIN keeps only rows whose slip has a DKUBN 3 line with nonzero DATA1,
        ' or 3 or 4 with gblnContainDkubn4.
        If gblnDkubn3_Dkubn0_Get = True Then
            Call subUR合計_Dkubn3_Only()
        End If
        Call subUR売掛_基本_A()
        Call subUR合計_アイテム_A(int取得)

        Call subUR合計_Where()
        mstrSQL = mstrSQL_Head & mstrSQL_Item & mstrSQL_From & mstrSQL_Where & mstrSQL_Group

    End Sub

#End Region

#Region "マルチデータ伝票（A）KAURKAN追加"

    '*****************************************************
    '得意先数量金額伝票データ（A伝票）をKAURKAN結合部分
    '最終締め日を会社 店舗で検出
    '*****************************************************

    Private Sub subUR合計KAURKAN_ADD_A()
        ' Z gives, per customer and TTENPO, the latest SIMEDATE and EDATE over KAURKAN rows whose
        ' code equals the customer's parent code, or its own code when UOYACD is 0. This is the
        ' same mapping as subUR合計KAURKAN_ADD.
        mstrSQL_From = mstrSQL_From & " INNER JOIN ( "
        mstrSQL_From = mstrSQL_From & " SELECT K.CD as ZKYAKU,　Y.TTENPO as ZTTENPO , MAX(Y.SIMEDATE) as ZSIMEDATE , MAX(Y.EDATE) as ZEDATE "
        mstrSQL_From = mstrSQL_From & " FROM KAURKAN Y , KMF K "
        mstrSQL_From = mstrSQL_From & " WHERE Y.KAISYA = " & gintIni会社
        mstrSQL_From = mstrSQL_From & "   AND Y.TENPO  = " & gintIni店舗
        mstrSQL_From = mstrSQL_From & "   AND Y.TNMTNO = " & gintIni端末
        mstrSQL_From = mstrSQL_From & "   AND Y.CD = DECODE(NVL(K.UOYACD, 0), 0, NVL(K.CD, 0), NVL(K.UOYACD, 0)) "
        mstrSQL_From = mstrSQL_From & "   AND K.KAISYA = " & gintIni会社
        mstrSQL_From = mstrSQL_From & "   GROUP BY K.CD , Y.TTENPO"
        mstrSQL_From = mstrSQL_From & " ) Z"
        mstrSQL_From = mstrSQL_From & "  ON (     Z.ZTTENPO" & "   =  A.TENPO "
        mstrSQL_From = mstrSQL_From & "       AND Z.ZKYAKU" & "    =  A.KYAKU "
        ' The start is exclusive. With ZSIMEDATE 100 and ZEDATE 130, slips dated 101 to 130 count
        ' and a slip dated 100 does not.
        mstrSQL_From = mstrSQL_From & "       AND Z.ZSIMEDATE <  A.S_DATE "
        mstrSQL_From = mstrSQL_From & "       AND Z.ZEDATE" & "    >= A.S_DATE ) "
    End Sub

    Private Sub subUR合計KAURKAN_ADD_A2()
        mstrSQL_From = mstrSQL_From & " INNER JOIN ( "
        ' Y.CD is compared with A.KYAKU directly, without the UOYACD mapping used by
        ' subUR合計KAURKAN_ADD_A. DISTINCT keeps one Z row per code, so a customer's several
        ' KAURKAN rows do not repeat its slips.
        mstrSQL_From = mstrSQL_From & " SELECT DISTINCT Y.CD as ZKYAKU "
        mstrSQL_From = mstrSQL_From & " FROM KAURKAN Y "
        mstrSQL_From = mstrSQL_From & " WHERE Y.KAISYA = " & gintIni会社
        mstrSQL_From = mstrSQL_From & "   AND Y.TENPO  = " & gintIni店舗
        mstrSQL_From = mstrSQL_From & "   AND Y.TNMTNO = " & gintIni端末
        mstrSQL_From = mstrSQL_From & " ) Z"
        mstrSQL_From = mstrSQL_From & "  ON ( Z.ZKYAKU" & "    =  A.KYAKU ) "
        ' The window is half-open, after From up to To. With From 100 and To 130, slips dated 101
        ' to 130 count, where subUR合計KAURKAN_ADD would also count 100.
        mstrSQL_Where = mstrSQL_Where & " AND A.S_DATE > " & gPara基本(eKihon.Jtuki).lngFrom '締日
        mstrSQL_Where = mstrSQL_Where & " AND A.S_DATE <=" & gPara基本(eKihon.Jtuki).lngTo '締日
    End Sub

    ''' <summary>
    ''' Z is neither grouped nor matched on TTENPO, so a slip joins once per KAURKAN row whose
    ''' SIMEDATE &lt; S_DATE &lt;= EDATE window covers it.
    ''' </summary>
    Private Sub subUR合計KAURKAN_ADD_A3()
        '店舗をみない場合
        mstrSQL_From = mstrSQL_From & " INNER JOIN ( "
        mstrSQL_From = mstrSQL_From & " SELECT Y.CD as ZKYAKU , Y.SIMEDATE as ZSIMEDATE , Y.EDATE as ZEDATE"
        mstrSQL_From = mstrSQL_From & " FROM KAURKAN Y "
        mstrSQL_From = mstrSQL_From & " WHERE Y.KAISYA = " & gintIni会社
        mstrSQL_From = mstrSQL_From & "   AND Y.TENPO  = " & gintIni店舗
        mstrSQL_From = mstrSQL_From & "   AND Y.TNMTNO = " & gintIni端末
        mstrSQL_From = mstrSQL_From & " ) Z"
        mstrSQL_From = mstrSQL_From & "  ON ( Z.ZKYAKU" & " =  A.KYAKU AND Z.ZSIMEDATE" & " < A.S_DATE AND Z.ZEDATE" & " >= A.S_DATE ) "

    End Sub
#End Region

#Region "マルチデータ伝票（A）特殊"

    ''' <summary>
    ''' F lists the slip keys S_DATE, TENPO, REGNO, KYAKU and DENP of qualifying lines. The join
    ''' keeps every A row on such a slip, including lines of other DKUBN codes. Each qualifying line
    ''' gives its own F row, so A rows join once per qualifying line of their slip.
    ''' </summary>
    Private Sub subUR合計_Dkubn3_Only()
        mstrSQL_From = mstrSQL_From & " INNER JOIN ( "
        mstrSQL_From = mstrSQL_From & " SELECT E.S_DATE as S_DATE ,E.TENPO as TENPO , E.REGNO as REGNO ,E.KYAKU as KYAKU ,E.DENP as DENP "
        mstrSQL_From = mstrSQL_From & "   FROM URTZT E  "
        mstrSQL_From = mstrSQL_From & " WHERE E.KAISYA = " & gintIni会社
        If gblnContainDkubn4 Then
            ' DATA1 <> 0 leaves out slips whose qualifying line has a zero or null amount.
            mstrSQL_From = mstrSQL_From & "   AND ( E.DKUBN IN (3,4) AND E.DATA1 <> 0 ) "
        Else
            mstrSQL_From = mstrSQL_From & "   AND ( E.DKUBN = 3 AND E.DATA1 <> 0 ) "
        End If
        mstrSQL_From = mstrSQL_From & "   AND E.DELDATE = 0 ) F"
        mstrSQL_From = mstrSQL_From & "  ON (     F.S_DATE" & " =  A.S_DATE "
        mstrSQL_From = mstrSQL_From & "       AND F.TENPO" & "  =  A.TENPO "
        mstrSQL_From = mstrSQL_From & "       AND F.REGNO" & "  =  A.REGNO "
        mstrSQL_From = mstrSQL_From & "       AND F.KYAKU" & "  =  A.KYAKU "
        mstrSQL_From = mstrSQL_From & "       AND F.DENP" & "   =  A.DENP  ) "
    End Sub

#End Region

#Region "アイテム作成A"

    ''' <summary>
    ''' Same alias scheme as subUR合計_アイテム, but each index maps to a different DKUBN or DATA column.
    ''' All branches use Coalesce, which Oracle treats like NVL here.
    ''' </summary>
    Private Sub subUR合計_アイテム_A(ByVal int取得 As Integer)
        '*****************************************************
        '明細項目を作成する
        '*****************************************************
        Dim i As Integer
        Dim str親項目名 As String
        Dim str項目名 As String

        '取得データを作成
        str親項目名 = mstr取得(int取得)

        For i = 1 To C_明細
            If gPara明細(i).blnGetFlag = True Then
                str項目名 = str親項目名 & mstr明細(i)

                Select Case i
                    Case 1 '消費税課税 
                        ' Cases 1 to 5 sum DATA7 to DATA11 over DKUBN 0 rows only. Other rows give
                        ' 0 through the DECODE default.
                        mstrSQL_Item = mstrSQL_Item & " , +SUM(DECODE (A.DKUBN ,0,Coalesce(A.DATA7 ,0 ),0)) AS " & str項目名
                    Case 2 '非課税 
                        mstrSQL_Item = mstrSQL_Item & " , +SUM(DECODE (A.DKUBN ,0,Coalesce(A.DATA8 ,0 ),0)) AS " & str項目名
                    Case 3 '消費税
                        mstrSQL_Item = mstrSQL_Item & " , +SUM(DECODE (A.DKUBN ,0,Coalesce(A.DATA9 ,0 ),0)) AS " & str項目名
                    Case 4 '仕入戻し
                        mstrSQL_Item = mstrSQL_Item & " , +SUM(DECODE (A.DKUBN ,0,Coalesce(A.DATA10 ,0 ),0)) AS " & str項目名
                    Case 5 '買掛
                        mstrSQL_Item = mstrSQL_Item & " , +SUM(DECODE (A.DKUBN ,0,Coalesce(A.DATA11 ,0 ),0)) AS " & str項目名
                    Case 6 '売上
                        If gblnContainDkubn4 Then
                            ' DATA1 counts for DKUBN 3, and also for DKUBN 4 when
                            ' gblnContainDkubn4 is set.
                            mstrSQL_Item = mstrSQL_Item & " , +SUM(DECODE (A.DKUBN ,3,Coalesce(A.DATA1 ,0 ),4,Coalesce(A.DATA1 ,0 ),0)) AS " & str項目名
                        Else
                            mstrSQL_Item = mstrSQL_Item & " , +SUM(DECODE (A.DKUBN ,3,Coalesce(A.DATA1 ,0 ),0)) AS " & str項目名
                        End If
                    Case 7 '売上戻し
                    Case 8 'INSTEED SIGHT
                        ' Case 8 keys on KUBN 30, not DKUBN, so it covers all DKUBN values of KUBN
                        ' 30 rows. The DKUBN 30 to 40 columns below split those rows by code.
                        mstrSQL_Item = mstrSQL_Item & " , +SUM(DECODE (A.KUBN ,30,Coalesce(A.DATA1 ,0 ),0)) AS " & str項目名
                    Case 9 '仮勘定
                        ' Cases 9 to 15 map to DKUBN 30 to 36, and cases 18 to 21 map to DKUBN 37
                        ' to 40, each summing DATA1.
                        mstrSQL_Item = mstrSQL_Item & " , +SUM(DECODE (A.DKUBN ,30,Coalesce(A.DATA1 ,0 ),0)) AS " & str項目名
                    Case 10 '売掛仮勘定
                        mstrSQL_Item = mstrSQL_Item & " , +SUM(DECODE (A.DKUBN ,31,Coalesce(A.DATA1 ,0 ),0)) AS " & str項目名
                    Case 11 '売上値引
                        mstrSQL_Item = mstrSQL_Item & " , +SUM(DECODE (A.DKUBN ,32,Coalesce(A.DATA1 ,0 ),0)) AS " & str項目名
                    Case 12 '手数料  
                        mstrSQL_Item = mstrSQL_Item & " , +SUM(DECODE (A.DKUBN ,33,Coalesce(A.DATA1 ,0 ),0)) AS " & str項目名
                    Case 13 '割戻し  
                        mstrSQL_Item = mstrSQL_Item & " , +SUM(DECODE (A.DKUBN ,34,Coalesce(A.DATA1 ,0 ),0)) AS " & str項目名
                    Case 14 '儀店割戻し 
                        mstrSQL_Item = mstrSQL_Item & " , +SUM(DECODE (A.DKUBN ,35,Coalesce(A.DATA1 ,0 ),0)) AS " & str項目名
                    Case 15 '一般経費
                        mstrSQL_Item = mstrSQL_Item & " , +SUM(DECODE (A.DKUBN ,36,Coalesce(A.DATA1 ,0 ),0)) AS " & str項目名
                    Case 16 'INSTEED SIGHT
                    Case 17 '(-------)
                    Case 18 '仮払金
                        mstrSQL_Item = mstrSQL_Item & " , +SUM(DECODE (A.DKUBN ,37,Coalesce(A.DATA1 ,0 ),0)) AS " & str項目名
                    Case 19 '仮受金
                        mstrSQL_Item = mstrSQL_Item & " , +SUM(DECODE (A.DKUBN ,38,Coalesce(A.DATA1 ,0 ),0)) AS " & str項目名
                    Case 20 '入金
                        mstrSQL_Item = mstrSQL_Item & " , +SUM(DECODE (A.DKUBN ,39,Coalesce(A.DATA1 ,0 ),0)) AS " & str項目名
                    Case 21 '貸方
                        mstrSQL_Item = mstrSQL_Item & " , +SUM(DECODE (A.DKUBN ,40,Coalesce(A.DATA1 ,0 ),0)) AS " & str項目名
                    ' Flags on 7, 16, 17 and 22 to 40 add no column.
                    Case 22 '
                    Case 23 '
                    Case 24 '
                    Case 25 '
                    Case 26 '
                    Case 27 '
                    Case 28 '
                    Case 29 '
                    Case 30 '
                    Case 31 '
                    Case 32 '
                    Case 33 '
                    Case 34 '
                    Case 35 '
                    Case 36 '
                    Case 37 '
                    Case 38 '
                    Case 39 '
                    Case 40 '
                End Select
            End If
        Next i
    End Sub
#End Region


#Region "マルチデータ伝票（B）の取得"
    ''' <summary>
    ''' Selects only KUBN 0 / DKUBN 100 rows, then adds the same kind of KAURKAN join choice as the
    ''' A builder, but matches on a single date instead of a window.
    ''' </summary>
    Private Sub subUR伝票合計_Bを取得(ByVal int取得 As Integer)
        '買掛の取得

        mstrSQL = ""
        mstrSQL_Head = " SELECT "
        mstrSQL_Head = mstrSQL_Head & gParaヒント(eDenpyou.URTZT).strHinto '得意先
        mstrSQL_Item = "" 'コード類名称/ヒント項目
        mstrSQL_From = " FROM  URTZT A "
        mstrSQL_Where = " WHERE A.KAISYA = " & gintIni会社 & " AND A.DELDATE = 0 "

        mstrSQL_Where = mstrSQL_Where & "  AND A.KUBN = 0 and A.DKUBN = 100 "

        mstrSQL_Group = "" 'コード類名称/ヒント項目

        Call subTable_Chk_Clear() '前処理

        ' The choice order matches the A builder: B3 when store matching is off, otherwise B2 when
        ' KAURKAN dates are off, else B.
        If gblnKaurkanTenpoOff Then   'KAURKANのTENPO取得しない
            Call subUR合計KAURKAN_ADD_B3()
        Else
            If gblnKAUTKAN_Date_OFF Then
                Call subUR合計KAURKAN_ADD_B2()
            Else
                Call subUR合計KAURKAN_ADD_B()
            End If 'gblnKAURKAN_Date_OFF
        End If 'gblnKaurkanTenpoOff
        Call subUR売掛_基本_A()
        Call subUR合計_アイテム_B(int取得)
        Call subUR合計_Where()
        mstrSQL = mstrSQL_Head & mstrSQL_Item & mstrSQL_From & mstrSQL_Where & mstrSQL_Group

    End Sub

#End Region

#Region "マルチデータ伝票（B）KAURKAN追加"
    ''' <summary>
    ''' Keeps DKUBN 100 rows whose S_DATE equals a KAURKAN EDATE for the same customer and TTENPO. Z
    ''' is not grouped, so each matching KAURKAN row joins the slip again.
    ''' </summary>
    Private Sub subUR合計KAURKAN_ADD_B()
        mstrSQL_From = mstrSQL_From & " INNER JOIN ( "
        mstrSQL_From = mstrSQL_From & " SELECT Y.CD as ZKYAKU ,Y.TTENPO as ZTTENPO , Y.EDATE as ZEDATE FROM KAURKAN Y  "
        mstrSQL_From = mstrSQL_From & " WHERE Y.KAISYA = " & gintIni会社
        mstrSQL_From = mstrSQL_From & "   AND Y.TENPO  = " & gintIni店舗
        mstrSQL_From = mstrSQL_From & "   AND Y.TNMTNO = " & gintIni端末 & " ) Z"
        mstrSQL_From = mstrSQL_From & "  ON (     Z.ZTTENPO = A.TENPO "
        mstrSQL_From = mstrSQL_From & "       AND Z.ZKYAKU" & "  = A.KYAKU "
        mstrSQL_From = mstrSQL_From & "       AND Z.ZEDATE" & "  = A.S_DATE ) "
    End Sub
    ''' <summary>
    ''' DISTINCT keeps one Z row per code, so each slip joins at most once. Only slips dated exactly
    ''' Jtuki.lngFrom count; lngTo is not used.
    ''' </summary>
    Private Sub subUR合計KAURKAN_ADD_B2()
        '日付についてKAURKANを見ない
        '締日が特定の日付と一致する時
        mstrSQL_From = mstrSQL_From & " INNER JOIN ( "
        mstrSQL_From = mstrSQL_From & " SELECT DISTINCT Y.CD as ZKYAKU FROM KAURKAN Y  "
        mstrSQL_From = mstrSQL_From & " WHERE Y.KAISYA = " & gintIni会社
        mstrSQL_From = mstrSQL_From & "   AND Y.TENPO  = " & gintIni店舗
        mstrSQL_From = mstrSQL_From & "   AND Y.TNMTNO = " & gintIni端末 & " ) Z"
        mstrSQL_From = mstrSQL_From & "  ON ( Z.ZKYAKU" & "  = A.KYAKU ) "
        mstrSQL_Where = mstrSQL_Where & " AND A.S_DATE" & "= " & gPara基本(eKihon.Jtuki).lngFrom '締日
    End Sub
    ''' <summary>
    ''' Matches on customer and EDATE = S_DATE without TTENPO, so slips from any store of that
    ''' customer qualify.
    ''' </summary>
    Private Sub subUR合計KAURKAN_ADD_B3()
        mstrSQL_From = mstrSQL_From & " INNER JOIN ( "
        mstrSQL_From = mstrSQL_From & " SELECT Y.CD as ZKYAKU, Y.EDATE as ZEDATE FROM KAURKAN Y  "
        mstrSQL_From = mstrSQL_From & " WHERE Y.KAISYA = " & gintIni会社
        mstrSQL_From = mstrSQL_From & "   AND Y.TENPO  = " & gintIni店舗
        mstrSQL_From = mstrSQL_From & "   AND Y.TNMTNO = " & gintIni端末 & " ) Z"
        mstrSQL_From = mstrSQL_From & "  ON ( Z.ZKYAKU" & "  = A.KYAKU AND Z.ZEDATE" & "  = A.S_DATE ) "
    End Sub

#End Region

#Region "アイテム作成B"

    ''' <summary>
    ''' Only indexes 1 to 5 add columns, summing DATA1 to DATA5 in that order. Flags above 5 have no
    ''' Case and add nothing.
    ''' </summary>
    Private Sub subUR合計_アイテム_B(ByVal int取得 As Integer)
        '*****************************************************
        '明細項目を作成する
        '*****************************************************
        Dim i As Integer
        Dim str親項目名 As String
        Dim str項目名 As String

        '取得データを作成
        str親項目名 = mstr取得(int取得)

        For i = 1 To C_明細
            If gPara明細(i).blnGetFlag = True Then
                str項目名 = str親項目名 & mstr明細(i)

                Select Case i
                    Case 1 '消費税課税 
                        ' No DECODE is needed here, since subUR伝票合計_Bを取得 already limits rows to
                        ' DKUBN 100.
                        mstrSQL_Item = mstrSQL_Item & " , +SUM(Coalesce(A.DATA1 ,0 )) AS " & str項目名
                    Case 2 '非課税 
                        mstrSQL_Item = mstrSQL_Item & " , +SUM(Coalesce(A.DATA2 ,0 )) AS " & str項目名
                    Case 3 '消費税
                        mstrSQL_Item = mstrSQL_Item & " , +SUM(Coalesce(A.DATA3 ,0 )) AS " & str項目名
                    Case 4 '仕入戻し
                        mstrSQL_Item = mstrSQL_Item & " , +SUM(Coalesce(A.DATA4 ,0 )) AS " & str項目名
                    Case 5 '仕入戻し
                        mstrSQL_Item = mstrSQL_Item & " , +SUM(Coalesce(A.DATA5 ,0 )) AS " & str項目名
                End Select
            End If
        Next i
    End Sub
#End Region

End Class
