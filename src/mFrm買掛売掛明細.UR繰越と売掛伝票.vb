' Builds Oracle SELECT statements for the receivables detail form by appending text to the shared
' fields mstrSQL_Head, mstrSQL_Item, mstrSQL_From, mstrSQL_Where and mstrSQL_Group, then joining
' them into mstrSQL. Each top-level builder resets those fields, calls subTable_Chk_Clear, and
' then runs helpers in a fixed order. The grouping helper puts the mintGroup columns into both the
' head and GROUP BY. The item helper adds aggregate columns chosen by the gPara明細 flags, and the
' where helpers add filters from gPara基本. Item fragments start with a comma, so they only make
' sense once the head already holds a column. Conditions that name Z depend on a FROM helper
' having added the Z subquery.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic

Partial Public Class mFrm買掛売掛明細
    Inherits System.Windows.Forms.Form

#Region " subKURIKOSI_残高_アイテム "
    ''' <summary>
    ''' Walks detail indexes 1 to C_明細 and, for each one whose blnGetFlag is set, appends one
    ''' aggregate column to mstrSQL_Item. The column's alias is the mstr取得(int取得) prefix followed by
    ''' mstr明細(i), so the reader can find it again by the same pair of names.
    ''' </summary>
    Private Sub subUR売掛残高_アイテム(ByVal int取得 As Integer)

        Dim i As Integer
        Dim str項目 As String
        Dim str項目名 As String
        str項目 = mstr取得(int取得)

        i = 1
        ' Do ... Loop Until tests at the bottom, so index 1 is always read, even if C_明細 is below
        ' 1. Index 0 is never read.
        Do
            If gPara明細(i).blnGetFlag = True Then
                str項目名 = str項目 & mstr明細(i)

                Select Case i
                    Case 1 '入金

                        ' When gblnContainDkubn4 is set, DKUBN 4 counts the same as DKUBN 3. For
                        ' example, take KUBN 1/DKUBN 3 DATA1 500, KUBN 2/DKUBN 4 DATA1 300, and
                        ' KUBN 30 DATA1 100. That gives 500+300-100 = 700 with the flag, and
                        ' 500-100 = 400 without it.
                        If gblnContainDkubn4 Then

                            mstrSQL_Item = mstrSQL_Item & " , +SUM(DECODE (A.KUBN ,1 ,DECODE(A.DKUBN,3,NVL(A.DATA1,0 ),4,NVL(A.DATA1,0 ),0),0)) "
                            mstrSQL_Item = mstrSQL_Item & "   +SUM(DECODE (A.KUBN ,2 ,DECODE(A.DKUBN,3,NVL(A.DATA1,0 ),4,NVL(A.DATA1,0 ),0),0)) "
                            mstrSQL_Item = mstrSQL_Item & "   -SUM(DECODE (A.KUBN ,30,NVL(A.DATA1 ,0 ),0)) AS " & str項目名
                        Else

                            mstrSQL_Item = mstrSQL_Item & " , +SUM(DECODE (A.KUBN ,1 ,DECODE(A.DKUBN,3,NVL(A.DATA1,0 ),0),0)) "
                            mstrSQL_Item = mstrSQL_Item & "   +SUM(DECODE (A.KUBN ,2 ,DECODE(A.DKUBN,3,NVL(A.DATA1,0 ),0),0)) "
                            mstrSQL_Item = mstrSQL_Item & "   -SUM(DECODE (A.KUBN ,30,NVL(A.DATA1 ,0 ),0)) AS " & str項目名

                        End If

                    ' An empty Case emits nothing, so a flagged index 2 adds no column to the
                    ' query.
                    Case 2 ' ｶｰﾄﾞ入金


                    Case 3 ' 売上

                        If gblnContainDkubn4 Then

                            mstrSQL_Item = mstrSQL_Item & " , +SUM(DECODE (A.KUBN ,2 ,DECODE(A.DKUBN,3,NVL(A.DATA1,0 ),4,NVL(A.DATA1,0 ),0),0)) AS " & str項目名

                        Else

                            mstrSQL_Item = mstrSQL_Item & " , +SUM(DECODE (A.KUBN ,2 ,DECODE(A.DKUBN,3,NVL(A.DATA1,0 ),0),0)) AS " & str項目名

                        End If

                    Case 4
                        mstrSQL_Item = mstrSQL_Item & " , +SUM(DECODE (A.DKUBN ,0,NVL(A.DATA10 ,0 ),0)) AS " & str項目名

                    ' VB Select Case does not fall through: indexes 5 and 6 add nothing, and only
                    ' index 7 emits the KUBN 1 sum. Unlike index 1 and 3, that sum ignores
                    ' gblnContainDkubn4 and counts DKUBN 3 only.
                    Case 5
                    Case 6
                    Case 7
                        mstrSQL_Item = mstrSQL_Item & " , +SUM(DECODE (A.KUBN ,1 ,DECODE(A.DKUBN,3,NVL(A.DATA1,0 ),0),0)) AS " & str項目名
                    Case 8 ' 情報
                        mstrSQL_Item = mstrSQL_Item & " , +SUM(DECODE (A.KUBN ,30,NVL(A.DATA1 ,0 ),0)) AS " & str項目名

                    ' Indexes 9 to 12 add nothing. Index 16 takes MIN of MEMO1, which yields one
                    ' memo per group and ' ' where MEMO1 is null.
                    Case 9 ' 合計
                    Case 10
                    Case 11
                    Case 12
                    Case 16
                        mstrSQL_Item = mstrSQL_Item & " , MIN(NVL(A.MEMO1  ,' ')) AS " & str項目名
                    Case 17
                        mstrSQL_Item = mstrSQL_Item & " , MIN(NVL(A.MEMO2  ,' ')) AS " & str項目名

                    Case 20
                        mstrSQL_Item = mstrSQL_Item & " , +SUM( NVL(A.DATA10, 0) ) "
                        mstrSQL_Item = mstrSQL_Item & "   +SUM( NVL(A.DATA11, 0) ) AS " & str項目名 'ﾏｲﾅｽのデータを取る為

                    Case 25
                        mstrSQL_Item = mstrSQL_Item & " , +SUM( NVL(A.DATA7, 0) ) AS " & str項目名

                    Case 26
                        mstrSQL_Item = mstrSQL_Item & " , +SUM( NVL(A.DATA8, 0) ) AS " & str項目名
                    Case 27
                        mstrSQL_Item = mstrSQL_Item & " , +SUM( NVL(A.DATA9, 0) ) AS " & str項目名
                End Select

            End If
            i = i + 1
        Loop Until i > C_明細

        If gPara明細(eMeisai.Jo).blnGetFlag = True Then
            str項目名 = str項目 & mstr明細(eMeisai.Jo)
        End If

    End Sub

#End Region

#Region " subKURIKOSI_残高_Where "
    ''' <summary>
    ''' Only index 2 of gPara基本 adds a condition here, and only when its blnWhereFlag is set; it
    ''' filters by store. The other listed indexes, and any not listed, add nothing.
    ''' </summary>
    Private Sub subUR売掛残高_Where()

        Dim i As Integer

        i = 1
        Do

            With gPara基本(i)

                If .blnWhereFlag = True Then
                    Select Case i
                        Case 5
                        Case 6

                        Case 1
                        Case 2
                            ' A single value gives equality. For example, From 7 To 7 adds
                            ' "A.TENPO = 7", while From 3 To 8 adds "BETWEEN 3 AND 8".
                            If .lngFrom = .lngTo Then
                                mstrSQL_Where = mstrSQL_Where _
                                                & "  AND  A.TENPO = " & .lngFrom

                            Else
                                ' From 0 with To at 99999 or more counts as every store, so no
                                ' condition is added.
                                If .lngFrom = 0 And .lngTo >= 99999 Then
                                Else
                                    mstrSQL_Where = mstrSQL_Where & "  AND  A.TENPO " _
                                                    & " BETWEEN " & .lngFrom & " AND " & .lngTo
                                End If
                            End If

                        Case 3
                        Case 4
                    End Select
                End If
            End With

            i = i + 1
        Loop Until i > C_基本

    End Sub
#End Region

#Region "subUR繰越残高を取得"

    ''' <summary>
    ''' Builds the balance query over URTZT. Z comes from KAURKAN via subUR繰越KAURKAN_ADD, and B
    ''' (KMF) supplies the customer name and kana. The helpers run in this order: Z join, then
    ''' grouping columns, then item columns, then the two name columns.
    ''' </summary>
    Private Sub subUR繰越残高を取得(ByVal int取得 As Integer)
        mstrSQL = ""
        mstrSQL_Head = " SELECT "
        mstrSQL_Head = mstrSQL_Head & gParaヒント(eDenpyou.URTZT).strHinto
        mstrSQL_Item = ""
        mstrSQL_From = " FROM  URTZT A , KMF B "

        mstrSQL_Where = " WHERE A.KAISYA = " & gintIni会社 & " AND A.DELDATE = 0 "
        ' Only URTZT rows with KUBN 0 and DKUBN 100 feed this query.
        mstrSQL_Where = mstrSQL_Where & "  AND A.KUBN = 0 AND  DKUBN = 100 "

        '----- 2007/11/22伝票売掛ｶｰﾄﾞ繰越対応 [Append] Start

        mstrSQL_Where = mstrSQL_Where & "  AND  " & gintIni会社 & " = B.KAISYA(+)"
        ' Oracle's (+) makes B the optional side, so a Z row with no KMF match is kept, and its
        ' name columns fall back to ' '. Z is added to the FROM text by the next helper; the order
        ' of appends doesn't matter because the SQL is only assembled at the end.
        mstrSQL_Where = mstrSQL_Where & "  AND  Z.ZCD    = B.CD(+)"

        '----- 2007/11/22伝票売掛ｶｰﾄﾞ繰越対応 [Append] End

        mstrSQL_Group = ""

        ' The grouping helper must run before the item helpers, because item fragments begin with
        ' " , " and follow the head's grouping columns.
        subTable_Chk_Clear()

        subUR繰越KAURKAN_ADD()

        subUR売掛_基本()

        sub売掛繰越_アイテム(int取得)

        '----- 2007/11/22伝票売掛ｶｰﾄﾞ繰越対応 [Append] Start

        mstrSQL_Item = mstrSQL_Item & " , MIN(NVL(B.NM   ,' ')) AS   KYAKUNM "
        ' The B columns are not in GROUP BY, so MIN is used to return one name per group.
        mstrSQL_Item = mstrSQL_Item & " , MIN(NVL(B.KANA ,' ')) AS   KYAKUKANA "

        '----- 2007/11/22伝票売掛ｶｰﾄﾞ繰越対応 [Append] End

        mstrSQL = mstrSQL_Head & mstrSQL_Item & mstrSQL_From & mstrSQL_Where & mstrSQL_Group
    End Sub

    ''' <summary>
    ''' Adds Z, the KAURKAN rows for this company, store and terminal, each matched to every KMF
    ''' customer whose parent-resolved code equals Y.CD. It also ties A to Z by store and customer.
    ''' </summary>
    Private Sub subUR繰越KAURKAN_ADD()

        mstrSQL_From = mstrSQL_From & " ,(SELECT Y.CD as ZCD , K.CD as ZKYAKU ,Y.TTENPO as ZTTENPO , MAX(Y.SIMEDATE) as ZSIMEDATE "
        mstrSQL_From = mstrSQL_From & " FROM KAURKAN Y , KMF K "
        mstrSQL_From = mstrSQL_From & " WHERE Y.KAISYA = " & gintIni会社
        mstrSQL_From = mstrSQL_From & "   AND Y.TENPO  = " & gintIni店舗
        mstrSQL_From = mstrSQL_From & "   AND Y.TNMTNO = " & gintIni端末
        ' A customer's code resolves to UOYACD when that value is non-zero, and to CD otherwise.
        ' For example, CD 120 with UOYACD 100 resolves to 100, so the KAURKAN row for 100 also
        ' covers customer 120.
        mstrSQL_From = mstrSQL_From & "   AND Y.CD = DECODE(NVL(K.UOYACD, 0), 0, NVL(K.CD, 0), NVL(K.UOYACD, 0)) "

        mstrSQL_From = mstrSQL_From & "   AND K.KAISYA = " & gintIni会社

        ' Grouping by code, customer and store keeps one Z row per triple, holding the latest
        ' SIMEDATE.
        mstrSQL_From = mstrSQL_From & "   GROUP BY Y.CD , K.CD , Y.TTENPO "
        mstrSQL_From = mstrSQL_From & " ) Z"

        mstrSQL_Where = mstrSQL_Where & "  AND  Z.ZTTENPO = A.TENPO "
        mstrSQL_Where = mstrSQL_Where & "  AND  Z.ZKYAKU  = A.KYAKU "
        ' Normally A must fall on Z's latest SIMEDATE. When gblnKAUTKAN_Date_OFF is set, that date
        ' is replaced by the lngFrom of the Jtuki basic parameter for every customer.
        If gblnKAUTKAN_Date_OFF = False Then
            mstrSQL_Where = mstrSQL_Where & " AND Z.ZSIMEDATE = A.S_DATE "
        Else
            mstrSQL_Where = mstrSQL_Where & " AND " & gPara基本(eKihon.Jtuki).lngFrom & " = A.S_DATE "
        End If

    End Sub

    ''' <summary>
    ''' For each mintGroup entry from index 0 to mintGROUP_Max, appends the same column to the head
    ''' (with an NVL alias from mstr基本) and to GROUP BY. That way every grouped column is selected,
    ''' and every selected plain column is grouped.
    ''' </summary>
    Private Sub subUR売掛_基本()
        Dim i As Integer
        Dim i基本 As Integer

        For i = 0 To mintGROUP_Max

            i基本 = mintGroup(i)

            ' The first entry opens the GROUP BY clause and takes no leading comma in either
            ' string.
            If i = 0 Then
                mstrSQL_Group = mstrSQL_Group & " GROUP BY  "
            Else
                ' No comma goes before the first column that is emitted.
                If mstrSQL_Group.EndsWith(" GROUP BY  ") Then GoTo JunpSaki
                Select Case i基本
                    ' Codes 14 and 15 always get a separator and jump straight to their column,
                    ' bypassing the C_ヒント test below.
                    Case 14 ' YMNK
                        mstrSQL_Head = mstrSQL_Head & " , "
                        mstrSQL_Group = mstrSQL_Group & " , "
                        GoTo JunpSaki
                    Case 15 ' YMNK
                        mstrSQL_Head = mstrSQL_Head & " , "
                        mstrSQL_Group = mstrSQL_Group & " , "
                        GoTo JunpSaki
                End Select
                ' No comma is added for codes 3 and 7, which emit no column. None is added either
                ' for codes above C_ヒント other than 13. Every other code gets a comma in both head
                ' and GROUP BY.
                If ((i基本 = 3) Or (i基本 = 7)) = True Or (i基本 <= C_ヒント Or i基本 = 13) = False Then
                Else
                    mstrSQL_Head = mstrSQL_Head & " , "
                    mstrSQL_Group = mstrSQL_Group & " , "
                End If
            End If
JunpSaki:
            Select Case i基本
                Case 1
                    mstrSQL_Head = mstrSQL_Head & " NVL(A.S_DATE ,0 ) AS  " & mstr基本(i基本)
                    mstrSQL_Group = mstrSQL_Group & " A.S_DATE "

                Case 2
                    mstrSQL_Head = mstrSQL_Head & " NVL(Z.ZTTENPO ,0 ) AS  " & mstr基本(i基本)
                    mstrSQL_Group = mstrSQL_Group & " Z.ZTTENPO "

                ' Codes 3 and 7 add no column, which matches their skipped comma above.
                Case 3

                Case 4
                    mstrSQL_Head = mstrSQL_Head & " NVL(Z.ZCD,  0 ) AS " & mstr基本(i基本)
                    mstrSQL_Group = mstrSQL_Group & " Z.ZCD "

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

                ' Customer, store and code are taken from Z here, not from A, so the rows are
                ' grouped by the KAURKAN mapping.
                Case 13
                    mstrSQL_Head = mstrSQL_Head & " NVL(Z.ZKYAKU,  0 ) AS " & mstr基本(i基本)
                    mstrSQL_Group = mstrSQL_Group & " Z.ZKYAKU "
                Case 14 ' YMNK
                    mstrSQL_Head = mstrSQL_Head & " NVL(A.DATA2,  0 ) AS " & mstr基本(i基本)
                    mstrSQL_Group = mstrSQL_Group & " A.DATA2 "
                Case 15 ' YMNK
                    mstrSQL_Head = mstrSQL_Head & " NVL(A.DATA1,  0 ) AS " & mstr基本(i基本)
                    mstrSQL_Group = mstrSQL_Group & " A.DATA1 "
            End Select

        Next i

    End Sub

#End Region

#Region "subUR繰越残高_    Aを取得"

    ''' <summary>
    ''' Builds a variant of the balance query with no KMF join. The A helpers choose how Z is
    ''' joined, pick the grouping columns and add a single DATA1 total.
    ''' </summary>
    Private Sub subUR繰越残高_Aを取得(ByVal int取得 As Integer)
        mstrSQL = ""
        mstrSQL_Head = " SELECT "
        mstrSQL_Head = mstrSQL_Head & gParaヒント(eDenpyou.URTZT).strHinto
        mstrSQL_Item = ""
        mstrSQL_From = " FROM  URTZT A "

        mstrSQL_Where = " WHERE A.KAISYA = " & gintIni会社 & " AND A.DELDATE = 0 "
        mstrSQL_Where = mstrSQL_Where & "  AND A.KUBN = 0 AND  A.DKUBN = 100 "

        mstrSQL_Group = ""

        subTable_Chk_Clear()

        ' gblnKaurkanTenpoOff takes precedence. Only when it is False does gblnKAUTKAN_Date_OFF
        ' choose between the date-free join and the join that also matches store and date.
        If gblnKaurkanTenpoOff = True Then
            subUR繰越KAURKAN_ADD_A3()
        Else
            If gblnKAUTKAN_Date_OFF = True Then
                subUR繰越KAURKAN_ADD_A2()
            Else
                subUR繰越KAURKAN_ADD_A()
            End If
        End If
        subUR売掛_基本_A()

        sub売掛繰越_アイテム_A(int取得)

        mstrSQL = mstrSQL_Head & mstrSQL_Item & mstrSQL_From & mstrSQL_Where & mstrSQL_Group
    End Sub

    ''' <summary>
    ''' Joins A to KAURKAN rows for this company, store and terminal. Customer, store and SIMEDATE
    ''' must all match, and the customer code is compared directly, with no parent resolution.
    ''' </summary>
    Private Sub subUR繰越KAURKAN_ADD_A()
        mstrSQL_From = mstrSQL_From & " INNER JOIN ( "
        mstrSQL_From = mstrSQL_From & " SELECT Y.CD as ZKYAKU ,Y.TTENPO as ZTTENPO , Y.SIMEDATE as ZSIMEDATE FROM KAURKAN Y  "
        mstrSQL_From = mstrSQL_From & " WHERE Y.KAISYA = " & gintIni会社
        mstrSQL_From = mstrSQL_From & "   AND Y.TENPO  = " & gintIni店舗
        mstrSQL_From = mstrSQL_From & "   AND Y.TNMTNO = " & gintIni端末 & " ) Z"

        mstrSQL_From = mstrSQL_From & "  ON (     Z.ZTTENPO = A.TENPO "
        mstrSQL_From = mstrSQL_From & "       AND Z.ZKYAKU  = A.KYAKU "
        mstrSQL_From = mstrSQL_From & "       AND Z.ZSIMEDATE = A.S_DATE  ) "

    End Sub
    ''' <summary>
    ''' Z is keyed by customer only, and the date is fixed to the start of the range. DISTINCT keeps
    ''' one Z row per customer, however many KAURKAN rows it has.
    ''' </summary>
    Private Sub subUR繰越KAURKAN_ADD_A2()
        mstrSQL_From = mstrSQL_From & " INNER JOIN ( "
        mstrSQL_From = mstrSQL_From & " SELECT DISTINCT Y.CD as ZKYAKU FROM KAURKAN Y  "
        mstrSQL_From = mstrSQL_From & " WHERE Y.KAISYA = " & gintIni会社
        mstrSQL_From = mstrSQL_From & "   AND Y.TENPO  = " & gintIni店舗
        mstrSQL_From = mstrSQL_From & "   AND Y.TNMTNO = " & gintIni端末 & " ) Z"

        mstrSQL_From = mstrSQL_From & "  ON ( Z.ZKYAKU  = A.KYAKU ) "
        mstrSQL_Where = mstrSQL_Where & " AND A.S_DATE= " & gPara基本(eKihon.Jtuki).lngFrom
    End Sub
    ''' <summary>
    ''' Like subUR繰越KAURKAN_ADD_A, but without the store match: only customer and SIMEDATE link A to
    ''' Z.
    ''' </summary>
    Private Sub subUR繰越KAURKAN_ADD_A3()
        mstrSQL_From = mstrSQL_From & " INNER JOIN ( "
        mstrSQL_From = mstrSQL_From & " SELECT Y.CD as ZKYAKU, Y.SIMEDATE as ZSIMEDATE FROM KAURKAN Y  "
        mstrSQL_From = mstrSQL_From & " WHERE Y.KAISYA = " & gintIni会社
        mstrSQL_From = mstrSQL_From & "   AND Y.TENPO  = " & gintIni店舗
        mstrSQL_From = mstrSQL_From & "   AND Y.TNMTNO = " & gintIni端末 & " ) Z"

        mstrSQL_From = mstrSQL_From & "  ON ( Z.ZKYAKU  = A.KYAKU AND Z.ZSIMEDATE = A.S_DATE ) "
    End Sub
    ''' <summary>
    ''' Works like subUR売掛_基本, but reads store and customer from A rather than Z and has no codes 13
    ''' to 15. The EndsWith test is folded into the condition, so the first column after "GROUP BY"
    ''' never gets a comma.
    ''' </summary>
    Private Sub subUR売掛_基本_A()
        Dim i As Integer
        Dim i基本 As Integer

        For i = 0 To mintGROUP_Max

            i基本 = mintGroup(i)

            If i = 0 Then
                mstrSQL_Group = mstrSQL_Group & " GROUP BY  "
            Else
                If ((i基本 = 3) Or (i基本 = 7)) = True Or (i基本 <= C_ヒント Or i基本 = 13) = False Or mstrSQL_Group.EndsWith(" GROUP BY  ") Then
                Else
                    mstrSQL_Head = mstrSQL_Head & " , "
                    mstrSQL_Group = mstrSQL_Group & " , "
                End If
            End If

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
                    ' With gblnUseJUTZT, the selected value is shifted down by 10 (KUBN 12 shows
                    ' as 2), while GROUP BY still uses the raw KUBN. The grouping is therefore
                    ' unchanged.
                    If gblnUseJUTZT = True Then
                        mstrSQL_Head = mstrSQL_Head & " NVL(A.KUBN - 10,  0 ) AS " & mstr基本(i基本)
                    Else
                        mstrSQL_Head = mstrSQL_Head & " NVL(A.KUBN,  0 ) AS " & mstr基本(i基本)
                    End If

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

    ''' <summary>
    ''' Adds one column, the total of DATA1, only when the Jo detail flag is set. Coalesce here does
    ''' what NVL does elsewhere.
    ''' </summary>
    Private Sub sub売掛繰越_アイテム_A(ByVal int取得 As Integer)

        Dim str項目 As String
        Dim str項目名 As String
        str項目 = mstr取得(int取得)

        If gPara明細(eMeisai.Jo).blnGetFlag = True Then
            str項目名 = str項目 & mstr明細(eMeisai.Jo)
            mstrSQL_Item = mstrSQL_Item & " ,+SUM(Coalesce(A.DATA1 ,0 ))　AS " & str項目名
        End If

    End Sub


