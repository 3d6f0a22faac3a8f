' Builds Oracle SELECT statements for a payables/receivables detail form, runs them, and gathers
' the results in one DataTable. It also provides write helpers that run statements under the
' form's Oracle transaction. subMain_Syori walks each requested retrieval number and calls the
' builder for that number. Each builder assembles the form fields mstrSQL_Head, mstrSQL_Item,
' mstrSQL_From, mstrSQL_Where and mstrSQL_Group through small appending helpers, then joins them
' into mstrSQL. fncDATA_Get executes that string and loads the rows into mdtb明細. subGROUP_Get has
' to run before any builder, because the grouping-column builder reads the mintGroup and
' mintGROUP_Max values it fills.
Imports clsCommDB
Imports clsKMF
Imports clsSNAME
Imports Oracle.DataAccess.Client
Partial Public Class mFrm買掛売掛明細
    Inherits System.Windows.Forms.Form

    '共通変数

    '処理変数


    Private Sub subKA残高_アイテム(ByVal int取得 As Integer)

        ' Appends one aggregated column per flagged detail item to mstrSQL_Item, totalling rows of
        ' alias A by their KUBN code. gblnBudumi switches every amount between the
        ' TSKKEIN/TAXSKKIN/SZEI_TAISYO_SK columns and the TKKEIN/TAXKKIN/SZEI_TAISYO_K columns.
        ' Each piece starts with " ,", so at least one column must already sit in the select list
        ' ahead of it. VB does not fall through from an empty Case into the next one, so detail
        ' numbers with an empty Case add nothing.
        Dim intCnt As Integer
        Dim str親項目名 As String = Me.mstr取得(int取得)

        For intCnt = 1 To C_明細  '変更 '明細終わり迄 
            If gPara明細(intCnt).blnGetFlag = True Then
                ' The alias is the retrieval prefix followed by the detail suffix, which keeps
                ' columns from different retrievals apart once their rows are loaded into the same
                ' table.
                Dim str項目名 As String = str親項目名 & Me.mstr明細(intCnt)
                ' Detail 1 is the net figure and equals details 2 + 3 + 4 − 6 taken from the same
                ' gblnBudumi branch. It sums the amounts of KUBN 1 and 21 (detail 2) and of KUBN
                ' 2, 23 and 3 (detail 3), adds the taxes of KUBN 1, 2, 3, 20 and 29 (detail 4),
                ' and subtracts SKEI of KUBN 30–39 (detail 6). Editing one of these cases without
                ' the others breaks that balance.
                Select Case intCnt
                    Case 1
                        If gblnBudumi = True Then
                            ' DECODE yields the column only for rows with the given KUBN and 0 for
                            ' all others, and NVL turns NULL into 0, so each SUM covers just one
                            ' kind. For example, a row with KUBN 2, TSKKEIN 100 and TAXSKKIN 8
                            ' adds 108 to this column and nothing to the KUBN 1 or 3 terms.
                            Me.mstrSQL_Item = Me.mstrSQL_Item & " ,+SUM(DECODE (A.KUBN ,1 ,NVL(A.TSKKEIN  ,0 ),0)) " & _
                                                              "  +SUM(DECODE (A.KUBN ,1 ,NVL(A.TAXSKKIN ,0 ),0)) " & _
                                                              "  +SUM(DECODE (A.KUBN ,2 ,NVL(A.TSKKEIN  ,0 ),0)) " & _
                                                              "  +SUM(DECODE (A.KUBN ,2 ,NVL(A.TAXSKKIN ,0 ),0)) " & _
                                                              "  +SUM(DECODE (A.KUBN ,3 ,NVL(A.TSKKEIN  ,0 ),0)) " & _
                                                              "  +SUM(DECODE (A.KUBN ,3 ,NVL(A.TAXSKKIN ,0 ),0)) " & _
                                                              "  +SUM(DECODE (A.KUBN ,20,NVL(A.TAXSKKIN ,0 ),0)) " & _
                                                              "  +SUM(DECODE (A.KUBN ,21 ,NVL(A.TSKKEIN  ,0 ),0)) " & _
                                                              "  +SUM(DECODE (A.KUBN ,23 ,NVL(A.TSKKEIN  ,0 ),0)) " & _
                                                              "  +SUM(DECODE (A.KUBN ,29 ,NVL(A.TAXSKKIN ,0 ),0)) " & _
                                                              "  -SUM(DECODE (A.KUBN ,30,NVL(A.SKEI   ,0 ),0)) " & _
                                                              "  -SUM(DECODE (A.KUBN ,31,NVL(A.SKEI   ,0 ),0)) " & _
                                                              "  -SUM(DECODE (A.KUBN ,32,NVL(A.SKEI   ,0 ),0)) " & _
                                                              "  -SUM(DECODE (A.KUBN ,33,NVL(A.SKEI   ,0 ),0)) " & _
                                                              "  -SUM(DECODE (A.KUBN ,34,NVL(A.SKEI   ,0 ),0)) " & _
                                                              "  -SUM(DECODE (A.KUBN ,35,NVL(A.SKEI   ,0 ),0)) " & _
                                                              "  -SUM(DECODE (A.KUBN ,36,NVL(A.SKEI   ,0 ),0)) " & _
                                                              "  -SUM(DECODE (A.KUBN ,37,NVL(A.SKEI   ,0 ),0)) " & _
                                                              "  -SUM(DECODE (A.KUBN ,38,NVL(A.SKEI   ,0 ),0)) " & _
                                                              "  -SUM(DECODE (A.KUBN ,39,NVL(A.SKEI   ,0 ),0)) AS " & str項目名
                        Else
                            ' Same formula as the branch above, built on TKKEIN and TAXKKIN
                            ' instead.
                            Me.mstrSQL_Item = Me.mstrSQL_Item & " ,+SUM(DECODE (A.KUBN ,1 ,NVL(A.TKKEIN  ,0 ),0)) " & _
                                                              "  +SUM(DECODE (A.KUBN ,1 ,NVL(A.TAXKKIN ,0 ),0)) " & _
                                                              "  +SUM(DECODE (A.KUBN ,2 ,NVL(A.TKKEIN  ,0 ),0)) " & _
                                                              "  +SUM(DECODE (A.KUBN ,2 ,NVL(A.TAXKKIN ,0 ),0)) " & _
                                                              "  +SUM(DECODE (A.KUBN ,3 ,NVL(A.TKKEIN  ,0 ),0)) " & _
                                                              "  +SUM(DECODE (A.KUBN ,3 ,NVL(A.TAXKKIN ,0 ),0)) " & _
                                                              "  +SUM(DECODE (A.KUBN ,20,NVL(A.TAXKKIN ,0 ),0)) " & _
                                                              "  +SUM(DECODE (A.KUBN ,21 ,NVL(A.TKKEIN  ,0 ),0)) " & _
                                                              "  +SUM(DECODE (A.KUBN ,23 ,NVL(A.TKKEIN  ,0 ),0)) " & _
                                                              "  +SUM(DECODE (A.KUBN ,29 ,NVL(A.TAXKKIN ,0 ),0)) " & _
                                                              "  -SUM(DECODE (A.KUBN ,30,NVL(A.SKEI   ,0 ),0)) " & _
                                                              "  -SUM(DECODE (A.KUBN ,31,NVL(A.SKEI   ,0 ),0)) " & _
                                                              "  -SUM(DECODE (A.KUBN ,32,NVL(A.SKEI   ,0 ),0)) " & _
                                                              "  -SUM(DECODE (A.KUBN ,33,NVL(A.SKEI   ,0 ),0)) " & _
                                                              "  -SUM(DECODE (A.KUBN ,34,NVL(A.SKEI   ,0 ),0)) " & _
                                                              "  -SUM(DECODE (A.KUBN ,35,NVL(A.SKEI   ,0 ),0)) " & _
                                                              "  -SUM(DECODE (A.KUBN ,36,NVL(A.SKEI   ,0 ),0)) " & _
                                                              "  -SUM(DECODE (A.KUBN ,37,NVL(A.SKEI   ,0 ),0)) " & _
                                                              "  -SUM(DECODE (A.KUBN ,38,NVL(A.SKEI   ,0 ),0)) " & _
                                                              "  -SUM(DECODE (A.KUBN ,39,NVL(A.SKEI   ,0 ),0)) AS " & str項目名
                        End If

                    ' Detail 2 takes amounts only, with no tax, from KUBN 1 and 21.
                    Case 2
                        If gblnBudumi = True Then
                            Me.mstrSQL_Item = Me.mstrSQL_Item & " ,+SUM(DECODE (A.KUBN ,1 ,NVL(A.TSKKEIN ,0 ),0))  " & _
                                                             "  +SUM(DECODE (A.KUBN ,21 ,NVL(A.TSKKEIN  ,0 ),0)) AS " & str項目名
                        Else
                            Me.mstrSQL_Item = Me.mstrSQL_Item & " ,+SUM(DECODE (A.KUBN ,1 ,NVL(A.TKKEIN ,0 ),0))  " & _
                                                             "  +SUM(DECODE (A.KUBN ,21 ,NVL(A.TKKEIN  ,0 ),0)) AS " & str項目名
                        End If
                    ' Detail 3 takes amounts only from KUBN 2, 23 and 3.
                    Case 3
                        If gblnBudumi = True Then
                            Me.mstrSQL_Item = Me.mstrSQL_Item & " ,+SUM(DECODE (A.KUBN ,2 ,NVL(A.TSKKEIN ,0 ),0)) " & _
                                                             "  +SUM(DECODE (A.KUBN ,23 ,NVL(A.TSKKEIN  ,0 ),0)) " & _
                                                             "  +SUM(DECODE (A.KUBN ,3 ,NVL(A.TSKKEIN ,0 ),0)) AS " & str項目名
                        Else
                            Me.mstrSQL_Item = Me.mstrSQL_Item & " ,+SUM(DECODE (A.KUBN ,2 ,NVL(A.TKKEIN ,0 ),0)) " & _
                                                             "  +SUM(DECODE (A.KUBN ,23 ,NVL(A.TKKEIN  ,0 ),0)) " & _
                                                             "  +SUM(DECODE (A.KUBN ,3 ,NVL(A.TKKEIN ,0 ),0)) AS " & str項目名
                        End If
                    ' Detail 4 is tax only, over KUBN 1, 2, 3, 20 and 29, the same tax terms
                    ' detail 1 adds.
                    Case 4
                        If gblnBudumi = True Then
                            Me.mstrSQL_Item = Me.mstrSQL_Item & " ,+SUM(DECODE (A.KUBN ,1 ,NVL(A.TAXSKKIN ,0 ),0)) " & _
                                                             "  +SUM(DECODE (A.KUBN ,2 ,NVL(A.TAXSKKIN ,0 ),0)) " & _
                                                             "  +SUM(DECODE (A.KUBN ,20,NVL(A.TAXSKKIN ,0 ),0)) " & _
                                                             "  +SUM(DECODE (A.KUBN ,29 ,NVL(A.TAXSKKIN ,0 ),0)) " & _
                                                             "  +SUM(DECODE (A.KUBN ,3 ,NVL(A.TAXSKKIN ,0 ),0)) AS " & str項目名
                        Else
                            Me.mstrSQL_Item = Me.mstrSQL_Item & " ,+SUM(DECODE (A.KUBN ,1 ,NVL(A.TAXKKIN ,0 ),0)) " & _
                                                             "  +SUM(DECODE (A.KUBN ,2 ,NVL(A.TAXKKIN ,0 ),0)) " & _
                                                             "  +SUM(DECODE (A.KUBN ,20,NVL(A.TAXKKIN ,0 ),0)) " & _
                                                             "  +SUM(DECODE (A.KUBN ,29 ,NVL(A.TAXKKIN ,0 ),0)) " & _
                                                             "  +SUM(DECODE (A.KUBN ,3 ,NVL(A.TAXKKIN ,0 ),0)) AS " & str項目名
                        End If
                    ' Detail 5 and details 7 to 14 append no column.
                    Case 5 ' 前回残高+仮払金ＫＯＩＮ
                    Case 6
                        ' Detail 6 adds SKEI for KUBN 30–39 with a plus sign. These are the terms
                        ' detail 1 subtracts, and SKEI has no gblnBudumi alternative, so there is
                        ' no branch here.
                        Me.mstrSQL_Item = Me.mstrSQL_Item & " ,+SUM(DECODE (A.KUBN ,30,NVL(A.SKEI   ,0 ),0)) " & _
                                                          "  +SUM(DECODE (A.KUBN ,31,NVL(A.SKEI   ,0 ),0)) " & _
                                                          "  +SUM(DECODE (A.KUBN ,32,NVL(A.SKEI   ,0 ),0)) " & _
                                                          "  +SUM(DECODE (A.KUBN ,33,NVL(A.SKEI   ,0 ),0)) " & _
                                                          "  +SUM(DECODE (A.KUBN ,34,NVL(A.SKEI   ,0 ),0)) " & _
                                                          "  +SUM(DECODE (A.KUBN ,35,NVL(A.SKEI   ,0 ),0)) " & _
                                                          "  +SUM(DECODE (A.KUBN ,36,NVL(A.SKEI   ,0 ),0)) " & _
                                                          "  +SUM(DECODE (A.KUBN ,37,NVL(A.SKEI   ,0 ),0)) " & _
                                                          "  +SUM(DECODE (A.KUBN ,38,NVL(A.SKEI   ,0 ),0)) " & _
                                                          "  +SUM(DECODE (A.KUBN ,39,NVL(A.SKEI   ,0 ),0)) AS " & str項目名
                    Case 7
                    Case 8
                    Case 9
                    Case 10
                    Case 11
                    Case 12
                    Case 13
                    Case 14
                    ' Detail 15 totals only KUBN 1, 2 and 3, reading SZEI_TAISYO_SK or
                    ' SZEI_TAISYO_K according to gblnBudumi.
                    Case 15 ' 対象額残高 2014.12.03
                        If gblnBudumi = True Then
                            Me.mstrSQL_Item = Me.mstrSQL_Item & " ,+SUM(DECODE (A.KUBN ,1 ,NVL(A.SZEI_TAISYO_SK ,0 ),0)) " & _
                                                              "  +SUM(DECODE (A.KUBN ,2 ,NVL(A.SZEI_TAISYO_SK ,0 ),0)) " & _
                                                              "  +SUM(DECODE (A.KUBN ,3 ,NVL(A.SZEI_TAISYO_SK ,0 ),0)) AS " & str項目名

                        Else
                            Me.mstrSQL_Item = Me.mstrSQL_Item & " ,+SUM(DECODE (A.KUBN ,1 ,NVL(A.SZEI_TAISYO_K ,0 ),0)) " & _
                                                              "  +SUM(DECODE (A.KUBN ,2 ,NVL(A.SZEI_TAISYO_K ,0 ),0)) " & _
                                                              "  +SUM(DECODE (A.KUBN ,3 ,NVL(A.SZEI_TAISYO_K ,0 ),0)) AS " & str項目名

                        End If

                End Select
            End If
        Next
    End Sub
    Private Sub subKA残高明細_アイテム(ByVal int取得 As Integer)

        ' Appends row-level columns for a detail listing, using no SUM, so each value comes
        ' straight from one row of alias A. Only details 15 and 39–42 add a column; every other
        ' flagged detail adds nothing.
        Dim intCnt As Integer
        Dim str親項目名 As String = Me.mstr取得(int取得)

        For intCnt = 1 To C_明細  '変更 '明細終わり迄 
            If gPara明細(intCnt).blnGetFlag = True Then
                Dim str項目名 As String = str親項目名 & Me.mstr明細(intCnt)
                Select Case intCnt
                    Case 1 ' 前回残高
                    Case 2 ' 当月仕入
                    Case 3 '仮払金ＫＯＩＮ
                    Case 4
                    Case 5
                    Case 6
                    Case 7 '相殺
                    Case 8
                    Case 9
                    Case 10
                    Case 11
                    Case 12
                    Case 13
                    Case 14
                    Case 15
                        ' KKEI shows only when TAXKUBN is 0 and becomes 0 otherwise. COALESCE also
                        ' turns a NULL KKEI into 0.
                        Me.mstrSQL_Item = Me.mstrSQL_Item & " ,CASE A.TAXKUBN WHEN 0 THEN COALESCE(A.KKEI ,0 ) ELSE 0 END AS " & str項目名

                    Case 16
                    Case 17
                    Case 18
                    Case 19
                    Case 20
                    Case 21
                    Case 22
                    Case 23
                    Case 24
                    Case 25
                    Case 26
                    Case 27
                    Case 28
                    Case 29
                    Case 30
                    Case 31
                    Case 32
                    Case 33
                    Case 34
                    Case 35
                    Case 36
                    Case 37
                    Case 38
                    Case 39
                        ' Only Case 39 carries this statement; the empty Cases 16–38 above it add
                        ' nothing. This column and the next three put the alias directly after the
                        ' expression without AS, which Oracle accepts.
                        Me.mstrSQL_Item = Me.mstrSQL_Item & " ,COALESCE(A.TAXNO ,0 ) " & str項目名
                    Case 40 ' 消費税率
                        Me.mstrSQL_Item = Me.mstrSQL_Item & " ,COALESCE(A.TAXRATE ,0 ) " & str項目名
                    Case 41 ' 今回消費税率
                        Me.mstrSQL_Item = Me.mstrSQL_Item & " ,COALESCE(A.TAXNO_D ,0 ) " & str項目名
                    Case 42
                        Me.mstrSQL_Item = Me.mstrSQL_Item & " ,COALESCE(A.TAXRATE_D ,0 ) " & str項目名
                End Select
            End If
        Next
    End Sub

    ''' <summary>
    ''' Builds the complete carry-forward balance query into mstrSQL from non-deleted rows (DELDATE
    ''' 0) with KUBN 0 for the configured company. Call order matters here. The head must exist
    ''' before subKA買掛_基本 appends grouping columns to it. subKA繰越KAURKAN_ADD must come before that,
    ''' because those columns read Z.ZTTENPO and Z.ZSIIRE.
    ''' </summary>
    Private Sub subKA繰越残高を取得(ByVal int取得 As Integer)

        Me.mstrSQL = ""
        Me.mstrSQL_Head = " SELECT "
        ' The hint text from slot 7 sits directly after SELECT, ahead of every column.
        Me.mstrSQL_Head = Me.mstrSQL_Head & Me.gParaヒント(7).strHinto
        Me.mstrSQL_Item = ""
        Me.mstrSQL_From = " FROM  SITZT A "
        Me.mstrSQL_Where = " WHERE " & gintIni会社 & " = A.KAISYA "
        Me.mstrSQL_Where = Me.mstrSQL_Where & "  AND 0 = A.DELDATE "
        Me.mstrSQL_Where = Me.mstrSQL_Where & "  AND 0 = A.KUBN "
        Me.mstrSQL_Group = ""
        ' Clears the join flags, so flags set while building the previous retrieval's query do not
        ' carry into this one.
        Call subTable_Chk_Clear()
        Call subKA繰越KAURKAN_ADD()
        Call subKA買掛_基本()
        Call sub買掛繰越_アイテム(int取得)

        ' The item columns come after the head, so grouping columns lead the select list and each
        ' item's leading comma separates it from them.
        Me.mstrSQL = Me.mstrSQL_Head & Me.mstrSQL_Item & Me.mstrSQL_From & Me.mstrSQL_Where & Me.mstrSQL_Group

    End Sub


    ''' <summary>
    ''' Joins a derived table Z holding the KAURKAN rows for this company, store and terminal. The
    ''' join is a comma join with plain WHERE conditions and no (+) markers, so it acts as an inner
    ''' join: a row of A survives only if its partner code, store and date match a row of Z.
    ''' </summary>
    Private Sub subKA繰越KAURKAN_ADD()

        Me.mstrSQL_From = Me.mstrSQL_From & " ,(SELECT Y.CD as ZSIIRE ,Y.TTENPO as ZTTENPO , Y.SIMEDATE as ZSIMEDATE FROM KAURKAN Y  "
        Me.mstrSQL_From = Me.mstrSQL_From & " WHERE Y.KAISYA = " & gintIni会社
        Me.mstrSQL_From = Me.mstrSQL_From & "   AND Y.TENPO  = " & gintIni店舗
        Me.mstrSQL_From = Me.mstrSQL_From & "   AND Y.TNMTNO = " & gintIni端末 & " ) Z"

        ' With gbln帳合Type False the partner code is matched against A.SIIRE; otherwise it is
        ' matched against A.CYOUAI.
        If gbln帳合Type = False Then
            Me.mstrSQL_Where = Me.mstrSQL_Where & "  AND  Z.ZSIIRE  = A.SIIRE "
        Else
            Me.mstrSQL_Where = Me.mstrSQL_Where & "  AND  Z.ZSIIRE  = A.CYOUAI "
        End If
        Me.mstrSQL_Where = Me.mstrSQL_Where & "  AND  Z.ZTTENPO = A.TENPO "
        ' Normally each row's date must equal the SIMEDATE of its matching KAURKAN row. With
        ' gblnKAUTKAN_Date_OFF set, every row must instead carry the single From value of the
        ' eKihon.Jtuki basic setting.
        If gblnKAUTKAN_Date_OFF = False Then
            Me.mstrSQL_Where = Me.mstrSQL_Where & " AND Z.ZSIMEDATE = A.DDATE "
        Else
            Me.mstrSQL_Where = Me.mstrSQL_Where & " AND " & Me.gPara基本(eKihon.Jtuki).lngFrom & " = A.DDATE "
        End If

    End Sub

    ''' <summary>
    ''' Writes the grouping columns into both the select head and the GROUP BY clause, walking group
    ''' positions 0 through mintGROUP_Max as filled by subGROUP_Get. mintGroup maps each position to
    ''' a basic-item number, and the Select Case turns that number into a column. When mintGROUP_Max
    ''' is -1 the loop does not run, mstrSQL_Group stays empty and the query has no GROUP BY.
    ''' </summary>
    Private Sub subKA買掛_基本()

        Dim intCnt As Integer
        Dim intNum As Integer
        For intCnt = 0 To Me.mintGROUP_Max

            intNum = mintGroup(intCnt)
            '97：計算列は対象外
            If intCnt = 0 Then
                Me.mstrSQL_Group = Me.mstrSQL_Group & " GROUP BY  "
            Else
                '顧客はずす
                If intNum = eKihon.Kyaku Or intNum = eKihon.km客区分 Or intNum > C_顧客 Then
                    GoTo NEXT_LOOP
                ElseIf Not Me.mstrSQL_Group.EndsWith(" GROUP BY  ") Then
                    Me.mstrSQL_Head = Me.mstrSQL_Head & " , "
                    Me.mstrSQL_Group = Me.mstrSQL_Group & " , "

                End If
            End If

            Select Case intNum
                Case 1  '日付
                    Me.mstrSQL_Head = Me.mstrSQL_Head & " NVL(A.DDATE ,0 ) AS  " & mstr基本(intNum)
                    Me.mstrSQL_Group = Me.mstrSQL_Group & " A.DDATE "
                Case 2  '店舗
                    ' Store and supplier are read from the derived table Z, not from A, so Z must
                    ' already be in the FROM list.
                    Me.mstrSQL_Head = Me.mstrSQL_Head & " NVL(Z.ZTTENPO ,0 ) AS  " & mstr基本(intNum)
                    Me.mstrSQL_Group = Me.mstrSQL_Group & " Z.ZTTENPO "
                Case 3  '仕入先
                    Me.mstrSQL_Head = Me.mstrSQL_Head & " NVL(Z.ZSIIRE,  0 ) AS " & mstr基本(intNum)  '買掛用
                    Me.mstrSQL_Group = Me.mstrSQL_Group & " Z.ZSIIRE "
                ' Items 4, 11 and 13–25 add no column.
                Case 4  '顧客
                Case 5
                    Me.mstrSQL_Head = Me.mstrSQL_Head & " NVL(A.KUBN,  0 ) AS " & mstr基本(intNum)
                    Me.mstrSQL_Group = Me.mstrSQL_Group & " A.KUBN "
                Case 6
                    Me.mstrSQL_Head = Me.mstrSQL_Head & " NVL(A.DENP,  0 ) AS " & mstr基本(intNum)
                    Me.mstrSQL_Group = Me.mstrSQL_Group & " A.DENP "
                Case 7
                    Me.mstrSQL_Head = Me.mstrSQL_Head & " NVL(A.SEQ ,  0 ) AS " & mstr基本(intNum)
                    Me.mstrSQL_Group = Me.mstrSQL_Group & " A.SEQ "
                Case 8
                    Me.mstrSQL_Head = Me.mstrSQL_Head & " NVL(A.DKUBN ,  0 ) AS " & mstr基本(intNum)
                    Me.mstrSQL_Group = Me.mstrSQL_Group & " A.DKUBN "
                Case 9
                    Me.mstrSQL_Head = Me.mstrSQL_Head & " NVL(A.REGNO ,  0 ) AS " & mstr基本(intNum)
                    Me.mstrSQL_Group = Me.mstrSQL_Group & " A.REGNO "
                Case 10
                    Me.mstrSQL_Head = Me.mstrSQL_Head & " NVL(A.GYO   ,  0 ) AS " & mstr基本(intNum)
                    Me.mstrSQL_Group = Me.mstrSQL_Group & " A.GYO   "
                Case 11
                Case 12  '帳合
                    Me.mstrSQL_Head = Me.mstrSQL_Head & " NVL(A.CYOUAI,  0 ) AS " & mstr基本(intNum)
                    Me.mstrSQL_Group = Me.mstrSQL_Group & " A.CYOUAI"
                Case 13
                Case 14
                Case 15
                Case 16
                Case 17
                Case 18
                Case 19
                Case 20
                Case 21
                Case 22
                Case 23
                Case 24
                Case 25
            End Select
NEXT_LOOP:
        Next
    End Sub
    ''' <summary>
    ''' Appends WHERE filters for the basic settings flagged for filtering. Of all the cases, only
    ''' item 2 (store) produces SQL.
    ''' </summary>
    Private Sub subKA繰越_Where()

        Dim intCnt As Integer

        For intCnt = 1 To C_基本
            With Me.gPara基本(intCnt)
                If .blnWhereFlag = True Then
                    Select Case intCnt
                        Case 11
                        Case 12
                        Case 1 '変換区分 KUBN
                        Case 2  '店舗
                            ' From 3 to 3 gives "A.TENPO = 3". From 0 to 99999 or higher counts as
                            ' the full range and adds no filter. From 1 to 5 gives "BETWEEN 1 AND
                            ' 5".
                            If .lngFrom = .lngTo Then
                                Me.mstrSQL_Where = Me.mstrSQL_Where & "  AND  A.TENPO = " & .lngFrom
                            Else
                                If .lngFrom = 0 And .lngTo >= 99999 Then
                                Else
                                    Me.mstrSQL_Where = Me.mstrSQL_Where & "  AND  A.TENPO  BETWEEN " & .lngFrom & " AND " & .lngTo
                                End If
                            End If


                        Case 3  '仕入先
                        Case 4  '顧客

                        Case 5 '伝票 KUBN

                        Case 6
                        Case 7  'SEQ 

                        Case 8
                        Case 9
                        Case 10
                    End Select
                End If
            End With
        Next

    End Sub
    ''' <summary>
    ''' Drives one run of the form: it fills the group mapping, calls subDataTable_Name, then for
    ''' each flagged retrieval number builds that number's query and loads its rows.
    ''' </summary>
    Private Sub subMain_Syori()

        Dim intCnt As Integer

        Call subGROUP_Get()
        Call subDataTable_Name()

        ' The progress bar's maximum is the highest retrieval number, so its value tracks the
        ' number being processed, not a count of completed queries.
        Me.pbrsyori.Maximum = C_取得

        For intCnt = 1 To C_取得 '変更
            '範囲があれば飛ばす処理
            If intCnt > 40 And intCnt < 50 Then
                GoTo NEXT_LOOP
            End If
            If gPara取得(intCnt).blnGetFlag = True Then
                Me.pbrsyori.Value = intCnt
                ' DoEvents lets the form repaint the progress bar and button caption and handle
                ' pending input between queries.
                System.Windows.Forms.Application.DoEvents()
                ' Format turns 31 into "(31)", so the caption shows which retrieval is running.
                btnCancel.Text = "中　止 " & Format(intCnt, "(#0)")
                btnCancel.Refresh()

                ' Some builders serve two numbers (32 and 35, 33 and 36). Each builder receives
                ' the number, which chooses its alias prefix through mstr取得.
                Select Case intCnt

                    Case 1
                        Call sub買掛の繰越残高を取得(intCnt)
                    Case 2  '買掛残高
                        Call sub買掛の買掛残高を取得(intCnt)
                    Case 3 '買掛残高
                        Call sub買掛の伝票合計を取得(intCnt)
                    Case 4 '買掛残高
                        Call sub買掛の伝票明細を取得(intCnt)
                    Case 5 '買掛残高
                        Call sub買掛の伝票明細を取得_H0807TS(intCnt)

                    Case 11
                        Call sub売掛の繰越残高を取得(intCnt)
                    Case 12  '売掛残高
                        Call sub売掛の売掛残高を取得(intCnt)
                    Case 13 '買掛残高
                        Call sub売掛の伝票合計を取得(intCnt)
                    Case 14 '買掛残高
                        Call sub売掛の伝票明細を取得(intCnt)
                    Case 15 '売掛前残高
                        Call sub売掛前残高分の伝票明細を取得(intCnt)
                    Case 22  '消費税残高
                        Call sub消費税残高を取得(intCnt)
                    Case 23 '消費税残高
                        Call sub消費税伝票合計を取得(intCnt)

                    Case 24  '対象額残高
                        Call sub対象額残高を取得(intCnt)
                    Case 25  '消費税残高
                        Call sub対象額伝票合計を取得(intCnt)

                    Case 31
                        Call subKA繰越残高を取得(intCnt)

                    Case 32, 35
                        Call subKA買掛残高を取得(intCnt)

                    Case 33, 36
                        Call subKA伝票合計を取得(intCnt)

                    Case 34
                        Call subKA伝票明細を取得(intCnt)


                    Case 51
                        Call subUR繰越残高を取得(intCnt)
                    Case 52
                        Call subUR売掛残高を取得(intCnt)
                    Case 53
                        Call subUR伝票合計を取得(intCnt)
                    Case 54
                        Call subUR伝票明細を取得(intCnt)
                    Case 55
                        Call subUR繰越残高_Aを取得(intCnt)
                    Case 56
                        Call subUR伝票合計_Aを取得(intCnt)
                    Case 57
                        Call subUR伝票合計_Bを取得(intCnt)
                    Case 58
                        Call subUR伝票明細_Aを取得(intCnt)
                    Case 59
                        Call subUR伝票合計_消費税を取得(intCnt)

                End Select

                ' Runs whatever mstrSQL holds after the Select Case and adds the resulting rows to
                ' mdtb明細.
                Call fncDATA_Get()
            End If

            ' Checked after every number, flagged or not. fncDATA_Get sets gblnCancel when a query
            ' fails, which ends the loop.
            If gblnCancel = True Then
                Exit For
            End If

NEXT_LOOP:
        Next
    End Sub
    ''' <summary>
    ''' Inverts the basic settings into a position-to-item map. For example, item 2 with intGroup 0
    ''' and item 3 with intGroup 1, all others 99, give mintGroup(0)=2, mintGroup(1)=3 and
    ''' mintGROUP_Max=1.
    ''' </summary>
    Private Sub subGROUP_Get()

        Dim intCnt As Integer

        Me.mintGROUP_Max = -1

        For intCnt = 1 To C_基本
            With Me.gPara基本(intCnt)
                ' An intGroup of 99 means the item is not grouped. If two items share a position,
                ' the later item number overwrites the earlier one.
                If .intGroup <> 99 Then
                    mintGroup(.intGroup) = intCnt
                    If .intGroup > Me.mintGROUP_Max Then
                        Me.mintGROUP_Max = .intGroup
                    End If
                End If
            End With
        Next


    End Sub

    ''' <summary>
    ''' Outer-joins BUMON as B on company and department code; the (+) keeps rows of A that have no
    ''' match. Sets join flag 1.
    ''' </summary>
    Private Sub subBUMON_Add()

        Me.mstrSQL_From = Me.mstrSQL_From & " , BUMON B "

        Me.mstrSQL_Where = Me.mstrSQL_Where & "  AND  A.KAISYA = B.KAISYA(+) "
        Me.mstrSQL_Where = Me.mstrSQL_Where & "  AND  A.BUMON = B.CD(+) "

        blnTable(1) = True

    End Sub
    ''' <summary>
    ''' BUNRI C is joined through B's columns, so subBUMON_Add must already have run or alias B does
    ''' not exist. Sets flag 2.
    ''' </summary>
    Private Sub subBUNRI_Add()

        Me.mstrSQL_From = Me.mstrSQL_From & " , BUNRI C "

        Me.mstrSQL_Where = Me.mstrSQL_Where & "  AND  B.KAISYA = C.KAISYA(+) "
        Me.mstrSQL_Where = Me.mstrSQL_Where & "  AND  B.GRUP  = C.CD(+) "

        blnTable(2) = True

    End Sub
    ''' <summary>
    ''' Outer-joins SYOHN D on company, store and JAN code. Sets flag 3.
    ''' </summary>
    Private Sub subSYOHN_Add()

        Me.mstrSQL_From = Me.mstrSQL_From & " , SYOHN D "

        Me.mstrSQL_Where = Me.mstrSQL_Where & "  AND  A.KAISYA = D.KAISYA(+) "
        Me.mstrSQL_Where = Me.mstrSQL_Where & "  AND  A.TENPO = D.TENPO(+) "
        Me.mstrSQL_Where = Me.mstrSQL_Where & "  AND  A.JAN = D.CD(+) "

        blnTable(3) = True

    End Sub
    ''' <summary>
    ''' Adds the SNAME rows with MAIN 5 for this company as derived table F, with NVL giving 0 for
    ''' NULL SUB, VALUE1 and VALUE2. No condition linking F to A is added here, so unless the caller
    ''' adds one, every F row pairs with every A row. Sets flag 4.
    ''' </summary>
    Private Sub subTimeZone_Add()

        Me.mstrSQL_From = Me.mstrSQL_From & " ,( SELECT  NVL(E.SUB   ,0)   AS ESUB , NVL(E.VALUE1  ,0 ) AS EVALUE1 "
        Me.mstrSQL_From = Me.mstrSQL_From & "           ,NVL(E.VALUE2  ,0) AS EVALUE2 "
        Me.mstrSQL_From = Me.mstrSQL_From & "  FROM SNAME E "
        Me.mstrSQL_From = Me.mstrSQL_From & " WHERE E.KAISYA = " & gintIni会社 & " AND E.MAIN = 5 ) F "

        blnTable(4) = True

    End Sub
    ''' <summary>
    ''' Outer-joins KMF G on company and CCD. Sets flag 5.
    ''' </summary>
    Private Sub subKMF_Add()

        Me.mstrSQL_From = Me.mstrSQL_From & " , KMF G "

        Me.mstrSQL_Where = Me.mstrSQL_Where & "  AND A.KAISYA = G.KAISYA(+) "
        Me.mstrSQL_Where = Me.mstrSQL_Where & "  AND A.CCD = G.CCD(+) "

        blnTable(5) = True

    End Sub
    ''' <summary>
    ''' Resets flags 1 through C_ヒント; the _Add methods set indexes 1 to 5.
    ''' </summary>
    Private Sub subTable_Chk_Clear()

        Dim intCnt As Integer

        For intCnt = 1 To C_ヒント '変更
            blnTable(intCnt) = False
        Next

    End Sub


    ''' <summary>
    ''' Executes mstrSQL on gcnnMate and loads the reader into mdtb明細. Load does not clear the
    ''' table, so rows from successive retrievals build up in it, and the value returned is the
    ''' table's total row count, not this query's alone. On failure it closes any open reader, logs
    ''' the SQL, sets gblnCancel, resets gintRowCo to 0 and returns -1.
    ''' </summary>
    Private Function fncDATA_Get() As Integer

        Try

            With Me.gcmdMate
                .CommandText = mstrSQL
                .Connection = Me.gcnnMate
            End With

            Me.mdrdMate = Me.gcmdMate.ExecuteReader
            Me.mdtb明細.Load(Me.mdrdMate, LoadOption.PreserveChanges)
            fncDATA_Get = Me.mdtb明細.Rows.Count
        Catch ex As Exception
            If Me.mdrdMate IsNot Nothing Then Me.mdrdMate.Close()
            Me.gobjCommDB.psbログ出力ERR("," & Me.gstrPGMID, mstrSQL, Nothing)
            gblnCancel = True
            Me.gintRowCo = 0
            fncDATA_Get = -1
            Exit Function
        End Try

        ' The success path closes the reader here; the Catch has already closed it and returned on
        ' failure.
        Me.mdrdMate.Close()

    End Function
    ''' <summary>
    ''' Opens a reader on mstrSQL into mdrdMate and leaves it open for the caller to read and close.
    ''' On failure it logs the SQL and returns False, without setting gblnCancel.
    ''' </summary>
    Private Function fncSQL_Read_Exec() As Boolean

        fncSQL_Read_Exec = True
        Try

            With Me.gcmdMate
                .CommandText = mstrSQL
                .Connection = Me.gcnnMate
            End With

            Me.mdrdMate = Me.gcmdMate.ExecuteReader

        Catch ex As Exception
            Me.gobjCommDB.psbログ出力ERR("," & Me.gstrPGMID, mstrSQL, Nothing)

            fncSQL_Read_Exec = False
            Exit Function
        End Try


    End Function


    ''' <summary>
    ''' Runs mstrSQL as a non-query inside mtrnOracle, which must already be open on gcnnMate.
    ''' Nothing is committed here. On failure it rolls back the whole transaction, which also undoes
    ''' earlier statements, then logs and returns False.
    ''' </summary>
    Public Function FncSQL_Write_Exec() As Boolean

        Try

            Me.gcmdMate.Transaction = Me.mtrnOracle
            With Me.gcmdMate
                .CommandType = CommandType.Text
                .Connection = Me.gcnnMate
                .CommandText = Me.mstrSQL
            End With

            Me.gcmdMate.ExecuteNonQuery()

            FncSQL_Write_Exec = True

        Catch ex As Exception
            Me.mtrnOracle.Rollback()
            Me.gobjCommDB.psbログ出力ERR("," & Me.gstrPGMID, mstrSQL, Nothing)

            FncSQL_Write_Exec = False

        End Try

    End Function

    ''' <summary>
    ''' Uses Oracle array binding: setting ArrayBindCount to gintMax makes one ExecuteNonQuery run
    ''' strSQL gintMax times, once per array element. Every parameter already bound to mcmdMATE must
    ''' therefore hold at least gintMax values. On failure it rolls back mtrnOracle and returns
    ''' False.
    ''' </summary>
    Public Function FncSQL_write_Exec_No(ByVal mcmdMATE As OracleCommand, ByVal strSQL As String) As Boolean

        Try

            With mcmdMATE
                .CommandType = CommandType.Text
                .CommandText = strSQL
                .Connection = Me.gcnnMate
                .ArrayBindCount = Me.gintMax
            End With

            mcmdMATE.Transaction = Me.mtrnOracle
            mcmdMATE.ExecuteNonQuery()

            FncSQL_write_Exec_No = True

        Catch ex As Exception
            Me.mtrnOracle.Rollback()
            ' In auto-run mode the error goes to psbログ出力ERR_LOG instead of psbログ出力ERR, and here
            ' the program id is logged without the "," prefix the other helpers add.
            If Me.gblnAutoRun = False Then
                Me.gobjCommDB.psbログ出力ERR(Me.gstrPGMID, strSQL, Nothing)
            Else
                Me.gobjCommDB.psbログ出力ERR_LOG(Me.gstrPGMID, strSQL, Nothing)
            End If

            FncSQL_write_Exec_No = False

        End Try

    End Function
End Class
