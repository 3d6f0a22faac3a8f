' Builds Oracle SELECT statements as text in the form's shared fields mstrSQL_Head, mstrSQL_Item,
' mstrSQL_From, mstrSQL_Where and mstrSQL_Group, then joins them into mstrSQL. The payables entry
' routines seed the head with a hint, the FROM clause (SITZT for slip totals, SITZM for slip
' lines) and the fixed WHERE filters. They then reset the group text and call the column, item and
' condition builders in a fixed order. Which columns and conditions appear depends on the shared
' settings arrays gPara基本 and gPara明細 and on global switches. Filter values are concatenated
' straight into the SQL text.
Option Strict Off
Option Explicit On
Partial Public Class mFrm買掛売掛明細
	Inherits System.Windows.Forms.Form


    '売上 繰越基本　WHERE分...で条件部分から合計部分に入力
    Private Sub sub売掛_基本()
        ' Appends one SELECT column and one GROUP BY column per entry of mintGroup, so
        ' mstrSQL_Head must already hold the SELECT and hint text. mstrSQL_Group must be cleared
        ' by the caller, because this only appends.
        Dim i As Integer
        Dim i基本 As Integer

        ' Example: mintGroup = {2, 4} with mintGROUP_Max = 1 gives a head ending in TENPO , KYAKU
        ' and the text " GROUP BY   A.TENPO  ,  A.KYAKU ".
        For i = 0 To mintGROUP_Max
            i基本 = mintGroup(i)
            ' The first column emitted carries no comma because it follows SELECT and the hint
            ' directly, even when an earlier group code emitted nothing.
            If i = 0 Then

                ' The keyword is written once, on the first pass, whatever code sits at position
                ' 0.
                mstrSQL_Group = mstrSQL_Group & " GROUP BY  "
            Else
                ' No separator is written for codes 3 and 7, which emit no column, or for codes
                ' above C_ヒント, which match no case below. Separators are also skipped while
                ' nothing has followed GROUP BY yet. In every skipped case the jump lands on the
                ' Select Case, not past it.
                If i基本 = 3 Or i基本 = 7 Or i基本 > C_ヒント Or mstrSQL_Group.EndsWith(" GROUP BY  ") Then GoTo NEXT_i
                mstrSQL_Head = mstrSQL_Head & " , "
                mstrSQL_Group = mstrSQL_Group & " , "
            End If
NEXT_i:

            ' The SELECT side wraps each column in NVL(...,0) while GROUP BY uses the raw column,
            ' so a NULL group key is reported as 0.
            Select Case i基本
                Case 1
                    mstrSQL_Head = mstrSQL_Head & " NVL(A.S_DATE ,0 ) AS  " & mstr基本(i基本)
                    mstrSQL_Group = mstrSQL_Group & " A.S_DATE "
                Case 2
                    mstrSQL_Head = mstrSQL_Head & " NVL(A.TENPO ,0 ) AS  " & mstr基本(i基本)
                    mstrSQL_Group = mstrSQL_Group & " A.TENPO "
                Case 3
                Case 4
                    mstrSQL_Head = mstrSQL_Head & " NVL(A.KYAKU,  0 ) AS " & mstr基本(i基本)
                    mstrSQL_Group = mstrSQL_Group & " A.KYAKU "
                Case 5
                    mstrSQL_Head = mstrSQL_Head & " NVL(A.KUBN,  0 ) AS " & mstr基本(i基本)
                    mstrSQL_Group = mstrSQL_Group & " A.KUBN "
                Case 6
                    mstrSQL_Head = mstrSQL_Head & " NVL(A.DENP,  0 ) AS " & mstr基本(i基本)
                    mstrSQL_Group = mstrSQL_Group & " A.DENP "
                Case 7
                Case 8
                    mstrSQL_Head = mstrSQL_Head & " NVL(A.DKUBN,  0 ) AS " & mstr基本(i基本)
                    mstrSQL_Group = mstrSQL_Group & " A.DKUBN "
                Case 9
                    mstrSQL_Head = mstrSQL_Head & " NVL(A.REGNO,  0 ) AS " & mstr基本(i基本)
                    mstrSQL_Group = mstrSQL_Group & " A.REGNO "
                Case 10
                    mstrSQL_Head = mstrSQL_Head & " NVL(A.GYO,  0 ) AS " & mstr基本(i基本)
                    mstrSQL_Group = mstrSQL_Group & " A.GYO "

            End Select
        Next i

    End Sub
    '売上 繰越明細 WHERE分...で条件部分から合計部分に入力
    Private Sub sub売掛繰越_Where()
        ' For each basic key whose blnWhereFlag is set, ties the A rows to the alias Z on the same
        ' key. Only keys 1, 2 and 4 have a matching Z column, and the rest add nothing. The final
        ' statement must therefore contain a source aliased Z.
        Dim i As Integer

        For i = 1 To C_基本
            With gPara基本(i)
                If (.blnWhereFlag = False) Then GoTo NEXT_i
                Select Case i
                    Case 1
                        mstrSQL_Where = mstrSQL_Where & "  AND  A.S_DATE = Z.ZS_DATE "
                    Case 2
                        mstrSQL_Where = mstrSQL_Where & "  AND  A.TENPO = Z.ZTENPO "
                    Case 4
                        mstrSQL_Where = mstrSQL_Where & "  AND  A.KYAKU = Z.ZKYAKU "

                    Case Else
                        GoTo NEXT_i
                End Select
            End With
