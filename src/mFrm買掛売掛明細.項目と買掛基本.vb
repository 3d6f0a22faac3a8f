' Builds SQL text for a payables detail query by appending to form-level string fields. sub買掛_基本
' walks the grouping order held in mintGroup and adds an NVL-wrapped column to mstrSQL_Head and
' the same column to mstrSQL_Group. sub買掛繰越_Where adds join conditions against alias Z for each
' flagged gPara基本 entry. Both only append, so the strings must be reset before a new query is
' built.
Option Explicit On
Option Strict On

Partial Public Class mFrm買掛売掛明細
 Inherits System.Windows.Forms.Form

 ''' <summary>
 ''' blnWhereFlag is the field the carry-forward where builder reads on each gPara基本 entry.
 ''' </summary>
 Public Structure 基本項目
  Dim intGroup As Integer 'グループ番号
  Dim blnWhereFlag As Boolean   '選択フラグ
  Dim lngFrom As Long  'データ
  Dim lngTo As Long 'データ
 End Structure

 Public Structure ヒント項目
  Dim strHinto As String
 End Structure
 Public Structure ソート項目
  Dim blnSort_Flag As Boolean
  Dim strSort_Name As String
  Dim intSort_Type As Integer
 End Structure

 Public Structure 明細項目
  Dim blnGetFlag As Boolean
 End Structure
 ''' <summary>
 ''' Holds a selection flag plus nine integer totals numbered 41 to 49.
 ''' </summary>
 Public Structure 取得項目
  Dim blnGetFlag As Boolean    '取得項目選択フラグ
  Dim intTotal41 As Integer    '合計41
  Dim intTotal42 As Integer    '合計42
  Dim intTotal43 As Integer    '合計43
  Dim intTotal44 As Integer    '合計44
  Dim intTotal45 As Integer    '合計45
  Dim intTotal46 As Integer    '合計46
  Dim intTotal47 As Integer    '合計47
  Dim intTotal48 As Integer    '合計48
  Dim intTotal49 As Integer    '合計49
 End Structure

#Region " ■ 領域 ■ "

#End Region

#Region " 基本部のSEQLの作成 "
 Private Sub sub買掛_基本()

  '買掛
  Dim intCnt As Integer
  Dim intNum As Integer

  For intCnt = 0 To mintGROUP_Max

   intNum = mintGroup(intCnt) '分類

   'Join -> Group Byの作成
   If intCnt = 0 Then
    ' The first pass only opens the GROUP BY clause, so no comma goes before the first column.
    mstrSQL_Group = mstrSQL_Group & " GROUP BY  "
   ElseIf intNum = eKihon.Kyaku Or intNum = eKihon.km客区分 Or intNum > C_顧客 Or mstrSQL_Group.EndsWith(" GROUP BY  ") Then
   Else
    ' Commas are skipped while the group clause still ends with its opening text, so a first pass
    ' that adds no column leaves no leading comma; they are also skipped for eKihon.Kyaku, km客区分
    ' and values above C_顧客.
    mstrSQL_Head = mstrSQL_Head & " , "
    mstrSQL_Group = mstrSQL_Group & " , "
   End If
   'SQL_Headの作成
   Select Case intNum

    ' Example: mintGroup {1, 2} gives a group clause of " GROUP BY   A.DDATE  ,  A.TENPO ".
    Case 1
     ' NVL turns a null key into 0, and the alias is taken from mstr基本 at the same number.
     mstrSQL_Head = mstrSQL_Head & " NVL(A.DDATE ,0 ) AS  " & mstr基本(intNum)
     mstrSQL_Group = mstrSQL_Group & " A.DDATE "

    Case 2
     mstrSQL_Head = mstrSQL_Head & " NVL(A.TENPO ,0 ) AS  " & mstr基本(intNum)
     mstrSQL_Group = mstrSQL_Group & " A.TENPO "

    Case 3
     mstrSQL_Head = mstrSQL_Head & " NVL(A.SIIRE,  0 ) AS " & mstr基本(intNum)
     mstrSQL_Group = mstrSQL_Group & " A.SIIRE "

    ' Values 4 and 11 add no column.
    Case 4
     '売掛繰越

    Case 5
     mstrSQL_Head = mstrSQL_Head & " NVL(A.KUBN,  0 ) AS " & mstr基本(intNum)
     mstrSQL_Group = mstrSQL_Group & " A.KUBN "

    Case 6
     mstrSQL_Head = mstrSQL_Head & " NVL(A.DENP,  0 ) AS " & mstr基本(intNum)
     mstrSQL_Group = mstrSQL_Group & " A.DENP "

    Case 7
     mstrSQL_Head = mstrSQL_Head & " NVL(A.SEQ ,  0 ) AS " & mstr基本(intNum)
     mstrSQL_Group = mstrSQL_Group & " A.SEQ "

    Case 8
     mstrSQL_Head = mstrSQL_Head & " NVL(A.DKUBN ,  0 ) AS " & mstr基本(intNum)
     mstrSQL_Group = mstrSQL_Group & " A.DKUBN "

    Case 9
     mstrSQL_Head = mstrSQL_Head & " NVL(A.REGNO ,  0 ) AS " & mstr基本(intNum)
     mstrSQL_Group = mstrSQL_Group & " A.REGNO "

    Case 10
     mstrSQL_Head = mstrSQL_Head & " NVL(A.GYO   ,  0 ) AS " & mstr基本(intNum)
     mstrSQL_Group = mstrSQL_Group & " A.GYO   "

    Case 11
     ''緊急仕訳

    Case C_顧客
     mstrSQL_Head = mstrSQL_Head & " NVL(A.CYOUAI,  0 ) AS " & mstr基本(intNum)
     mstrSQL_Group = mstrSQL_Group & " A.CYOUAI"

    Case Else

   End Select
  Next

 End Sub
#End Region ''基本部のSEQLの作成

#Region "基本部のSEQLの作成(買掛_繰越)"

 ''' <summary>
 ''' Walks entries 1 to C_基本, and only entries with blnWhereFlag set add a condition.
 ''' </summary>
 Private Sub sub買掛繰越_Where()
  Dim intNum As Integer
  Dim intCnt As Integer

  For intCnt = 1 To C_基本
   With gPara基本(intCnt)
    If .blnWhereFlag = True Then
     intNum = intCnt
     Select Case intNum

      Case 1
       mstrSQL_Where = mstrSQL_Where & "  AND  A.DDATE = Z.ZDDATE "

      Case 2
       mstrSQL_Where = mstrSQL_Where & "  AND  A.TENPO = Z.ZTENPO "

      Case 3

       ' gbln帳合Type picks the link column: False links SIIRE (entry 3), True links CYOUAI (entry
       ' 12), so only one of the two is added.
       If gbln帳合Type = False Then
        mstrSQL_Where = mstrSQL_Where & "  AND  A.SIIRE = Z.ZSIIRE "
       End If

      ' Entries 4 to 11 add nothing even when flagged.
      Case 4

      Case 5

      Case 6

      Case 7

      Case 8

      Case 9

      Case 10

      Case 11

      Case 12
       If gbln帳合Type = True Then
        mstrSQL_Where = mstrSQL_Where & "  AND  A.CYOUAI = Z.ZCYOUAI "
       End If

      Case Else

     End Select
    End If
   End With

  Next

 End Sub
#End Region ''基本部のWhere

End Class

''' <summary>
''' Declares no members here.
''' </summary>
Public Class Par最終売掛締め日取得
End Class
