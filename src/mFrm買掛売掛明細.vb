' Holds a form's shared settings, Oracle connection objects and working fields, and builds SQL
' that fills and reads the KAURKAN table for one store and terminal. Each method writes its
' statement into the shared mstrSQL field and then calls fncSQL_Read_Exec or FncSQL_Write_Exec,
' neither of which takes arguments; reads take their result from the shared mdrdMate reader.
' Because of this shared state, one statement must finish before the next is built, and a reader
' must be closed before another query runs. The insert methods write one KAURKAN row per target
' store in a code range, with SIMEDATE derived from the latest earlier date in SITZT or URTZT.
' FncKAURkan_Delete clears rows by company, store and terminal, which is the same key that every
' insert writes.
Option Strict Off
Option Explicit On

Imports Oracle.DataAccess.Client

<Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class mFrm買掛売掛明細
    Inherits System.Windows.Forms.Form
#Region "コンポーネント デザイナーで生成されたコード "

    Public Sub New()
        'この呼び出しは Windows フォーム デザイナーで必要です。
        InitializeComponent()
    End Sub

	'Windows フォーム デザイナーで必要です。
	Private components As System.ComponentModel.IContainer
	''' <summary>
	''' Designer-created controls: a cancel button, a label and a progress bar. No method shown here
	''' reads them.
	''' </summary>
	Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents pbrsyori As System.Windows.Forms.ProgressBar