NEXT_i:
        Next i

    End Sub

    '買掛 伝票　SELECT,FROM,WHERE,(+SUM(),+SUM(),)

    Private Sub sub買掛の伝票合計を取得(ByVal int取得 As Integer)

        ' Builds the grouped totals query over the slip-total table SITZT for one 取得 index, using
        ' hint slot 7.
        mstrSQL = ""
        mstrSQL_Head = " SELECT "
        mstrSQL_Head = mstrSQL_Head & gParaヒント(7).strHinto
        mstrSQL_Item = ""
        mstrSQL_From = " FROM  SITZT A "
        mstrSQL_Where = " WHERE A.KAISYA = " & gintIni会社
        ' With gintUriITAK_ON at 0, only rows with DELDATE 0 are read. Any other value also admits
        ' DELDATE 1109.
        If gintUriITAK_ON = 0 Then
            mstrSQL_Where = mstrSQL_Where & "  AND A.DELDATE = 0 "

        Else
            mstrSQL_Where = mstrSQL_Where & "  AND A.DELDATE IN( 0, 1109 )"
        End If

        ' When gblnKubn20_Out is set, KUBN 20 is left out of the list. The KUBN 20 terms in the
        ' tax total then add 0.
        If gblnKubn20_Out = False Then
            mstrSQL_Where = mstrSQL_Where & "  AND A.KUBN IN ( 1,2,3,11,12,20,21,23,29,30,31,32,33,34,35,36,37,38,39 )"
        Else
            mstrSQL_Where = mstrSQL_Where & "  AND A.KUBN IN ( 1,2,3,11,12,   21,23,29,30,31,32,33,34,35,36,37,38,39 )"
        End If
        '緊急の場合ここ0より下で'
        If gintITAK_Off = 1 Then
            mstrSQL_Where = mstrSQL_Where & "  AND A.ITAK != 1 "
        End If
        ' Cleared here because this statement appends mstrSQL_Group at the end, and stale text
        ' from an earlier build would otherwise leak into it.
        mstrSQL_Group = ""
        Call subTable_Chk_Clear()
        ' Order matters: the key columns come first, so the comma-led item expressions follow a
        ' column rather than SELECT. The conditions are appended after the fixed WHERE filters.
        Call sub買掛_基本()
        Call sub買掛_合計(int取得)
        Call sub買掛_Where()
        ' Pieces are joined with no extra spacing, so each piece relies on its own leading and
        ' trailing blanks.
        mstrSQL = mstrSQL_Head & mstrSQL_Item & mstrSQL_From & mstrSQL_Where & mstrSQL_Group
    End Sub

    Private Sub sub買掛_合計(ByVal int取得 As Integer)
        Dim i As Integer
        Dim str取得 As String
        ' The alias of every item is this 取得 prefix plus the item name, so one SQL can be built
        ' per 取得 slot with distinct column names.
        str取得 = mstr取得(int取得)

        ' Only items whose blnGetFlag is set add an expression. Item 1 and numbers with no case
        ' add nothing.
        For i = 1 To C_明細
            With gPara明細(i)
                If .blnGetFlag = False Then GoTo NEXT_i
                Dim STR明細 As String

                ' Declared inside the loop but reassigned on every flagged pass before use.
                STR明細 = str取得 & mstr明細(i)

                Select Case i
                    Case 1
                    Case 2
                        If gblnBudumi Then
                            ' DECODE(A.KUBN,1,x,0) keeps x only for KUBN 1 rows. Example: rows
                            ' KUBN 1 TKKEIN 100, KUBN 21 TKKEIN -30 and KUBN 2 TKKEIN 50 give 100
                            ' + (-30) = 70. gblnBudumi picks the TSK column family over the TK
                            ' one.
                            mstrSQL_Item = mstrSQL_Item & " ,+SUM(DECODE (A.KUBN ,1 ,NVL(A.TSKKEIN ,0 ),0))  "
                            mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,21 ,NVL(A.TSKKEIN  ,0 ),0)) AS " & STR明細

                        Else
                            mstrSQL_Item = mstrSQL_Item & " ,+SUM(DECODE (A.KUBN ,1 ,NVL(A.TKKEIN ,0 ),0))  "
                            mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,21 ,NVL(A.TKKEIN  ,0 ),0)) AS " & STR明細
                        End If

                    Case 3
                        If gblnBudumi Then
                            ' Adds the KUBN 2, 23 and 3 portions into one column. The leading + is
                            ' unary and only keeps the layout uniform.
                            mstrSQL_Item = mstrSQL_Item & " ,+SUM(DECODE (A.KUBN ,2 ,NVL(A.TSKKEIN ,0 ),0)) "
                            mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,23 ,NVL(A.TSKKEIN  ,0 ),0)) "
                            mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,3 ,NVL(A.TSKKEIN ,0 ),0)) AS " & STR明細

                        Else
                            mstrSQL_Item = mstrSQL_Item & " ,+SUM(DECODE (A.KUBN ,2 ,NVL(A.TKKEIN ,0 ),0)) "
                            mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,23 ,NVL(A.TKKEIN  ,0 ),0)) "
                            mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,3 ,NVL(A.TKKEIN ,0 ),0)) AS " & STR明細
                        End If

                    Case 4
                        If gblnBudumi Then
                            ' Tax total over KUBN 20, 29, 1, 2 and 3, from TAXSKKIN or TAXKKIN
                            ' depending on gblnBudumi.
                            mstrSQL_Item = mstrSQL_Item & " ,+SUM(DECODE (A.KUBN ,20,NVL(A.TAXSKKIN ,0 ),0)) "
                            mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,29 ,NVL(A.TAXSKKIN ,0 ),0)) "
                            mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,1 ,NVL(A.TAXSKKIN ,0 ),0)) "
                            mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,2 ,NVL(A.TAXSKKIN ,0 ),0)) "
                            mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,3 ,NVL(A.TAXSKKIN ,0 ),0)) AS " & STR明細

                        Else
                            mstrSQL_Item = mstrSQL_Item & " ,+SUM(DECODE (A.KUBN ,20,NVL(A.TAXKKIN ,0 ),0)) "
                            mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,29 ,NVL(A.TAXKKIN ,0 ),0)) "
                            mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,1 ,NVL(A.TAXKKIN ,0 ),0)) "
                            mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,2 ,NVL(A.TAXKKIN ,0 ),0)) "
                            mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,3 ,NVL(A.TAXKKIN ,0 ),0)) AS " & STR明細
                        End If

                    Case 5
                        ' No KUBN filter: discount, fee and shipping are summed over every row
                        ' that passes WHERE, within the group.
                        mstrSQL_Item = mstrSQL_Item & " ,+SUM(NVL(A.NEBIKI ,0 )) "
                        mstrSQL_Item = mstrSQL_Item & "  +SUM(NVL(A.TESURYO,0 )) "
                        mstrSQL_Item = mstrSQL_Item & "  +SUM(NVL(A.SORYO  ,0 )) AS " & STR明細
                    Case 6
                        ' Ten KUBN codes from 30 to 39 feed one SKEI total. Any other KUBN
                        ' contributes 0.
                        mstrSQL_Item = mstrSQL_Item & " ,+SUM(DECODE (A.KUBN ,30,NVL(A.SKEI   ,0 ),0)) "
                        mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,31,NVL(A.SKEI   ,0 ),0)) "
                        mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,32,NVL(A.SKEI   ,0 ),0)) "
                        mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,33,NVL(A.SKEI   ,0 ),0)) "
                        mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,34,NVL(A.SKEI   ,0 ),0)) "
                        mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,35,NVL(A.SKEI   ,0 ),0)) "
                        mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,36,NVL(A.SKEI   ,0 ),0)) "
                        mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,37,NVL(A.SKEI   ,0 ),0)) "
                        mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,38,NVL(A.SKEI   ,0 ),0)) "
                        mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,39,NVL(A.SKEI   ,0 ),0)) AS " & STR明細
                    Case 7
                        ' Uses TUKEIN whatever gblnBudumi is.
                        mstrSQL_Item = mstrSQL_Item & " ,+SUM(DECODE (A.KUBN ,1 ,NVL(A.TUKEIN ,0 ),0))  "
                        mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,21 ,NVL(A.TUKEIN  ,0 ),0)) AS " & STR明細
                    Case 13
                        If gblnBudumi Then
                            mstrSQL_Item = mstrSQL_Item & " ,+SUM(DECODE (A.KUBN ,11 ,NVL(A.TSKKEIN ,0 ),0)) AS " & STR明細
                        Else
                            mstrSQL_Item = mstrSQL_Item & " ,+SUM(DECODE (A.KUBN ,11 ,NVL(A.TKKEIN ,0 ),0)) AS " & STR明細
                        End If

                    Case 14
                        If gblnBudumi Then
                            mstrSQL_Item = mstrSQL_Item & " ,+SUM(DECODE (A.KUBN ,12 ,NVL(A.TSKKEIN ,0 ),0)) AS " & STR明細
                        Else
                            mstrSQL_Item = mstrSQL_Item & " ,+SUM(DECODE (A.KUBN ,12 ,NVL(A.TKKEIN ,0 ),0)) AS " & STR明細
                        End If

                    Case 15
                        mstrSQL_Item = mstrSQL_Item & " ,+SUM(DECODE (A.KUBN ,1 ,NVL(A.SZEI_TAISYO_K ,0 ),0)) "
                        mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,2 ,NVL(A.SZEI_TAISYO_K ,0 ),0)) "
                        mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,3 ,NVL(A.SZEI_TAISYO_K ,0 ),0)) AS " & STR明細

                    Case 16
                        ' MAX is needed because every selected item must be aggregated under GROUP
                        ' BY. A NULL memo becomes a single blank.
                        mstrSQL_Item = mstrSQL_Item & " , MAX(NVL(A.MEMO ,' ' )) AS " & STR明細
                    Case 19
                        ' No AS keyword here. Oracle still takes the following word as the column
                        ' alias, so the leading space on the alias string keeps it separate.
                        mstrSQL_Item = mstrSQL_Item & " ,MAX(NVL(A.SIIRE ,0 )) " & STR明細
                    Case 22
                        If gblnBudumi Then
                            mstrSQL_Item = mstrSQL_Item & " ,+SUM(DECODE (A.KUBN ,1 ,NVL(A.TSKKEIS ,0 ),0))  "
                            mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,21 ,NVL(A.TSKKEIS  ,0 ),0)) AS " & STR明細
                        Else
                            mstrSQL_Item = mstrSQL_Item & " ,+SUM(DECODE (A.KUBN ,1 ,NVL(A.TKKEIS ,0 ),0))  "
                            mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,21 ,NVL(A.TKKEIS  ,0 ),0)) AS " & STR明細
                        End If

                    Case 23
                        If gblnBudumi Then
                            mstrSQL_Item = mstrSQL_Item & " ,+SUM(DECODE (A.KUBN ,2 ,NVL(A.TSKKEIS ,0 ),0)) "
                            mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,23 ,NVL(A.TSKKEIS  ,0 ),0)) "
                            mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,3 ,NVL(A.TSKKEIS ,0 ),0)) AS " & STR明細

                        Else
                            mstrSQL_Item = mstrSQL_Item & " ,+SUM(DECODE (A.KUBN ,2 ,NVL(A.TKKEIS ,0 ),0)) "
                            mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,23 ,NVL(A.TKKEIS  ,0 ),0)) "
                            mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,3 ,NVL(A.TKKEIS ,0 ),0)) AS " & STR明細
                        End If

                    Case 24
                        If gblnBudumi Then
                            mstrSQL_Item = mstrSQL_Item & " ,+SUM(DECODE (A.KUBN ,11 ,NVL(A.TSKKEIS ,0 ),0)) AS " & STR明細
                        Else
                            mstrSQL_Item = mstrSQL_Item & " ,+SUM(DECODE (A.KUBN ,11 ,NVL(A.TKKEIS ,0 ),0)) AS " & STR明細
                        End If

                    Case 25
                        If gblnBudumi Then
                            mstrSQL_Item = mstrSQL_Item & " ,+SUM(DECODE (A.KUBN ,12 ,NVL(A.TSKKEIS ,0 ),0)) AS " & STR明細
                        Else
                            mstrSQL_Item = mstrSQL_Item & " ,+SUM(DECODE (A.KUBN ,12 ,NVL(A.TKKEIS ,0 ),0)) AS " & STR明細
                        End If

                    Case 28
                        If gblnBudumi Then
                            mstrSQL_Item = mstrSQL_Item & " ,+SUM(DECODE (A.KUBN ,1 ,NVL(A.TSKKEI ,0 ),0))  "
                            mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,21 ,NVL(A.TSKKEI  ,0 ),0)) AS " & STR明細
                        Else
                            mstrSQL_Item = mstrSQL_Item & " ,+SUM(DECODE (A.KUBN ,1 ,NVL(A.TKKEI ,0 ),0))  "
                            mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,21 ,NVL(A.TKKEI  ,0 ),0)) AS " & STR明細
                        End If
                    Case 29
                        ' Uses the TKKEI column family whatever gblnBudumi is.
                        mstrSQL_Item = mstrSQL_Item & " ,+SUM(DECODE (A.KUBN ,2 ,NVL(A.TKKEI ,0 ),0))  "
                        mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,3 ,NVL(A.TKKEI ,0 ),0))  "
                        mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,23 ,NVL(A.TKKEI  ,0 ),0)) AS " & STR明細


                End Select