#End Region

#Region "売掛の伝票合計を取得"
    ''' <summary>
    ''' Builds the slip-total query over URTZT, with customers limited to the Z list built by
    ''' sub売掛明細_From. Its order is: grouping columns, Z, item columns, then filters.
    ''' </summary>
    Private Sub sub売掛の伝票合計を取得(ByVal int取得 As Integer)
        mstrSQL = ""
        mstrSQL_Head = " SELECT "
        mstrSQL_Head = mstrSQL_Head & gParaヒント(eDenpyou.URTZT).strHinto
        mstrSQL_Item = ""
        mstrSQL_From = " FROM  URTZT A "

        mstrSQL_Where = " WHERE A.KAISYA = " & gintIni会社 & " AND A.DELDATE = 0 "
        ' The base DKUBN list is 3 and 30 to 40. gblnContainDkubn4 adds 4, and gblnDkubn0_Get adds
        ' 0, so with both flags set the list is 0, 3, 4 and 30 to 40.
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

        mstrSQL_Group = ""

        subTable_Chk_Clear()

        sub売掛_基本()

        sub売掛明細_From()

        sub売掛_アイテム(int取得)

        sub売掛_Where()

        mstrSQL = mstrSQL_Head & mstrSQL_Item & mstrSQL_From & mstrSQL_Where & mstrSQL_Group

    End Sub

    ''' <summary>
    ''' Builds Z as the list of KMF customer codes with KAKFLG 0 for this company. It is filtered by
    ''' the parent-resolved customer range and, when flagged, by customer class. A.KYAKU is always
    ''' tied to Z, so Z filters the customers and never multiplies the rows.
    ''' </summary>
    Private Sub sub売掛明細_From()

        mstrSQL_From = mstrSQL_From & " ,( SELECT  "
        mstrSQL_From = mstrSQL_From & "  NVL(X.CD,0 ) AS ZKYAKU "
        mstrSQL_From = mstrSQL_From & "  FROM KMF X "
        mstrSQL_From = mstrSQL_From & " WHERE X.KAISYA = " & gintIni会社
        mstrSQL_From = mstrSQL_From & "   AND X.KAKFLG = 0 "

        With gPara基本(eKihon.Kyaku)
            ' The customer filter is always applied to the parent-resolved code, even when its
            ' blnWhereFlag is off. For example, From 100 To 100 also keeps child customers whose
            ' UOYACD is 100.
            If .lngFrom = .lngTo Then
                mstrSQL_From = mstrSQL_From _
                                & "  AND DECODE(NVL(X.UOYACD,0),0,NVL(X.CD,0),NVL(X.UOYACD,0)) = " & .lngFrom

            Else
                ' A customer range starting at 0 and reaching 999999 or more adds no filter. The
                ' customer class test below uses 99999 as its limit.
                If .lngFrom = 0 And .lngTo >= 999999 Then
                Else
                    mstrSQL_From = mstrSQL_From & "  AND DECODE(NVL(X.UOYACD,0),0,NVL(X.CD,0),NVL(X.UOYACD,0)) " _
                                    & "BETWEEN " & .lngFrom & " AND " & .lngTo
                End If
            End If
        End With

        With gPara基本(eKihon.km客区分)
            If .blnWhereFlag = True Then
                If .lngFrom = .lngTo Then
                    mstrSQL_From = mstrSQL_From _
                                    & "  AND  X.KYAKUKUBN = " & .lngFrom

                Else
                    If .lngFrom = 0 And .lngTo >= 99999 Then
                    Else
                        mstrSQL_From = mstrSQL_From & "  AND  X.KYAKUKUBN " _
                                        & " BETWEEN " & .lngFrom & " AND " & .lngTo
                    End If
                End If
            End If
        End With

        mstrSQL_From = mstrSQL_From & "　GROUP BY X.CD "
        mstrSQL_From = mstrSQL_From & "  ) Z "
        mstrSQL_Where = mstrSQL_Where & "  AND  A.KYAKU = Z.ZKYAKU "

    End Sub
    ''' <summary>
    ''' Same item mapping as subUR売掛残高_アイテム, except that index 1 emits nothing. Index 7 here also
    ''' counts DKUBN 4 when gblnContainDkubn4 is set.
    ''' </summary>
    Private Sub sub売掛_アイテム(ByVal int取得 As Integer)

        Dim i As Integer
        Dim str項目 As String
        Dim str項目名 As String
        str項目 = mstr取得(int取得)

        i = 1
        Do
            If gPara明細(i).blnGetFlag = True Then
                str項目名 = str項目 & mstr明細(i)

                Select Case i
                    Case 1
                    Case 2
                    Case 3
                        If gblnContainDkubn4 Then
                            mstrSQL_Item = mstrSQL_Item & " , +SUM(DECODE (A.KUBN ,2 ,DECODE(A.DKUBN,3,NVL(A.DATA1,0 ),4,NVL(A.DATA1,0 ),0),0)) AS " & str項目名
                        Else
                            mstrSQL_Item = mstrSQL_Item & " , +SUM(DECODE (A.KUBN ,2 ,DECODE(A.DKUBN,3,NVL(A.DATA1,0 ),0),0)) AS " & str項目名
                        End If

                    Case 4
                        mstrSQL_Item = mstrSQL_Item & " , +SUM(DECODE (A.DKUBN ,0,NVL(A.DATA10 ,0 ),0)) AS " & str項目名

                    Case 5
                    Case 6
                    Case 7
                        If gblnContainDkubn4 Then
                            mstrSQL_Item = mstrSQL_Item & " , +SUM(DECODE (A.KUBN ,1 ,DECODE(A.DKUBN,3,NVL(A.DATA1,0 ),4,NVL(A.DATA1,0 ),0),0)) AS " & str項目名
                        Else
                            mstrSQL_Item = mstrSQL_Item & " , +SUM(DECODE (A.KUBN ,1 ,DECODE(A.DKUBN,3,NVL(A.DATA1,0 ),0),0)) AS " & str項目名
                        End If

                    Case 8
                        mstrSQL_Item = mstrSQL_Item & " , +SUM(DECODE (A.KUBN ,30,NVL(A.DATA1 ,0 ),0)) AS " & str項目名

                    Case 16
                        mstrSQL_Item = mstrSQL_Item & " , MIN(NVL(A.MEMO1  ,' ')) AS " & str項目名
                    Case 17
                        mstrSQL_Item = mstrSQL_Item & " , MIN(NVL(A.MEMO2  ,' ')) AS " & str項目名

                    Case 20
                        mstrSQL_Item = mstrSQL_Item & " , +SUM( NVL(A.DATA10, 0)) "
                        mstrSQL_Item = mstrSQL_Item & "   +SUM( NVL(A.DATA11, 0)) AS " & str項目名

                    Case 25
                        mstrSQL_Item = mstrSQL_Item & " , +SUM( NVL(A.DATA7, 0) ) AS " & str項目名

                    Case 26
                        mstrSQL_Item = mstrSQL_Item & " , +SUM( NVL(A.DATA8, 0) ) AS " & str項目名
                    Case 27
                        mstrSQL_Item = mstrSQL_Item & " , +SUM( NVL(A.DATA9, 0) ) AS " & str項目名

                End Select
            End If
            i = i + 1
        Loop Until i > C_明細

    End Sub

    ''' <summary>
    ''' Reads basic parameters 1 to C_基本 and adds date and store filters to the WHERE clause when
    ''' each one's blnWhereFlag is set.
    ''' </summary>
    Private Sub sub売掛_Where()

        Dim i As Integer

        i = 1
        Do
            With gPara基本(i)

                If .blnWhereFlag = True Then
                    Select Case i
                        Case 5
                        Case 6

                        Case 1
                            If .lngFrom = .lngTo Then
                                mstrSQL_Where = mstrSQL_Where _
                                                & "  AND  A.S_DATE = " & .lngFrom

                            Else
                                ' A date range from 0 up to 99999999 or more adds no filter.
                                ' Otherwise a single value gives equality and a range gives
                                ' BETWEEN.
                                If .lngFrom = 0 And .lngTo >= 99999999 Then
                                Else
                                    mstrSQL_Where = mstrSQL_Where & "  AND  A.S_DATE" _
                                                    & " BETWEEN " & .lngFrom & " AND " & .lngTo
                                End If
                            End If
                        Case 2
                            If .lngFrom = .lngTo Then
                                mstrSQL_Where = mstrSQL_Where _
                                                & "  AND  A.TENPO = " & .lngFrom

                            Else
                                If .lngFrom = 0 And .lngTo >= 99999 Then
                                Else
                                    mstrSQL_Where = mstrSQL_Where & "  AND  A.TENPO" _
                                                    & " BETWEEN " & .lngFrom & " AND " & .lngTo
                                End If
                            End If
                        Case 3

                        ' This adds the same equality that sub売掛明細_From puts in the WHERE clause,
                        ' and it names Z, so that subquery must already be in the FROM text.
                        Case 4
                            mstrSQL_Where = mstrSQL_Where _
                                            & "  AND  A.KYAKU = Z.ZKYAKU "

                    End Select
                End If
            End With

            i = i + 1
        Loop Until i > C_基本

    End Sub
#End Region

#Region "mFrmKaurkan2〜19A,Juzt"
    ''' <summary>
    ''' Builds the line-detail query. URTZM rows (alias A) are matched to their URTZT header rows
    ''' (alias B), and the header's DKUBN decides which lines are kept.
    ''' </summary>
    Private Sub sub売掛の伝票明細を取得(ByVal int取得 As Integer)
        mstrSQL = ""
        mstrSQL_Head = " SELECT "
        mstrSQL_Head = mstrSQL_Head & gParaヒント(eDenpyou.URTZM).strHinto
        mstrSQL_Item = ""
        mstrSQL_From = " FROM  URTZM A , URTZT B "

        mstrSQL_Where = " WHERE A.KAISYA = " & gintIni会社 & " AND A.DELDATE = 0 "

        ' Only lines with KUBN 1 or 2 and MKUBN 0 or 1 are read.
        mstrSQL_Where = mstrSQL_Where & "  AND A.KUBN IN ( 1 , 2 )"
        mstrSQL_Where = mstrSQL_Where & "  AND A.MKUBN IN ( 0 , 1 )"

        ' Matching on all seven key columns ties each line to exactly its own header, so each
        ' header's DKUBN filters its own lines.
        mstrSQL_Where = mstrSQL_Where & "  AND A.KAISYA = B.KAISYA "
        mstrSQL_Where = mstrSQL_Where & "  AND A.S_DATE = B.S_DATE "
        mstrSQL_Where = mstrSQL_Where & "  AND A.TENPO  = B.TENPO "
        mstrSQL_Where = mstrSQL_Where & "  AND A.REGNO  = B.REGNO "
        mstrSQL_Where = mstrSQL_Where & "  AND A.KUBN   = B.KUBN "
        mstrSQL_Where = mstrSQL_Where & "  AND A.KYAKU  = B.KYAKU "
        mstrSQL_Where = mstrSQL_Where & "  AND A.DENP   = B.DENP "

        ' The DKUBN test is made on the header B, because line rows are filtered through their
        ' slip's DKUBN (3, or 3 and 4 when gblnContainDkubn4 is set).
        If gblnContainDkubn4 Then
            mstrSQL_Where = mstrSQL_Where & "  AND B.DKUBN IN (3, 4) "
        Else
            mstrSQL_Where = mstrSQL_Where & "  AND 3        = B.DKUBN "
        End If


        mstrSQL_Group = ""


        subTable_Chk_Clear()

        sub売掛_基本()

        sub売掛明細_From()

        sub売掛_明細(int取得)

        sub売掛_Where()

        mstrSQL = mstrSQL_Head & mstrSQL_Item & mstrSQL_From & mstrSQL_Where

    End Sub

#End Region

End Class