#End Region
#Region "定数定義"
#Region "Column"
    Public gintDataTableNo As Integer

    Public gintBaraType As Integer
    Public gblnFrmDisp As Boolean
    Public gbln帳合Type As Boolean
    Public gintTanaDate As Integer
    Public gblnKubn20_Out As Boolean
    Public gblnKAUTKAN_Date_OFF As Boolean = False
    Public gblnKaurkanTenpoOff As Boolean = False
    Public gblnKAZanGetEDateIN As Boolean = False
    Public gblnKAZanGetSDateOut As Boolean = False

    Public gblnGetUkin As Boolean = False

    Public gblnIsF0910IS As Boolean = False

    Public gblnGetNm As Boolean = False
    Public gintSyohnTenpoLock As Integer
    Public gblnUseJUTZT As Boolean = False
    ' 請求想定データ取得
    Public gblnContainDkubn4 As Boolean = False


    ''' <summary>
    ''' Each upper bound matches a constant below (C_基本 = 25 and so on), so each array has one more
    ''' element than its constant: 26, 71, 43, 6 and 11.
    ''' </summary>
    Public gPara基本(25) As 基本項目
    Public gPara取得(70) As 取得項目
    Public gPara明細(42) As 明細項目
    Public gParaソート(5) As ソート項目
    Public gParaヒント(10) As ヒント項目

    Public gblnDkubn0_Get As Boolean
    Public gintMax As Integer

    ' 自動Run制御FROMバッチ
    Public gblnAutoRun As Boolean = False

    ''' <summary>
    ''' These parallel arrays are named after the KAURKAN columns (KAISYA, TENPO, TNMTNO, TTENPO,
    ''' CD, SIMEDATE, SDATE, EDATE). They are declared without a size, so a caller must ReDim them
    ''' before use.
    ''' </summary>
    Public mintKAISYA() As Integer
    Public mintTENPO() As Integer
    Public mintTNMTNO() As Integer
    Public mintTTENPO() As Integer
    Public mlngCD() As Long
    Public mintSIMEDATE() As Integer
    Public mintSDATE() As Integer
    Public mintEDATE() As Integer
    Public mintTENPO_S() As Integer
    Public mintTENPO_E() As Integer

    Public gblnDkubn3_Dkubn0_Get As Boolean = False

    Public gblnCancel As Boolean

    Public gintRowCo As Integer

    ''' <summary>
    ''' Output tables are created empty when the form is constructed. No method in this file fills
    ''' them.
    ''' </summary>
    Public gudtOutTable_1 As New DataTable
    Public gudtOutTable_2 As New DataTable
    Public gudtOutTable_3 As New DataTable
    Public gudtOutTable_4 As New DataTable
    Public gudtOutTable_5 As New DataTable

    ''' <summary>
    ''' FncSIIRE_SDateEDate_Get writes these fields. Each call first resets them to 0, so a failed
    ''' lookup leaves 0 rather than the previous result.
    ''' </summary>
    Public gintSDATE As Integer
    Public gintEDATE As Integer

    Private Const C_日付 As Integer = 1
    ' 日付関連
    Private Const C_店舗 As Integer = 3
    Private Const C_仕入 As Integer = 7
    Private Const C_顧客 As Integer = 12
    ''' <summary>
    ''' These constants set the upper bounds of the private arrays below (mstr基本, mstr明細, mstr取得,
    ''' mintGroup, blnTable). Changing a constant resizes its array.
    ''' </summary>
    Private Const C_基本 As Integer = 25
    Private Const C_取得 As Integer = 70
    Private Const C_明細 As Integer = 42
    Private Const C_ソート As Integer = 5
    Private Const C_ヒント As Integer = 10
    Public gstrName As String = "Mate_VB BUMON_OUT"
    Public gstrVER As String = "Ver 評価版 "
    Public gstrPGMID As String = "Frm買掛売掛明細"
    Public gobjCommDB As New clsCommDB.mclsCommDB ' CommDBオブジェクト
    Public gobjCommDBI As New clsCommDB.mclsCommDB ' CommDBオブジェクト
    Public gintIni会社 As Integer ' 会社コード 
    Public gintIni店舗 As Integer ' 店舗コード 
    Public gstrIni名称 As String ' 店舗名称 
    Public gintIni端末 As Integer ' 端末コード 
    Public gstrIni端末名称 As String ' 端末名称 
    Public glngIni担当者 As Long ' アカウント 
    Public gintInt複数起動 As Integer ' 前回実行時の続行 
    Public gstrIniオラクル As String ' 接続先を示す文字列 
    Public gstrIniCSV_READ_PATH As String ' Readフォルダパス(MateServer)
    Public gstrIniCSV_READ_PATHLast As String ' Readフォルダパス(MateServer)
    Public gintIniCSV_READ_Last As Integer
    Public gstrIniCSV_WRITE_PATH As String ' Writeフォルダパス(MateServer)
    Public gstrIniCSV_WRITE_PATHLast As String ' Writeフォルダパス(MateServer)
    Public gintIniCSV_WRITE_Last As Integer
    Public gstrIniEXCEL_PATH As String ' Excelアウトプット用フォルダパス(Client)
    Public gstrIniPDF_PATH As String ' Pdfアウトプット用フォルダパス(Client)
    Public gstrIniLOG_PATH As String ' LOGパス(Client)
    Public gstrIniLOG As String ' LOG出力有無
    Public gintIni端末Level As Integer ' コードマスターメンテナンス
    Public gintIni担当Level As Integer ' 担当者マスターメンテナンス
    Public gintIniメンテMode As Integer ' メンテナンスメニュー実行時のモード
    Public gblnIni実行chk As Boolean ' 実行時のメンテナンスシステムの実行チェック
    Public gintIniSuperPassWord As Integer 'スーパーパスワードの内容
    Public gintIniPrintNo As Integer 'プリンター(帳票・レシート)の台数
    Public gintIni検索 As Integer 'メニュー実行時の検索条件(プラス・マイナス在庫のチェック状態)
    Public gstrAPL_PATH As String ' 実行履歴ファイル保存場所
    Public gintSTART_Date As Integer
    Public gintSTART_Time As Integer
    ''' <summary>
    ''' FncKAURKAN_URInsert_H1112MT creates its command directly from gcnnMate and joins it to
    ''' mtrnOracle. The connection must therefore be open, and the transaction started, before that
    ''' method is called.
    ''' </summary>
    Public gcnnMate As New OracleConnection
    Public gcnnMateI As New OracleConnection
    Public gcmdMate As New OracleCommand
    Public gcmdMateI As New OracleCommand
    Public mobjKMF As New clsKMF.mclsKMF
    Private mbln強制終了 As Boolean = False
    Private mblnDBOpen As Boolean
    Private mdtb明細 As DataTable
    Private mstr基本(C_基本) As String
    Private mstr明細(C_明細) As String
    Private mstr取得(C_取得) As String
    Private mintGroup(C_基本) As Integer
    Private mintGROUP_Max As Integer
    ''' <summary>
    ''' Shared SQL buffer. Every method here resets it to an empty string and rebuilds the whole
    ''' statement before calling the read or write helper, so any earlier contents are discarded.
    ''' </summary>
    Private mstrSQL As String
    Private mstrSQL_Head As String
    Private mstrSQL_Item As String
    Private mstrSQL_Item0 As String
    Private mstrSQL_Item1 As String
    Private mstrSQL_From As String
    Private mstrSQL_From0 As String
    Private mstrSQL_From1 As String
    Private mstrSQL_From2 As String
    Private mstrSQL_Where As String
    Private mstrSQL_Where0 As String
    Private mstrSQL_Where1 As String
    Private mstrSQL_Group As String
    Private blnTable(C_ヒント) As Boolean
    Private strSORT As String
    ''' <summary>
    ''' Filled by fncSQL_Read_Exec. The read methods here read a single row from it and close it
    ''' before returning.
    ''' </summary>
    Private mdrdMate As OracleDataReader '共通するOracleDataReader
    Public mtrnOracle As OracleTransaction
    Private mdrdMateI As OracleDataReader '共通するOracleDataReader
    Public mtrnOracleI As OracleTransaction