NEXT_i:
            End With

        Next i

    End Sub

    Private Sub sub買掛_Where()
        ' Adds range filters for keys 1, 2, 3 and 12 when their blnWhereFlag is set. Keys 4, 5 and
        ' 6 are accepted but add nothing.
        Dim i As Integer
        '主キャッシュ・手形分は別途

        For i = 1 To C_基本
            With gPara基本(i)
                If (.blnWhereFlag = False) Then GoTo NEXT_i
                Select Case i
                    Case 1
                        ' From = To gives an equality. From 0 with To at or above the all-nines
                        ' ceiling means no filter. Otherwise BETWEEN is used. Example: TENPO 5 to
                        ' 10 gives "A.TENPO BETWEEN 5 AND 10", and 0 to 99999 adds nothing. The
                        ' equality test runs first, so 0 to 0 filters on 0.
                        If .lngFrom = .lngTo Then
                            mstrSQL_Where = mstrSQL_Where & "  AND  A.DDATE = " & .lngFrom
                        ' The empty branch deliberately emits nothing for a full-range date.
                        ElseIf .lngFrom = 0 And .lngTo >= 99999999 Then
                        Else
                            mstrSQL_Where = mstrSQL_Where & "  AND  A.DDATE BETWEEN " & .lngFrom & " AND " & .lngTo
                        End If

                    Case 2
                        If .lngFrom = .lngTo Then
                            mstrSQL_Where = mstrSQL_Where & "  AND  A.TENPO = " & .lngFrom
                        ' The ceiling differs per key: eight nines for DDATE, five for TENPO, six
                        ' for SIIRE and CYOUAI.
                        ElseIf .lngFrom = 0 And .lngTo >= 99999 Then
                        Else
                            mstrSQL_Where = mstrSQL_Where & "  AND  A.TENPO BETWEEN " & .lngFrom & " AND " & .lngTo
                        End If

                    Case 3
                        If .lngFrom = .lngTo Then
                            mstrSQL_Where = mstrSQL_Where & "  AND A.SIIRE = " & .lngFrom
                        ElseIf .lngFrom = 0 And .lngTo >= 999999 Then
                        Else
                            mstrSQL_Where = mstrSQL_Where & "  AND  A.SIIRE  BETWEEN " & .lngFrom & " AND " & .lngTo
                        End If

                    Case 4
                    Case 5
                    Case 6

                    Case 12
                        If .lngFrom = .lngTo Then
                            mstrSQL_Where = mstrSQL_Where & "  AND A.CYOUAI = " & .lngFrom
                        ElseIf .lngFrom = 0 And .lngTo >= 999999 Then
                        Else
                            mstrSQL_Where = mstrSQL_Where & "  AND  A.CYOUAI  BETWEEN " & .lngFrom & " AND " & .lngTo
                        End If


                End Select
            End With
