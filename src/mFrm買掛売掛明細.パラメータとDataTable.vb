' Sets up a payables/receivables detail form's data and query. subTableName_SET fills three name
' arrays: key column names (mstr基本), column suffixes (mstr明細) and column prefixes (mstr取得).
' subPara_new resets the shared gPara* parameter arrays and global switches before other code sets
' them. subDataTable_Name then builds mdtb明細 in a fixed order: grouping key columns, then one
' column per flagged prefix-and-suffix pair, then TOT expressions that sum those columns.
' subKA伝票合計を取得 builds mstrSQL from the part fields mstrSQL_Head, _Item, _From, _Where and _Group,
' which the helper methods it calls also append to.
Imports clsSNAME
Imports clsCommDB
Partial Public Class mFrm買掛売掛明細
    Inherits Form

    '
    '

    '-------------------- 項目名  --------------------

    '-------------------- 項目名  --------------------
    Private Sub subTableName_SET()

        ' Index N here is the same N used by gPara基本, mintGroup and gParaソート-driven code, so
        ' subDtb_Key turns a group index into a column name through this array.
        mstr基本(1) = "GDATE"
        mstr基本(2) = "GTENPO"
        mstr基本(3) = "GSIIRE"
        mstr基本(4) = "GKAYKU"
        mstr基本(5) = "GKUBN"
        mstr基本(6) = "GDENP"
        mstr基本(7) = "GSEQ"
        mstr基本(8) = "GDKUBN"
        mstr基本(9) = "GREGNO"
        mstr基本(10) = "GGYO"
        mstr基本(11) = "GSYUBETU"
        mstr基本(12) = "GCYOUAI"
        mstr基本(13) = "GUKOCD"
        mstr基本(14) = "GDATA2"
        mstr基本(15) = "GDATA1"
        ' Blank-filled entries keep their index slots so the numbering of later entries stays
        ' fixed.
        mstr基本(16) = "     "
        mstr基本(17) = "     "
        mstr基本(18) = "      "
        '      --- 未使用項目   ---
        mstr基本(19) = "      "
        mstr基本(20) = "      "
        mstr基本(21) = "      "
        mstr基本(22) = "      "
        mstr基本(23) = "      "
        mstr基本(24) = "      "
        mstr基本(25) = "      "


        ' Suffixes are joined to a mstr取得 prefix to form value column names, e.g. mstr取得(1)
        ' "K_KURI" plus mstr明細(2) "_SIIRE" gives "K_KURI_SIIRE". subDtb_Item types them by index
        ' range: 1–15, 18–34 and 39 up are Decimal; 16–17 and 35–38 are String.
        mstr明細(1) = "_KURI"
        mstr明細(2) = "_SIIRE"
        mstr明細(3) = "_HENPIN"
        mstr明細(4) = "_TAX"
        mstr明細(5) = "_SONOTA"
        mstr明細(6) = "_HARAI"
        mstr明細(7) = "_URI"
        mstr明細(8) = "_NYUKIN"
        mstr明細(9) = "_KOSU"
        mstr明細(10) = "_GYO"
        mstr明細(11) = "_BUMON"
        mstr明細(12) = "_JAN"
        mstr明細(13) = "_GSIIRE"
        mstr明細(14) = "_GHENPIN"
        mstr明細(15) = "_OUTDKEI"
        mstr明細(16) = "_BIKOU"
        mstr明細(17) = "_BIKOU1"
        mstr明細(18) = "_UKINS"
        mstr明細(19) = "_SIIRECD"
        '      --- 2000-02       ---
        mstr明細(20) = "_TAX"
        mstr明細(21) = "_TAXKUBN"


        mstr明細(22) = "_UKIN"
        mstr明細(23) = "_HENPIN_ZEINUKI"
        mstr明細(24) = "_URI_ZEINUKI"

        mstr明細(25) = "_TAISYOU_D"
        mstr明細(26) = "_TAISYOU_S"
        mstr明細(27) = "_TAISYOU_H"
        mstr明細(28) = "_TKKEI"


        mstr明細(29) = "_UKIN_IS"
        mstr明細(30) = "_UKINS_IS"
        mstr明細(31) = "_NEBK"
        mstr明細(32) = "_NEBKS"
        mstr明細(33) = "_URKEI_IS"
        mstr明細(34) = "_URKEIS_IS"

        mstr明細(35) = "_JANNMA"
        mstr明細(36) = "_HINBAN"
        mstr明細(37) = "_COLOR"


        mstr明細(38) = "_SSIZE"

        mstr明細(39) = "_TAXNO"


        mstr明細(40) = "_TAXRATE"


        mstr明細(41) = "_TAXNO_D"
        ' The last suffix sits at C_明細, the upper bound that sub明細_new and subDtb_Item loop to.
        mstr明細(C_明細) = "_TAXRATE_D"

        ' Prefixes are grouped in blocks of ten. Entries 41–49 (TOT1–TOT9) are computed totals
        ' that subDtb_Total fills from the other prefixes.
        mstr取得(1) = "K_KURI"
        mstr取得(2) = "K_ZZAN"
        mstr取得(3) = "K_MEISAI"
        mstr取得(4) = "K_SITZM"
        mstr取得(5) = "K_MEISAI_SITZM"
        mstr取得(6) = "       "
        mstr取得(7) = "       "
        mstr取得(8) = "       "
        mstr取得(9) = "       "
        mstr取得(10) = "      "

        mstr取得(11) = "U_KURI"
        mstr取得(12) = "U_ZZAN"
        mstr取得(13) = "U_MEISAI"
        mstr取得(14) = "U_URTZM"
        mstr取得(15) = "U_ZURTZM"
        mstr取得(16) = "     "
        mstr取得(17) = "     "
        mstr取得(18) = "     "
        mstr取得(19) = "     "
        mstr取得(20) = "     "

        mstr取得(21) = "     "

        mstr取得(22) = "U_TAX_SIME"
        mstr取得(23) = "U_TAX_HANI"
        mstr取得(24) = "U_SIME"
        mstr取得(25) = "U_HANI"

        mstr取得(26) = "           "
        mstr取得(27) = "     "
        mstr取得(28) = "     "
        mstr取得(29) = "     "
        mstr取得(30) = "     "

        mstr取得(31) = "KA_KURI"
        mstr取得(32) = "KA_ZZAN"
        mstr取得(33) = "KA_MEISAI"
        mstr取得(34) = "KA_SITZM"
        mstr取得(35) = "KA_ZZAN_SITZM"
        mstr取得(36) = "KA_MEISAI_SITZM"
        mstr取得(37) = "      "
        mstr取得(38) = "     "

        mstr取得(39) = "     "
        mstr取得(40) = "     "


        ' subDtb_Item gives every prefix above 40 an empty Expression, so these columns start out
        ' ready to be computed, and subDtb_Total appends to that expression.
        mstr取得(41) = "TOT1"
        mstr取得(42) = "TOT2"
        mstr取得(43) = "TOT3"
        mstr取得(44) = "TOT4"
        mstr取得(45) = "TOT5"
        mstr取得(46) = "TOT6"
        mstr取得(47) = "TOT7"
        mstr取得(48) = "TOT8"
        mstr取得(49) = "TOT9"
        mstr取得(50) = "    "

        mstr取得(51) = "UR_KURI"
        mstr取得(52) = "UR_ZZAN"
        mstr取得(53) = "UR_MEISAI"
        mstr取得(54) = "UR_URTZM"
        mstr取得(55) = "UR_ZAN_A"

        mstr取得(56) = "UR_URTZT_A"
        mstr取得(57) = "UR_URTZT_B"
        mstr取得(58) = "UR_URTZM_A"

        mstr取得(59) = "UR_TAX"
        mstr取得(60) = "    "
        mstr取得(61) = "    "
        mstr取得(62) = "    "
        mstr取得(63) = "    "
        mstr取得(64) = "    "
        mstr取得(65) = "    "
        mstr取得(66) = "    "
        mstr取得(67) = "    "
        mstr取得(68) = "    "
        mstr取得(69) = "    "
        mstr取得(70) = "    "


    End Sub

    '-------------------- 項目名  --------------------

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        ' The message box blocks until it is dismissed. Only then is the cancellation logged and
        ' gblnCancel set, so any code that checks the flag sees it before the form closes.
        MsgBox("処理中断が宣言されました.")
        'ログ出力
        gobjCommDB.psbログ出力("ユーザーキャンセルされました。")
        gblnCancel = True
        Me.Close()
    End Sub
    Public Sub subPara_new()
        ' Restores every parameter array and global switch to its default. Callers must run this
        ' before setting up a new run, or flags from the previous run would still add columns and
        ' SQL conditions.
        gbln帳合Type = False
        gblnKubn20_Out = False
        '
        sub基本Group_new()
        sub基本Where_new()
        sub明細_new()
        sub取得_new()
        subソート_new()
        subヒント_new()
        subGroup_new()
        '
        gblnDkubn0_Get = False
        gblnKAUTKAN_Date_OFF = False
        gblnKAZanGetEDateIN = False
        gblnKAZanGetSDateOut = False
        gintURSyoriTenpo = 2

        gblnGetNm = False

        gblnDkubn3_Dkubn0_Get = False

        gblnUseJUTZT = False

    End Sub

    Public Sub sub基本Group_new()
        Dim i As Integer

        For i = 1 To C_基本
            ' A group value of 99 is the reset state for every base item.
            gPara基本(i).intGroup = 99
        Next

    End Sub

    Public Sub sub基本Where_new()
        Dim i As Integer

        For i = 1 To C_基本
            gPara基本(i).blnWhereFlag = False
            gPara基本(i).lngFrom = 0
            gPara基本(i).lngTo = 0
        Next
    End Sub

    Public Sub sub明細_new()
        Dim i As Integer

        For i = 1 To C_明細
            gPara明細(i).blnGetFlag = False
        Next
    End Sub

    Public Sub sub取得_new()
        Dim i As Integer

        For i = 1 To C_取得
            gPara取得(i).blnGetFlag = False
            ' A zero in intTotal41–49 leaves this prefix out of the matching TOT expression built
            ' by subDtb_Total; 1 adds it and any other non-zero value subtracts it.
            gPara取得(i).intTotal41 = 0
            gPara取得(i).intTotal42 = 0
            gPara取得(i).intTotal43 = 0
            gPara取得(i).intTotal44 = 0
            gPara取得(i).intTotal45 = 0
            gPara取得(i).intTotal46 = 0
            gPara取得(i).intTotal47 = 0
            gPara取得(i).intTotal48 = 0
            gPara取得(i).intTotal49 = 0
        Next
    End Sub

    Public Sub subソート_new()
        Dim i As Integer

        For i = 1 To C_ソート
            gParaソート(i).blnSort_Flag = False
            gParaソート(i).strSort_Name = ""
            gParaソート(i).intSort_Type = 0
        Next

    End Sub

    Public Sub subヒント_new()
        Dim i As Integer

        For i = 1 To C_ヒント
            gParaヒント(i).strHinto = ""
        Next

    End Sub

    Public Sub subGroup_new()
        Dim i As Integer

        ' The loop runs over the mintGroup slots from 1 to C_ヒント, leaving slot 0 as it was.
        ' mintGROUP_Max of -1 means there are no group keys, so subDtb_Key declares an empty key
        ' array and adds no key columns.
        For i = 1 To C_ヒント
            mintGroup(i) = 0
        Next
        mintGROUP_Max = -1

    End Sub

    Private Sub sub顧客CCD_TO_CD()
        Dim lng開始コード As Long
        Dim lng終了コード As Long

        ' With no range condition on the customer item there is nothing to convert, and
        ' lngFrom/lngTo stay as they are.
        With gPara基本(eKihon.Kyaku)
            If .blnWhereFlag = False Then
                Exit Sub
            End If

            lng開始コード = .lngFrom
            lng終了コード = .lngTo
        End With

        With mobjKMF
            '.mintKaisyaは処理の中で現在設定されるべき会社を設定していること
            .mintKaisya = gintIni会社
            .sub顧客_Clear_All()        '顧客配列クリア
            ' The customer array is cleared before each lookup so that element 0 holds only this
            ' lookup's result. That result's mlngCD replaces the range bound.
            .fncGetByCCD(lng開始コード)
            lng開始コード = .mudtKMF(0).mlngCD

            .sub顧客_Clear_All()
            .fncGetByCCD(lng終了コード)
            lng終了コード = .mudtKMF(0).mlngCD
        End With

        ' The converted codes overwrite the range in place, so a second call would pass
        ' already-converted values back through fncGetByCCD.
        With gPara基本(eKihon.Kyaku)
            .lngFrom = lng開始コード
            .lngTo = lng終了コード
        End With
    End Sub
    'ADOの制御項目（データテーブル、SQL　イベント）

    Private Sub subDataTable_Name()

        ' The order is required. Key columns and the primary key come first; value columns must
        ' exist before subDtb_Total reads their Expression and refers to them by name.
        subDtb_Key()
        'データテーブル名決定

        subDtb_Item()
        'テーブルの定義、作成

        subDtb_Total()
    End Sub
    Private Sub subDtb_Key()

        Dim intSort As Integer
        Dim intGrp As Integer
        ' Sized to mintGROUP_Max, so the array has exactly one slot per group key. With -1 it is
        ' empty.
        Dim Key(mintGROUP_Max) As DataColumn

        ' strSORT collects the sort items first, then the group keys, as one comma-separated
        ' DataView-style sort string.
        strSORT = "" 'データテーブルソート順初期化

        'ソートフラグが立っていたらデータテーブルにソート項目設定
        For intSort = 1 To C_ソート
            If gParaソート(intSort).blnSort_Flag = True Then
                ' Each flagged sort item adds its name, " DESC " when intSort_Type is 1, and a
                ' comma separator. For example, GTENPO descending followed by group keys GDATE and
                ' GSIIRE gives "GTENPO DESC  ,  GDATE,GSIIRE".
                strSORT = strSORT + gParaソート(intSort).strSort_Name
                If gParaソート(intSort).intSort_Type = 1 Then
                    strSORT = strSORT + " DESC "
                End If

                strSORT = strSORT + " ,  "
            End If
        Next

        'Groupで設定されているキーをすべてデータテーブルキーにする　2002-08-16
        For intGrp = 0 To mintGROUP_Max

            ' mintGroup holds mstr基本 indexes, so the key column name comes from mstr基本.
            intSort = mintGroup(intGrp)

            'データテーブルのキーに登録する
            Key(intGrp) = mdtb明細.Columns.Add(mstr基本(intSort), GetType(System.Int64))
            ' Key columns are Int64 with a default of 0. Rows added without a key value therefore
            ' still take part in primary-key uniqueness as 0.
            mdtb明細.Columns(mstr基本(intSort)).DefaultValue = 0


            'データテーブルの順番をソート順要素に入れる
            If intGrp = 0 Then
                strSORT = strSORT & mstr基本(intSort)
            Else
                strSORT = strSORT & "," & mstr基本(intSort)

            End If

        Next

        ' The primary key spans every group key, so each combination of group values can appear in
        ' only one row.
        mdtb明細.PrimaryKey = Key 'データテーブルのプライマリーキーを設定

    End Sub

    Private Sub subDtb_Item()
        Dim intTorihiki As Integer
        Dim intMeisai As Integer
        Dim strColum As String


        ' One column is added for each pair of a flagged prefix and a flagged suffix. An unflagged
        ' prefix or suffix adds nothing.
        For intTorihiki = 1 To C_取得
            '取得される項目以外は見ない
            If gPara取得(intTorihiki).blnGetFlag = True Then
                'データテーブルの作成
                'データテーブル用フィールド抽出

                '取引明細の数値項目の抽出

                For intMeisai = 1 To 15
                    'その項目がVDにあるかどうか
                    If gPara明細(intMeisai).blnGetFlag = True Then
                        '数値項目

                        '      --- 名前作成   ---
                        strColum = mstr取得(intTorihiki) + mstr明細(intMeisai)
                        ' Numeric suffixes 1–15 become Decimal columns with a default of 0. These
                        ' are the only suffixes that subDtb_Total sums.
                        mdtb明細.Columns.Add(strColum, GetType(System.Decimal))

                        mdtb明細.Columns(strColum).DefaultValue = 0


                        '2002-7-31 Define Decimal
                        If intTorihiki > 40 Then
                            ' Prefixes above 40 get an empty expression. subDtb_Total reads it
                            ' back and builds the total formula onto it.
                            mdtb明細.Columns(strColum).Expression = ""

                        End If
                    End If
                Next

                '文字項目の抽出
                intMeisai = 16
                ' Do…Loop Until runs its body before testing, so each block handles its first
                ' index even though the test comes at the end. This block covers 16 and 17.
                Do
                    'その項目がVDにあるかどうか
                    If gPara明細(intMeisai).blnGetFlag = True Then

                        strColum = mstr取得(intTorihiki) + mstr明細(intMeisai)
                        mdtb明細.Columns.Add(strColum, GetType(System.String))
                        mdtb明細.Columns(strColum).DefaultValue = ""


                        If intTorihiki > 40 Then
                            mdtb明細.Columns(strColum).Expression = ""

                        End If

                    End If
                    intMeisai = intMeisai + 1

                Loop Until intMeisai > 17


                '日付の抽出
                intMeisai = 18
                ' Suffixes 18–34 are Decimal with a default of 0, the same as the first numeric
                ' range.
                Do
                    'その項目がVDにあるかどうか
                    If gPara明細(intMeisai).blnGetFlag = True Then
                        '数値項目

                        strColum = mstr取得(intTorihiki) + mstr明細(intMeisai)
                        mdtb明細.Columns.Add(strColum, GetType(System.Decimal))
                        mdtb明細.Columns(strColum).DefaultValue = 0

                        If intTorihiki > 40 Then
                            mdtb明細.Columns(strColum).Expression = ""

                        End If

                    End If


                    intMeisai = intMeisai + 1

                Loop Until intMeisai > 34

                '文字項目の抽出
                intMeisai = 35
                ' Suffixes 35–38 are String columns with an empty default.
                Do
                    'その項目がVDにあるかどうか
                    If gPara明細(intMeisai).blnGetFlag = True Then
                        '      --- 名前作成   ---
                        strColum = mstr取得(intTorihiki) + mstr明細(intMeisai)
                        mdtb明細.Columns.Add(strColum, GetType(System.String))
                        mdtb明細.Columns(strColum).DefaultValue = ""


                        If intTorihiki > 40 Then
                            mdtb明細.Columns(strColum).Expression = ""

                        End If

                    End If


                    intMeisai = intMeisai + 1

                Loop Until intMeisai > 38


                '日付の抽出
                intMeisai = 39
                ' The last block runs from 39 to C_明細, and those suffixes are all Decimal.
                Do
                    'その項目がVDにあるかどうか
                    If gPara明細(intMeisai).blnGetFlag = True Then
                        '      --- 名前作成   ---
                        strColum = mstr取得(intTorihiki) + mstr明細(intMeisai)
                        mdtb明細.Columns.Add(strColum, GetType(System.Decimal))
                        mdtb明細.Columns(strColum).DefaultValue = 0


                        If intTorihiki > 40 Then
                            mdtb明細.Columns(strColum).Expression = ""

                        End If

                    End If
                    intMeisai = intMeisai + 1

                Loop Until intMeisai > C_明細
            End If
        Next
    End Sub

    Private Sub subDtb_Total()
        Dim intTorihiki As Integer
        Dim intMeisai As Integer
        Dim strColum As String
        Dim strOld As String
        Dim strNew As String
        Dim intTotal As Integer


        ' Only TOT1–TOT9 (prefixes 41–49) get formulas, and only for numeric suffixes 1–15.
        For intTorihiki = 41 To 49

            If gPara取得(intTorihiki).blnGetFlag = True Then
                For intMeisai = 1 To 15
                    If gPara明細(intMeisai).blnGetFlag = True Then


                        strColum = mstr取得(intTorihiki) + mstr明細(intMeisai)
                        ' The expression starts as the empty string set in subDtb_Item, so the
                        ' first added term begins with its sign, as in
                        ' "+K_KURI_SIIRE-U_KURI_SIIRE".
                        strOld = mdtb明細.Columns(strColum).Expression

                        For intTotal = 1 To C_取得

                            ' Prefixes 40–49 are skipped, so one total never refers to another
                            ' total column.
                            If intTotal < 40 Or intTotal > 49 Then
                                ' Each TOT column reads its own intTotal4x field. For example,
                                ' with intTotal41 = 1 on prefix 1 and 2 on prefix 11, TOT1_SIIRE
                                ' becomes "+K_KURI_SIIRE-U_KURI_SIIRE".
                                Select Case intTorihiki
                                    Case 41
                                        If gPara取得(intTotal).intTotal41 <> 0 Then
                                            strNew = mstr取得(intTotal) + mstr明細(intMeisai)

                                            If gPara取得(intTotal).intTotal41 = 1 Then
                                                strOld = strOld + "+" + strNew

                                            Else
                                                strOld = strOld + "-" + strNew

                                            End If
                                            ' The expression is reassigned after each term. Every
                                            ' referenced column must already exist, meaning that
                                            ' prefix and this suffix were both flagged, because
                                            ' DataColumn.Expression rejects unknown column names
                                            ' when it is set.
                                            mdtb明細.Columns(strColum).Expression = strOld

                                        End If

                                    Case 42
                                        If gPara取得(intTotal).intTotal42 <> 0 Then
                                            strNew = mstr取得(intTotal) + mstr明細(intMeisai)

                                            If gPara取得(intTotal).intTotal42 = 1 Then
                                                strOld = strOld + "+" + strNew

                                            Else
                                                strOld = strOld + "-" + strNew

                                            End If
                                            mdtb明細.Columns(strColum).Expression = strOld

                                        End If

                                    Case 43
                                        If gPara取得(intTotal).intTotal43 <> 0 Then
                                            strNew = mstr取得(intTotal) + mstr明細(intMeisai)
                                            If gPara取得(intTotal).intTotal43 = 1 Then
                                                strOld = strOld + "+" + strNew

                                            Else
                                                strOld = strOld + "-" + strNew

                                            End If
                                            mdtb明細.Columns(strColum).Expression = strOld

                                        End If

                                    Case 44
                                        If gPara取得(intTotal).intTotal44 <> 0 Then
                                            strNew = mstr取得(intTotal) + mstr明細(intMeisai)

                                            If gPara取得(intTotal).intTotal44 = 1 Then
                                                strOld = strOld + "+" + strNew

                                            Else
                                                strOld = strOld + "-" + strNew

                                            End If
                                            mdtb明細.Columns(strColum).Expression = strOld

                                        End If

                                    Case 45
                                        If gPara取得(intTotal).intTotal45 <> 0 Then
                                            strNew = mstr取得(intTotal) + mstr明細(intMeisai)

                                            If gPara取得(intTotal).intTotal45 = 1 Then
                                                strOld = strOld + "+" + strNew

                                            Else
                                                strOld = strOld + "-" + strNew

                                            End If
                                            mdtb明細.Columns(strColum).Expression = strOld

                                        End If

                                    Case 46
                                        If gPara取得(intTotal).intTotal46 <> 0 Then
                                            strNew = mstr取得(intTotal) + mstr明細(intMeisai)

                                            If gPara取得(intTotal).intTotal46 = 1 Then
                                                strOld = strOld + "+" + strNew

                                            Else
                                                strOld = strOld + "-" + strNew

                                            End If
                                            mdtb明細.Columns(strColum).Expression = strOld

                                        End If

                                    Case 47
                                        If gPara取得(intTotal).intTotal47 <> 0 Then
                                            strNew = mstr取得(intTotal) + mstr明細(intMeisai)

                                            If gPara取得(intTotal).intTotal47 = 1 Then
                                                strOld = strOld + "+" + strNew

                                            Else
                                                strOld = strOld + "-" + strNew

                                            End If
                                            mdtb明細.Columns(strColum).Expression = strOld

                                        End If

                                    Case 48
                                        If gPara取得(intTotal).intTotal48 <> 0 Then
                                            strNew = mstr取得(intTotal) + mstr明細(intMeisai)

                                            If gPara取得(intTotal).intTotal48 = 1 Then
                                                strOld = strOld + "+" + strNew

                                            Else
                                                strOld = strOld + "-" + strNew

                                            End If
                                            mdtb明細.Columns(strColum).Expression = strOld

                                        End If

                                    Case 49
                                        If gPara取得(intTotal).intTotal49 <> 0 Then
                                            strNew = mstr取得(intTotal) + mstr明細(intMeisai)

                                            If gPara取得(intTotal).intTotal49 = 1 Then
                                                strOld = strOld + "+" + strNew

                                            Else
                                                strOld = strOld + "-" + strNew

                                            End If
                                            mdtb明細.Columns(strColum).Expression = strOld

                                        End If

                                End Select
                            End If
                        Next
                    End If
                Next
            End If
        Next
    End Sub
    Private Sub subKA伝票合計を取得(ByVal int取得 As Integer)

        ' Each SQL part is reset here before the helper calls below append to it. The final string
        ' is built from these fields afterwards.
        mstrSQL = ""


        'Select 文の設定
        mstrSQL_Head = " SELECT "
        ' The seventh hint entry is placed straight after SELECT. It is empty after subヒント_new
        ' unless other code sets it.
        mstrSQL_Head = mstrSQL_Head + gParaヒント(7).strHinto

        '表示させる項目
        mstrSQL_Item = ""

        'From以降の設定　これがないとエラー
        Select Case int取得
            ' Prefix 36 reads SITZM and is built with no GROUP BY; every other value reads SITZT
            ' and uses the group clause.
            Case 36
                mstrSQL_From = " FROM  SITZM A "
            Case Else
                mstrSQL_From = " FROM  SITZT A "
        End Select


        '処理年月日展開
        mstrSQL_Where = " WHERE A.KAISYA = " & gintIni会社
        ' gintUriITAK_ON controls whether rows with DELDATE 1109 are included in addition to rows
        ' with DELDATE 0.
        If gintUriITAK_ON = 0 Then
            mstrSQL_Where = mstrSQL_Where & "  AND A.DELDATE = 0 "
        Else
            mstrSQL_Where = mstrSQL_Where & "  AND A.DELDATE IN( 0, 1109 )"
        End If

        '20020902 VD.POSITION=92　委託以外　拡大 追加による不具合
        Select Case int取得
            ' Prefix 36 limits KUBN and MKUBN to fixed lists. Other prefixes use the longer KUBN
            ' list, which drops 20 when gblnKubn20_Out is True.
            Case 36
                mstrSQL_Where = mstrSQL_Where & "  AND A.KUBN IN ( 1,2,3,11,12 )"
                mstrSQL_Where = mstrSQL_Where & "  AND A.MKUBN IN ( 0 , 1 )"
            Case Else
                If gblnKubn20_Out = False Then
                    mstrSQL_Where = mstrSQL_Where & "  AND A.KUBN IN ( 1,2,3,11,12,20,21,23,29,30,31,32,33,34,35,36,37,38,39 )"
                Else
                    mstrSQL_Where = mstrSQL_Where & "  AND A.KUBN IN ( 1,2,3,11,12,   21,23,29,30,31,32,33,34,35,36,37,38,39 )"
                End If

        End Select

        ' With gintITAK_Off set to 1, rows whose ITAK is 1 are excluded.
        If gintITAK_Off = 1 Then
            mstrSQL_Where = mstrSQL_Where & "  AND A.ITAK != 1 "
        End If

        'Group By以降の設定　これがないとエラー
        mstrSQL_Group = ""

        ' The helpers run in this order after From and Where are started, because each one appends
        ' to those strings rather than replacing them.
        Call subTable_Chk_Clear()

        Call subKA合計KAURKAN_ADD()

        Call sub買掛_基本()

        Select Case int取得
            Case 36
                Call subKA買掛明細_合計(int取得)
            Case Else
                Call subKA買掛_合計(int取得)
        End Select


        ' subKA繰越_Where runs after the total helpers and before assembly, so any condition it adds
        ' is part of the final WHERE.
        Call subKA繰越_Where()


        ' For prefix 36, mstrSQL_Group is left out of the statement even if a helper has filled
        ' it.
        Select Case int取得
            Case 36
                mstrSQL = mstrSQL_Head & mstrSQL_Item & mstrSQL_From & mstrSQL_Where
            Case Else
                mstrSQL = mstrSQL_Head & _
                                mstrSQL_Item & _
                                mstrSQL_From & _
                                mstrSQL_Where & _
                                mstrSQL_Group
        End Select


    End Sub

    Private Sub subKA合計KAURKAN_ADD()


        '2002-02-28
        mstrSQL_From = mstrSQL_From & " ,(SELECT Y.CD as ZSIIRE ,Y.TTENPO as ZTTENPO ,Y.SDATE as ZSDATE ,Y.EDATE as ZEDATE  FROM KAURKAN Y  "
        ' The KAURKAN subquery is filtered by the configured company, store and terminal and
        ' joined as alias Z through a comma join. Its columns are renamed with a Z prefix for the
        ' WHERE conditions below.
        mstrSQL_From = mstrSQL_From & " WHERE Y.KAISYA = " & gintIni会社
        mstrSQL_From = mstrSQL_From & "   AND Y.TENPO  = " & gintIni店舗
        mstrSQL_From = mstrSQL_From & "   AND Y.TNMTNO = " & gintIni端末 & " ) Z"

        ' gbln帳合Type chooses whether Z's CD is matched to the slip's SIIRE or to its CYOUAI
        ' column.
        If gbln帳合Type = False Then
            mstrSQL_Where = mstrSQL_Where & "  AND  Z.ZSIIRE  = A.SIIRE "
        Else
            mstrSQL_Where = mstrSQL_Where & "  AND  Z.ZSIIRE  = A.CYOUAI "
        End If

        mstrSQL_Where = mstrSQL_Where & "  AND  Z.ZTTENPO =  A.TENPO "

        ' By default each slip's DDATE must fall within its Z row's SDATE–EDATE. When
        ' gblnKAUTKAN_Date_OFF is set, the Jtuki range is used instead, e.g. From 100 and To 200
        ' give " AND 100 <= A.DDATE  AND 200 >= A.DDATE ".
        If gblnKAUTKAN_Date_OFF = False Then
            mstrSQL_Where = mstrSQL_Where & " AND Z.ZSDATE <= A.DDATE "
            mstrSQL_Where = mstrSQL_Where & " AND Z.ZEDATE >= A.DDATE "
        Else
            mstrSQL_Where = mstrSQL_Where & " AND " & gPara基本(eKihon.Jtuki).lngFrom & " <= A.DDATE "
            mstrSQL_Where = mstrSQL_Where & " AND " & gPara基本(eKihon.Jtuki).lngTo & " >= A.DDATE "
        End If

    End Sub

End Class