#End Region
#End Region
    Public mobjSNAME As New clsSNAME.mclsSNAME
    Public gintITAK_Off As Integer = 0
    Public gintUriITAK_ON As Integer = 0
    Public gintURSyoriTenpo As Integer = 0
    Public gblnBudumi As Boolean = False
    '売掛長期未入金顧客マスター　SIMEDATE取得
    Public Function FncSIIRE_SIME_Date_Get(ByVal intSiire As Integer _
                                           , ByVal intDate As Integer _
                                           , ByVal intTenpoS As Integer _
                                           , ByVal intTenpoE As Integer) As Integer

        Dim intSimeDate As Integer = 0
        mstrSQL = ""
        mstrSQL = mstrSQL & "SELECT "
        ' MAX yields one row even when nothing matches, with NULL as its value. The DBNull check
        ' below turns that case into 0.
        mstrSQL = mstrSQL & "  MAX(NVL(A.DDATE  , 0)) AS DDATE "
        mstrSQL = mstrSQL & " FROM SITZT A "
        mstrSQL = mstrSQL & " WHERE  A.KAISYA  = " & gintIni会社
        mstrSQL = mstrSQL & "   AND  A.DELDATE = 0 "
        mstrSQL = mstrSQL & "   AND  A.SIIRE = " & intSiire
        mstrSQL = mstrSQL & "   AND  A.KUBN = 0 "
        ' The comparison is strict, so a row dated exactly intDate is excluded.
        mstrSQL = mstrSQL & "   AND  A.DDATE < " & intDate
        mstrSQL = mstrSQL & "   AND  A.TENPO BETWEEN " & intTenpoS & " AND " & intTenpoE
        If fncSQL_Read_Exec() = True Then
            With mdrdMate
                If .HasRows = True Then
                    If .Read = True Then
                        If IsDBNull(mdrdMate.Item("DDATE")) = True Then
                            intSimeDate = 0
                        Else
                            intSimeDate = CInt(mdrdMate.Item("DDATE"))
                        End If
                    End If
                Else
                    intSimeDate = 0
                End If
            End With
        Else
            'Rowが取得できない場合
            intSimeDate = -1
        End If
        ' The shared reader is closed on every path, so the next query can reuse mdrdMate.
        mdrdMate.Close()
        Return intSimeDate
    End Function
    '売掛申請書　該当顧客データの削除
    Public Function FncKAURkan_Delete(ByVal intTENPO As Integer, ByVal intTNMTNO As Integer) As Boolean
        Dim blnデータ更新 As Boolean = True
        mstrSQL = ""
        mstrSQL = mstrSQL & " DELETE FROM  KAURKAN "
        mstrSQL = mstrSQL & "   WHERE  KAISYA = " & gintIni会社
        mstrSQL = mstrSQL & "     AND  TENPO  = " & intTENPO
        mstrSQL = mstrSQL & "     AND  TNMTNO = " & intTNMTNO

        blnデータ更新 = FncSQL_Write_Exec()

        Return blnデータ更新
    End Function
    '売掛申請書　該当顧客データの作成
    Public Function FncKAURKAN_Insert(ByVal intTENPO As Integer _
                                      , ByVal intTNMTNO As Integer _
                                      , ByVal intSIIRE As Integer _
                                      , ByVal intSIMEDATE As Integer _
                                      , ByVal intSDATE As Integer _
                                      , ByVal intEDATE As Integer _
                                      ) As Boolean
        Dim blnデータ更新 As Boolean = True
        mstrSQL = ""
        mstrSQL = mstrSQL & " INSERT INTO  KAURKAN  ( "
        mstrSQL = mstrSQL & " KAISYA ,TENPO , TNMTNO ,TTENPO ,CD ,SIMEDATE ,SDATE ,EDATE ) VALUES ( "
        mstrSQL = mstrSQL & "  " & gintIni会社
        mstrSQL = mstrSQL & " ," & intTENPO
        mstrSQL = mstrSQL & " ," & intTNMTNO
        mstrSQL = mstrSQL & " ,0 "
        mstrSQL = mstrSQL & " ," & intSIIRE
        mstrSQL = mstrSQL & " ," & intSIMEDATE
        mstrSQL = mstrSQL & " ," & intSDATE
        mstrSQL = mstrSQL & " ," & intEDATE
        mstrSQL = mstrSQL & " ) "

        blnデータ更新 = FncSQL_Write_Exec()

        Return blnデータ更新
    End Function
    ''' <summary>
    ''' Stores the smallest SDATE and EDATE among KAURKAN rows of this store, terminal and supplier
    ''' in gintSDATE and gintEDATE. Returns False when the query fails or no row matches.
    ''' </summary>
    Public Function FncSIIRE_SDateEDate_Get(ByVal intTENPO As Integer _
                                           , ByVal intTNMTNO As Integer _
                                           , ByVal intTTENPO As Integer _
                                           , ByVal intSIIRE As Integer) As Boolean

        Dim blnRet As Boolean = True
        gintSDATE = 0
        gintEDATE = 0

        mstrSQL = ""
        mstrSQL = mstrSQL & "SELECT "
        ' Each MIN is computed on its own, so the returned SDATE and EDATE can come from different
        ' rows.
        mstrSQL = mstrSQL & "  MIN(NVL(A.SDATE  , 0)) AS S_DATE "
        mstrSQL = mstrSQL & " ,MIN(NVL(A.EDATE  , 0)) AS E_DATE "
        mstrSQL = mstrSQL & " FROM KAURKAN A "
        mstrSQL = mstrSQL & " WHERE  A.KAISYA  = " & gintIni会社
        mstrSQL = mstrSQL & "   AND  A.TENPO  = " & intTENPO
        mstrSQL = mstrSQL & "   AND  A.TNMTNO = " & intTNMTNO
        ' When intTTENPO is 99999, no TTENPO filter is added, and the minimums span every target
        ' store of this store and terminal.
        If intTTENPO <> 99999 Then
            mstrSQL = mstrSQL & "   AND  A.TTENPO = " & intTTENPO
        End If
        mstrSQL = mstrSQL & "   AND  A.CD = " & intSIIRE

        If fncSQL_Read_Exec() = True Then
            With mdrdMate
                If .HasRows = True Then
                    If .Read = True Then
                        ' MIN over no matching rows still returns one row holding NULL: no row matches.
                        If IsDBNull(mdrdMate.Item("S_DATE")) = True Then
                            blnRet = False
                        Else
                            gintSDATE = CInt(mdrdMate.Item("S_DATE"))
                            gintEDATE = CInt(mdrdMate.Item("E_DATE"))
                        End If
                    End If
                Else
                    blnRet = False
                End If
            End With
        Else
            blnRet = False
        End If
        mdrdMate.Close()
        Return blnRet

    End Function
    ''' <summary>
    ''' Inserts one KAURKAN row for every TENPO code of the company within [intTTENPO_S,
    ''' intTTENPO_E], with CD set to the supplier. SIMEDATE is the largest SITZT S_DATE for that
    ''' store and supplier that is earlier than intSDATE, or 0 when there is none. Example: for
    ''' stores 1 to 3, where store 2 has S_DATE 4 and 9 and intSDATE is 8, the rows get SIMEDATE 0,
    ''' 4 and 0.
    ''' </summary>
    Public Function FncKAURKAN_KaInsert(ByVal intTENPO As Integer _
                                        , ByVal intTNMTNO As Integer _
                                        , ByVal intSIIRE As Integer _
                                        , ByVal intTTENPO_S As Integer _
                                        , ByVal intTTENPO_E As Integer _
                                        , ByVal intSDATE As Integer _
                                        , ByVal intEDATE As Integer _
                                        ) As Boolean
        Dim blnデータ更新 As Boolean = True
        mstrSQL = ""
        mstrSQL = mstrSQL & " INSERT INTO  KAURKAN  ( "
        mstrSQL = mstrSQL & " KAISYA ,TENPO , TNMTNO ,TTENPO ,CD ,SIMEDATE ,SDATE ,EDATE )  "
        mstrSQL = mstrSQL & " SELECT "
        mstrSQL = mstrSQL & gintIni会社
        mstrSQL = mstrSQL & ", " & intTENPO
        mstrSQL = mstrSQL & ", " & intTNMTNO
        mstrSQL = mstrSQL & ", Z.TENPO "
        mstrSQL = mstrSQL & ", " & intSIIRE
        ' The outer NVL is needed because MAX over a group with no matching SITZT row gives NULL.
        ' The group still exists because of the outer join.
        mstrSQL = mstrSQL & ", NVL(MAX(NVL(B.S_DATE, 0 )),0) "
        mstrSQL = mstrSQL & ", " & intSDATE
        mstrSQL = mstrSQL & ", " & intEDATE
        mstrSQL = mstrSQL & " FROM SITZT B , "
        mstrSQL = mstrSQL & "( SELECT A.CD AS TENPO FROM TENPO A "
        mstrSQL = mstrSQL & " WHERE A.KAISYA = " & gintIni会社
        mstrSQL = mstrSQL & "   AND A.CD BETWEEN " & intTTENPO_S & " AND " & intTTENPO_E
        mstrSQL = mstrSQL & ") Z "
        ' Every SITZT condition, constants included, carries (+). This keeps each filter inside
        ' the outer join, so stores without matching rows are still inserted. Without (+), such a
        ' condition would drop those stores.
        mstrSQL = mstrSQL & " WHERE " & gintIni会社 & " = B.KAISYA(+)   "
        mstrSQL = mstrSQL & " AND Z.TENPO = B.TENPO(+) "
        mstrSQL = mstrSQL & " AND " & intSIIRE & " = B.SIIRE(+) "
        mstrSQL = mstrSQL & " AND 0 = B.DELDATE(+) "
        mstrSQL = mstrSQL & " AND 0 = B.KUBN(+) "
        mstrSQL = mstrSQL & " AND " & intSDATE & " > B.S_DATE(+)"
        mstrSQL = mstrSQL & " GROUP BY  Z.TENPO  "

        If FncSQL_Write_Exec() = True Then
        Else
            blnデータ更新 = False
        End If
        Return blnデータ更新
    End Function

    ''' <summary>
    ''' Same row-per-store insert as FncKAURKAN_KaInsert, but the date comes from URTZT, matched by
    ''' customer (KYAKU) and limited to DKUBN 100.
    ''' </summary>
    Public Function FncKAURKAN_URInsert(ByVal intTENPO As Integer _
                                        , ByVal intTNMTNO As Integer _
                                        , ByVal lngKYAKU As Long _
                                        , ByVal intTTENPO_S As Integer _
                                        , ByVal intTTENPO_E As Integer _
                                        , ByVal intSDATE As Integer _
                                        , ByVal intEDATE As Integer _
                                        ) As Boolean
        Dim blnデータ更新 As Boolean = True
        mstrSQL = ""
        mstrSQL = mstrSQL & " INSERT INTO  KAURKAN  ( "
        mstrSQL = mstrSQL & " KAISYA ,TENPO , TNMTNO ,TTENPO ,CD ,SIMEDATE ,SDATE ,EDATE )  "
        mstrSQL = mstrSQL & " SELECT "
        mstrSQL = mstrSQL & gintIni会社
        mstrSQL = mstrSQL & ", " & intTENPO
        mstrSQL = mstrSQL & ", " & intTNMTNO
        mstrSQL = mstrSQL & ", Z.TENPO "
        mstrSQL = mstrSQL & ", " & lngKYAKU
        mstrSQL = mstrSQL & ", NVL(MAX(NVL(B.S_DATE, 0 )),0) "
        mstrSQL = mstrSQL & ", " & intSDATE
        mstrSQL = mstrSQL & ", " & intEDATE
        mstrSQL = mstrSQL & " FROM URTZT B , "
        mstrSQL = mstrSQL & "( SELECT A.CD AS TENPO FROM TENPO A "
        mstrSQL = mstrSQL & " WHERE A.KAISYA = " & gintIni会社
        mstrSQL = mstrSQL & "   AND A.CD BETWEEN " & intTTENPO_S & " AND " & intTTENPO_E
        mstrSQL = mstrSQL & ") Z "
        mstrSQL = mstrSQL & " WHERE " & gintIni会社 & " = B.KAISYA(+)   "
        mstrSQL = mstrSQL & " AND Z.TENPO = B.TENPO(+) "
        mstrSQL = mstrSQL & " AND " & lngKYAKU & " = B.KYAKU(+) "
        mstrSQL = mstrSQL & " AND 0 = B.DELDATE(+) "
        mstrSQL = mstrSQL & " AND 0 = B.KUBN(+) "
        ' This condition also has (+) so that it filters joined rows instead of removing stores
        ' that have no URTZT history.
        mstrSQL = mstrSQL & " AND 100 = B.DKUBN(+)"
        mstrSQL = mstrSQL & " AND " & intSDATE & " > B.S_DATE(+)"
        mstrSQL = mstrSQL & " GROUP BY  Z.TENPO  "

        If FncSQL_Write_Exec() = True Then
        Else
            blnデータ更新 = False
        End If
        Return blnデータ更新
    End Function

    ''' <summary>
    ''' Same as FncKAURKAN_URInsert, except that SDATE receives the derived latest S_DATE instead of
    ''' intSDATE. intSDATE is still used as the cutoff in the join.
    ''' </summary>
    Public Function FncKAURKAN_URInsert_F1112MT(ByVal intTENPO As Integer _
                                        , ByVal intTNMTNO As Integer _
                                        , ByVal lngKYAKU As Long _
                                        , ByVal intTTENPO_S As Integer _
                                        , ByVal intTTENPO_E As Integer _
                                        , ByVal intSDATE As Integer _
                                        , ByVal intEDATE As Integer _
                                        ) As Boolean
        Dim blnデータ更新 As Boolean = True
        mstrSQL = ""
        mstrSQL = mstrSQL & " INSERT INTO  KAURKAN  ( "
        mstrSQL = mstrSQL & " KAISYA ,TENPO , TNMTNO ,TTENPO ,CD ,SIMEDATE ,SDATE ,EDATE )  "
        mstrSQL = mstrSQL & " SELECT "
        mstrSQL = mstrSQL & gintIni会社
        mstrSQL = mstrSQL & ", " & intTENPO
        mstrSQL = mstrSQL & ", " & intTNMTNO
        mstrSQL = mstrSQL & ", Z.TENPO "
        mstrSQL = mstrSQL & ", " & lngKYAKU
        mstrSQL = mstrSQL & ", NVL(MAX(NVL(B.S_DATE, 0 )),0) "
        ' This second copy of the MAX expression fills the SDATE column, so SIMEDATE and SDATE are
        ' equal on every inserted row.
        mstrSQL = mstrSQL & ", NVL(MAX(NVL(B.S_DATE, 0 )),0) "
        mstrSQL = mstrSQL & ", " & intEDATE
        mstrSQL = mstrSQL & " FROM URTZT B , "
        mstrSQL = mstrSQL & "( SELECT A.CD AS TENPO FROM TENPO A "
        mstrSQL = mstrSQL & " WHERE A.KAISYA = " & gintIni会社
        mstrSQL = mstrSQL & "   AND A.CD BETWEEN " & intTTENPO_S & " AND " & intTTENPO_E
        mstrSQL = mstrSQL & ") Z "
        mstrSQL = mstrSQL & " WHERE " & gintIni会社 & " = B.KAISYA(+)   "
        mstrSQL = mstrSQL & " AND Z.TENPO = B.TENPO(+) "
        mstrSQL = mstrSQL & " AND " & lngKYAKU & " = B.KYAKU(+) "
        mstrSQL = mstrSQL & " AND 0 = B.DELDATE(+) "
        mstrSQL = mstrSQL & " AND 0 = B.KUBN(+) "
        mstrSQL = mstrSQL & " AND 100 = B.DKUBN(+)"
        mstrSQL = mstrSQL & " AND " & intSDATE & " > B.S_DATE(+)"
        mstrSQL = mstrSQL & " GROUP BY  Z.TENPO  "

        If FncSQL_Write_Exec() = True Then
        Else
            blnデータ更新 = False
        End If
        Return blnデータ更新
    End Function
    ''' <summary>
    ''' Handles many customers at once. An array-bound INSERT writes one row per store in range for
    ''' each customer, with SIMEDATE and SDATE set to 0. A correlated UPDATE then sets both columns
    ''' to the latest URTZT S_DATE before intSDATE. Example: 3 customers and 4 stores in range give
    ''' 12 rows.
    ''' </summary>
    Public Function FncKAURKAN_URInsert_H1112MT(ByVal intTENPO As Integer _
                                        , ByVal intTNMTNO As Integer _
                                        , ByVal lngKYAKU As IEnumerable(Of Long) _
                                        , ByVal intTTENPO_S As Integer _
                                        , ByVal intTTENPO_E As Integer _
                                        , ByVal intSDATE As Integer _
                                        , ByVal intEDATE As Integer _
                                        ) As Boolean
        Dim blnデータ更新 As Boolean = True
        ' This statement is built in a local variable rather than mstrSQL, so the error log below
        ' records exactly the text that failed.
        Dim strsql As String = ""
        strsql = strsql & " INSERT INTO  KAURKAN  ( "
        strsql = strsql & " KAISYA ,TENPO , TNMTNO ,TTENPO ,CD ,SIMEDATE ,SDATE ,EDATE )  "
        strsql = strsql & " SELECT "
        strsql = strsql & gintIni会社
        strsql = strsql & ", " & intTENPO
        strsql = strsql & ", " & intTNMTNO
        strsql = strsql & ", CD "
        ' :KYAKU1 is bound to an array. With ArrayBindCount set, ODP.NET runs the INSERT once for
        ' each element, and each run copies the whole store range.
        strsql = strsql & ", :KYAKU1"
        strsql = strsql & ", 0 "
        strsql = strsql & ", 0 "
        strsql = strsql & ", " & intEDATE


        strsql = strsql & " FROM TENPO "
        strsql = strsql & " WHERE KAISYA = " & gintIni会社
        strsql = strsql & "   AND CD BETWEEN " & intTTENPO_S & " AND " & intTTENPO_E

        Try

            Using cmd = gcnnMate.CreateCommand()
                ' The command joins the shared transaction, so its rows are committed or rolled
                ' back together with the other work done in mtrnOracle.
                cmd.Transaction = mtrnOracle
                cmd.CommandText = strsql
                cmd.ArrayBindCount = lngKYAKU.Count
                cmd.Parameters.Add(New OracleParameter("KYAKU1", OracleDbType.Int64, lngKYAKU.ToArray, ParameterDirection.Input))
                cmd.ExecuteNonQuery()
            End Using

        Catch ex As Exception
            ' On failure, the whole shared transaction is rolled back, not only this insert, and
            ' the UPDATE step is skipped.
            mtrnOracle.Rollback()
            gobjCommDB.psbログ出力ERR("," + gstrPGMID, strsql, Nothing)
            blnデータ更新 = False
        End Try

        ' The UPDATE runs only after the array insert succeeded, because it fills in dates on the
        ' rows that insert just created.
        If blnデータ更新 Then
            mstrSQL = ""
            ' The correlated subquery matches URTZT by company, target store (TTENPO) and customer
            ' (CD). Since U.KYAKU equals K.CD, grouping by U.KYAKU yields at most one row per
            ' KAURKAN row.
            mstrSQL = mstrSQL & " UPDATE KAURKAN K SET (SIMEDATE,SDATE)=( "
            mstrSQL = mstrSQL & " SELECT "
            mstrSQL = mstrSQL & "   NVL(MAX(NVL(U.S_DATE, 0 )),0) ,NVL(MAX(NVL(U.S_DATE, 0 )),0) "
            mstrSQL = mstrSQL & " FROM "
            mstrSQL = mstrSQL & "   URTZT U  "
            mstrSQL = mstrSQL & " WHERE "
            ' These KAURKAN conditions sit inside the subqueries. Together with EXISTS, they limit
            ' the update to rows of this store and terminal.
            mstrSQL = mstrSQL & "   K.KAISYA = " & gintIni会社
            mstrSQL = mstrSQL & "   AND K.TENPO = " & intTENPO
            mstrSQL = mstrSQL & "   AND K.TNMTNO = " & intTNMTNO
            mstrSQL = mstrSQL & "   AND U.KAISYA = K.KAISYA  "
            mstrSQL = mstrSQL & "   AND U.S_DATE < " & intSDATE
            mstrSQL = mstrSQL & "   AND U.TENPO = K.TTENPO  "
            mstrSQL = mstrSQL & "   AND U.KUBN = 0  "
            mstrSQL = mstrSQL & "   AND U.KYAKU=K.CD "
            mstrSQL = mstrSQL & "   AND U.DELDATE = 0  "
            mstrSQL = mstrSQL & "   AND U.DKUBN = 100  "
            mstrSQL = mstrSQL & " GROUP BY U.KYAKU "
            mstrSQL = mstrSQL & " ) "
            ' In Oracle, a correlated UPDATE sets the columns to NULL when the subquery finds
            ' nothing. EXISTS restricts the update to rows that have qualifying URTZT history, so
            ' all other rows keep the 0 written by the insert.
            mstrSQL = mstrSQL & " WHERE EXISTS ( "


            mstrSQL = mstrSQL & " SELECT 1 "

            mstrSQL = mstrSQL & " FROM "
            mstrSQL = mstrSQL & "   URTZT U  "
            mstrSQL = mstrSQL & " WHERE "
            mstrSQL = mstrSQL & "   K.KAISYA = " & gintIni会社
            mstrSQL = mstrSQL & "   AND K.TENPO = " & intTENPO
            mstrSQL = mstrSQL & "   AND K.TNMTNO = " & intTNMTNO
            mstrSQL = mstrSQL & "   AND U.KAISYA = K.KAISYA  "
            mstrSQL = mstrSQL & "   AND U.S_DATE < " & intSDATE
            mstrSQL = mstrSQL & "   AND U.TENPO = K.TTENPO  "
            mstrSQL = mstrSQL & "   AND U.KUBN = 0  "
            mstrSQL = mstrSQL & "   AND U.KYAKU=K.CD "
            mstrSQL = mstrSQL & "   AND U.DELDATE = 0  "
            mstrSQL = mstrSQL & "   AND U.DKUBN = 100  "

            mstrSQL = mstrSQL & " )"

            blnデータ更新 = FncSQL_Write_Exec()
        End If

        Return blnデータ更新
    End Function
    ''' <summary>
    ''' Inserts one KAURKAN row for an explicitly given target store, with SIMEDATE fixed at 0 and
    ''' SDATE and EDATE taken as passed. No date lookup is done.
    ''' </summary>
    Public Function FncKAURKAN_Insert_ITAKUToS(ByVal intTENPO As Integer _
                                               , ByVal intTNMTNO As Integer _
                                               , ByVal intTTENPO As Integer _
                                               , ByVal intSIIRE As Integer _
                                               , ByVal intSDATE As Integer _
                                               , ByVal intEDATE As Integer _
                                               ) As Boolean
        Dim blnデータ更新 As Boolean = True
        mstrSQL = ""
        mstrSQL = mstrSQL & " INSERT INTO  KAURKAN  ( "
        mstrSQL = mstrSQL & " KAISYA ,TENPO , TNMTNO ,TTENPO ,CD ,SIMEDATE ,SDATE ,EDATE  "
        mstrSQL = mstrSQL & "     )  VALUES (  "
        mstrSQL = mstrSQL & gintIni会社
        mstrSQL = mstrSQL & ", " & intTENPO
        mstrSQL = mstrSQL & ", " & intTNMTNO
        mstrSQL = mstrSQL & ", " & intTTENPO
        mstrSQL = mstrSQL & ", " & intSIIRE
        mstrSQL = mstrSQL & ", 0 "
        mstrSQL = mstrSQL & ", " & intSDATE
        mstrSQL = mstrSQL & ", " & intEDATE
        mstrSQL = mstrSQL & " ) "

        If FncSQL_Write_Exec() = True Then
        Else
            blnデータ更新 = False
        End If
        Return blnデータ更新
    End Function
End Class