NEXT_i:
        Next i

    End Sub

    '買掛 明細 SELECT,FROM,WHERE,(+SUM(),+SUM(),)

    Private Sub sub買掛の伝票明細を取得(ByVal int取得 As Integer)

        ' Builds a row-level query over the slip-line table SITZM, using hint slot 6, with no
        ' aggregation.
        mstrSQL = ""
        mstrSQL_Head = " SELECT "
        mstrSQL_Head = mstrSQL_Head & gParaヒント(6).strHinto
        mstrSQL_Item = ""
        mstrSQL_From = " FROM  SITZM A "
        mstrSQL_Where = " WHERE A.KAISYA = " & gintIni会社

        If gintUriITAK_ON = 0 Then
            mstrSQL_Where = mstrSQL_Where & "  AND A.DELDATE = 0 "

        Else
            mstrSQL_Where = mstrSQL_Where & "  AND A.DELDATE IN( 0, 1109 )"
        End If

        ' Only KUBN 1, 2 and 3 lines with MKUBN 0 or 1 are read.
        mstrSQL_Where = mstrSQL_Where & "  AND A.KUBN IN ( 1,2,3 )"
        mstrSQL_Where = mstrSQL_Where & "  AND A.MKUBN IN ( 0 , 1 )"
        '緊急の場合ここ0より下で'
        If gintITAK_Off = 1 Then
            mstrSQL_Where = mstrSQL_Where & "  AND A.ITAK != 1 "
        End If


        ' Reset even though this statement never appends the group text, so no leftover GROUP BY
        ' carries into a later build.
        mstrSQL_Group = ""
        Call subTable_Chk_Clear()

        Call sub買掛_基本()
        Call sub買掛_明細(int取得)
        Call sub買掛_Where()


        ' No GROUP BY is appended, which matches the unaggregated expressions from sub買掛_明細.
        mstrSQL = mstrSQL_Head & mstrSQL_Item & mstrSQL_From & mstrSQL_Where
    End Sub

    Private Sub sub買掛_明細(ByVal int取得 As Integer)
        Dim i As Integer
        Dim str取得 As String
        ' Same alias scheme as the totals builder, but every expression is per row rather than a
        ' SUM.
        str取得 = mstr取得(int取得)

        For i = 1 To C_明細
            With gPara明細(i)
                If .blnGetFlag = False Then GoTo NEXT_i
                Dim STR明細 As String

                STR明細 = str取得 & mstr明細(i)

                Select Case i
                    Case 1
                    Case 2
                        If gblnBudumi Then
                            ' A row whose KUBN is not 1 yields 0 in this column rather than NULL.
                            mstrSQL_Item = mstrSQL_Item & " ,DECODE (A.KUBN ,1 ,NVL(A.SDKEIN ,0 ),0) AS " & STR明細
                        Else

                            mstrSQL_Item = mstrSQL_Item & " ,DECODE (A.KUBN ,1 ,NVL(A.DKEIN ,0 ),0) AS " & STR明細
                        End If

                    Case 3
                        If gblnBudumi Then
                            mstrSQL_Item = mstrSQL_Item & " ,DECODE (A.KUBN ,2 ,NVL(A.SDKEIN ,0 ),0) "
                            mstrSQL_Item = mstrSQL_Item & "  + DECODE (A.KUBN ,3 ,NVL(A.SDKEIN ,0 ),0) AS " & STR明細
                        Else
                            ' For a single row at most one DECODE is nonzero. Example: a KUBN 3
                            ' row with DKEIN 40 gives 0 + 40 = 40.
                            mstrSQL_Item = mstrSQL_Item & " ,DECODE (A.KUBN ,2 ,NVL(A.DKEIN ,0 ),0) "
                            mstrSQL_Item = mstrSQL_Item & "  + DECODE (A.KUBN ,3 ,NVL(A.DKEIN ,0 ),0) AS " & STR明細
                        End If
                    Case 7
                        mstrSQL_Item = mstrSQL_Item & " ,DECODE (A.KUBN ,1 ,NVL(A.UKEIN ,0 ),0) AS " & STR明細

                    Case 9
                        mstrSQL_Item = mstrSQL_Item & " ,NVL(A.KOSU  ,0 ) AS " & STR明細
                    Case 10
                        mstrSQL_Item = mstrSQL_Item & " ,NVL(A.GYO  ,0 ) AS " & STR明細
                    Case 11
                        mstrSQL_Item = mstrSQL_Item & " ,NVL(A.BUMON ,0 ) AS " & STR明細
                    Case 12
                        ' Items 12, 13 and 19 omit AS and rely on the alias string's leading
                        ' blank.
                        mstrSQL_Item = mstrSQL_Item & " ,NVL(A.JAN ,0 ) " & STR明細
                    Case 13
                        If gblnBudumi Then
                            mstrSQL_Item = mstrSQL_Item & " ,NVL(A.SDKINN ,0 ) " & STR明細
                        Else
                            mstrSQL_Item = mstrSQL_Item & " ,NVL(A.DKINN ,0 ) " & STR明細
                        End If
                    Case 19
                        mstrSQL_Item = mstrSQL_Item & " ,NVL(A.SIIRE ,0 ) " & STR明細

                End Select
NEXT_i:
            End With
        Next i

    End Sub
    '買掛　明細消し
    Private Sub sub買掛の伝票明細を取得_H0807TS(ByVal int取得 As Integer)

        ' Variant of the line query over SITZM that uses hint slot 7 and also reads KUBN 11 and 12
        ' lines.
        mstrSQL = ""
        mstrSQL_Head = " SELECT "
        mstrSQL_Head = mstrSQL_Head & gParaヒント(7).strHinto
        mstrSQL_Item = ""
        mstrSQL_From = " FROM  SITZM A "
        mstrSQL_Where = " WHERE A.KAISYA = " & gintIni会社

        If gintUriITAK_ON = 0 Then
            mstrSQL_Where = mstrSQL_Where & "  AND A.DELDATE = 0 "

        Else
            mstrSQL_Where = mstrSQL_Where & "  AND A.DELDATE IN( 0, 1109 )"
        End If

        mstrSQL_Where = mstrSQL_Where & "  AND A.KUBN IN ( 1,2,3,11,12 )"
        mstrSQL_Where = mstrSQL_Where & "  AND A.MKUBN IN ( 0 , 1 )"
        '緊急の場合ここ0より下で'
        If gintITAK_Off = 1 Then
            mstrSQL_Where = mstrSQL_Where & "  AND A.ITAK != 1 "
        End If


        mstrSQL_Group = ""
        Call subTable_Chk_Clear()

        Call sub買掛_基本()
        ' The item builder differs from the plain line query, while the key and condition builders
        ' run in the same order.
        Call sub買掛明細_合計(int取得)
        Call sub買掛_Where()


        ' As in the plain line query, the group text is cleared but left out of the statement.
        mstrSQL = mstrSQL_Head & mstrSQL_Item & mstrSQL_From & mstrSQL_Where
    End Sub


End Class
