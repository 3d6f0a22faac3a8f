' Runs the receivables and payables tally behind a small progress form with a cancel button. Load
' prepares the shared Oracle connection, copies the initial XML settings into globals and reads
' four flags from the other-names master. Shown then runs the tally and hands a sorted copy of the
' result table to one of five global slots before closing. The KAURKAN helpers keep each row's
' columns in parallel module arrays: SubKAURKAN_配列_Redim or SubKAURKAN_配列_Clear sizes them, the
' caller fills them, and the Delete, Insert and URInsert functions bind whole arrays as parameter
' values. mbln強制終了 links Load, Shown and FormClosed so that a failed start closes the form without
' the normal shutdown.
Option Strict Off
Option Explicit On
Imports clsSNAME.mclsSNAME
Imports clsKMF.mclsKMF
Imports clsCommDB.mclsCommDB
Imports Oracle.DataAccess.Client

Partial Public Class mFrm買掛売掛明細
    Inherits System.Windows.Forms.Form

#Region " メンバー定数宣言 "

#End Region

#Region " Windows フォーム デザイナで生成されたコード "

    'Windows フォーム デザイナーで必要です。

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'メモ: 以下のプロシージャは Windows フォーム デザイナーで必要です。
    'Windows フォーム デザイナーを使用して変更できます。  
    'コード エディターを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.pbrsyori = New System.Windows.Forms.ProgressBar()
        Me.SuspendLayout()
        '
        'btnCancel
        '
        Me.btnCancel.Font = New System.Drawing.Font("MS UI Gothic", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.btnCancel.Location = New System.Drawing.Point(56, 104)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(148, 32)
        Me.btnCancel.TabIndex = 11
        Me.btnCancel.Text = "中　止"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.Font = New System.Drawing.Font("MS UI Gothic", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label1.Location = New System.Drawing.Point(16, 16)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(240, 32)
        Me.Label1.TabIndex = 10
        Me.Label1.Text = "集計中です。しばらくお待ちください。"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'pbrsyori
        '
        Me.pbrsyori.Location = New System.Drawing.Point(21, 62)
        Me.pbrsyori.Name = "pbrsyori"
        Me.pbrsyori.Size = New System.Drawing.Size(224, 24)
        Me.pbrsyori.TabIndex = 9
        '
        'mFrm買掛売掛明細
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(275, 161)
        Me.ControlBox = False
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.pbrsyori)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "mFrm買掛売掛明細"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "買掛売掛集計"
        Me.ResumeLayout(False)

    End Sub

#End Region

    ' .Netからの移行に伴いバージョンアップ改修
    ' 日付と時間の取得をAPIからDB(SYSDATE)に変更

    '共通変数

    '↓↓↓2006.11.01 Add
    '↑↑↑2006.11.01 End

    ''' <summary>
    ''' 買掛売掛データの締日を売上データの最終日付で更新します。
    ''' </summary>
    Public Function UpdateKaurkanDate(tenpo As Integer, tnmtno As Integer, sdate As Integer) As Boolean

        ' Only KAURKAN rows for this company, store and terminal are touched. Each is matched by
        ' CD to a customer (KYAKU) in URTZT and gets SIMEDATE set to that customer's latest S_DATE
        ' among live rows (DELDATE 0, KUBN 0, DKUBN 100) strictly before sdate. For example, with
        ' sdate 60 and S_DATE values 40, 55 and 70, SIMEDATE becomes 55. Customers with no
        ' qualifying sales form no group, so their rows keep their old SIMEDATE.
        Dim strSQL As String = String.Empty
        strSQL &= " MERGE /*+ use_hash(K B) */"
        strSQL &= " INTO ("
        strSQL &= "   SELECT"
        strSQL &= "     *"
        strSQL &= "   FROM"
        strSQL &= "     KAURKAN"
        strSQL &= "   WHERE"
        strSQL &= "     KAISYA = {0}"
        strSQL &= "     AND TENPO = {1}"
        strSQL &= "     AND TNMTNO = {2}"
        strSQL &= " ) K"
        strSQL &= "   USING ("
        strSQL &= "     SELECT"
        strSQL &= "       U.KYAKU"
        strSQL &= "       , NVL(MAX(U.S_DATE), 0) AS MAXSDATE"
        strSQL &= "     FROM"
        strSQL &= "       URTZT U"
        strSQL &= "     WHERE"
        strSQL &= "       U.KAISYA = {0}"
        strSQL &= "       AND U.DELDATE = 0"
        strSQL &= "       AND U.KUBN = 0"
        strSQL &= "       AND U.DKUBN = 100"
        strSQL &= "       AND U.S_DATE < {3}"
        strSQL &= "     GROUP BY"
        strSQL &= "       U.KYAKU"
        strSQL &= "   ) B"
        strSQL &= "     ON (B.KYAKU = K.CD)"
        strSQL &= " WHEN MATCHED THEN UPDATE SET K.SIMEDATE = B.MAXSDATE"

        Try
            Using cmd As OracleCommand = gcnnMate.CreateCommand
                cmd.Transaction = mtrnOracle
                ' The values are formatted straight into the text rather than bound. {0} appears
                ' twice, so the company code filters both the target and the source.
                cmd.CommandText = String.Format(strSQL, gintIni会社, tenpo, tnmtno, sdate)
                cmd.ExecuteNonQuery()
            End Using
        Catch ex As Exception
            ' The rollback ends the shared mtrnOracle transaction, so earlier work done in it is
            ' undone too. The caller sees only False.
            mtrnOracle.Rollback()
            gobjCommDB.psbログ出力ERR("," & gstrPGMID, strSQL, Nothing)
            Return False
        End Try

        Return True
    End Function

    ''' <summary>
    ''' Sets every KAURKAN array to zero length (ReDim to -1), so a later bind sends no rows.
    ''' </summary>
    Public Sub SubKAURKAN_配列_Clear()

        ReDim mintKAISYA(-1)
        ReDim mintTENPO(-1)
        ReDim mintTNMTNO(-1)
        ReDim mintTTENPO(-1)
        ReDim mlngCD(-1)
        ReDim mintSIMEDATE(-1)
        ReDim mintSDATE(-1)
        ReDim mintEDATE(-1)
        ReDim mintTENPO_S(-1)
        ReDim mintTENPO_E(-1)

    End Sub
    ''' <summary>
    ''' Each array gets intMax + 1 elements (0 to intMax). For example, intMax 2 gives three.
    ''' Without Preserve, old contents are discarded, so the caller must fill the arrays after this
    ''' call.
    ''' </summary>
    Public Sub SubKAURKAN_配列_Redim(ByVal intMax As Integer)

        ReDim mintKAISYA(intMax)
        ReDim mintTENPO(intMax)
        ReDim mintTNMTNO(intMax)
        ReDim mintTTENPO(intMax)
        ReDim mlngCD(intMax)
        ReDim mintSIMEDATE(intMax)
        ReDim mintSDATE(intMax)
        ReDim mintEDATE(intMax)
        ReDim mintTENPO_S(intMax)
        ReDim mintTENPO_E(intMax)

    End Sub
    ''' <summary>
    ''' Deletes KAURKAN rows keyed by company, store and terminal. The parameter values are whole
    ''' arrays, so index i of mintKAISYA, mintTENPO and mintTNMTNO together describe one key and
    ''' must stay aligned.
    ''' </summary>
    Public Function FncKAURKAN_配列_Delete() As Boolean

        Dim blnReturn As Boolean = True
        Dim oraDB_Cmnd As New OracleCommand
        Dim oraDB_Parameter_KAISYA As OracleParameter
        Dim oraDB_Parameter_TENPO As OracleParameter
        Dim oraDB_Parameter_TNMTNO As OracleParameter
        Dim strSQL As String

        strSQL = ""
        strSQL = strSQL & " DELETE FROM  KAURKAN "
        strSQL = strSQL & "  WHERE  KAISYA = :KAISYA "
        strSQL = strSQL & "    AND  TENPO  = :TENPO "
        strSQL = strSQL & "    AND  TNMTNO = :TNMTNO "

        oraDB_Parameter_KAISYA = New OracleParameter("KAISYA", OracleDbType.Int32)
        oraDB_Parameter_TENPO = New OracleParameter("TENPO", OracleDbType.Int32)
        oraDB_Parameter_TNMTNO = New OracleParameter("TNMTNO", OracleDbType.Int32)

        oraDB_Parameter_KAISYA.Direction = ParameterDirection.Input
        oraDB_Parameter_TENPO.Direction = ParameterDirection.Input
        oraDB_Parameter_TNMTNO.Direction = ParameterDirection.Input

        oraDB_Parameter_KAISYA.Value = mintKAISYA
        oraDB_Parameter_TENPO.Value = mintTENPO
        oraDB_Parameter_TNMTNO.Value = mintTNMTNO

        ' Parameters are added in the order their placeholders appear in the SQL. Keep the two in
        ' step, because positional binding would otherwise pair values with the wrong columns.
        With oraDB_Cmnd
            .Parameters.Add(oraDB_Parameter_KAISYA)
            .Parameters.Add(oraDB_Parameter_TENPO)
            .Parameters.Add(oraDB_Parameter_TNMTNO)
        End With

        ' FncSQL_write_Exec_No runs the text with these parameters and its Boolean is passed back
        ' unchanged.
        blnReturn = FncSQL_write_Exec_No(oraDB_Cmnd, strSQL)

        oraDB_Cmnd = Nothing

        Return blnReturn

    End Function
    ''' <summary>
    ''' Inserts one KAURKAN row per array index from the eight column arrays. All eight must have
    ''' the same length, and the start and end store arrays are not used here.
    ''' </summary>
    Public Function FncKAURKAN_配列_Insert() As Boolean

        Dim blnReturn As Boolean = True
        Dim oraDB_Cmnd As New OracleCommand
        Dim oraDB_Parameter_KAISYA As OracleParameter
        Dim oraDB_Parameter_TENPO As OracleParameter
        Dim oraDB_Parameter_TNMTNO As OracleParameter
        Dim oraDB_Parameter_TTENPO As OracleParameter
        Dim oraDB_Parameter_CD As OracleParameter
        Dim oraDB_Parameter_SIMEDATE As OracleParameter
        Dim oraDB_Parameter_SDATE As OracleParameter
        Dim oraDB_Parameter_EDATE As OracleParameter
        Dim strSQL As String

        strSQL = ""
        strSQL = strSQL & " INSERT INTO  KAURKAN  ( "
        strSQL = strSQL & " KAISYA ,TENPO , TNMTNO ,TTENPO ,CD ,SIMEDATE ,SDATE ,EDATE  "
        strSQL = strSQL & "     )  VALUES (  "
        strSQL = strSQL & "  :KAISYA "
        strSQL = strSQL & " ,:TENPO "
        strSQL = strSQL & " ,:TNMTNO "
        strSQL = strSQL & " ,:TTENPO "
        strSQL = strSQL & " ,:CD "
        strSQL = strSQL & " ,:SIMEDATE "
        strSQL = strSQL & " ,:SDATE "
        strSQL = strSQL & " ,:EDATE "
        strSQL = strSQL & " ) "

        oraDB_Parameter_KAISYA = New OracleParameter("KAISYA", OracleDbType.Int32)
        oraDB_Parameter_TENPO = New OracleParameter("TENPO", OracleDbType.Int32)
        oraDB_Parameter_TNMTNO = New OracleParameter("TNMTNO", OracleDbType.Int32)
        oraDB_Parameter_TTENPO = New OracleParameter("TTENPO", OracleDbType.Int32)
        oraDB_Parameter_CD = New OracleParameter("CD", OracleDbType.Int64)
        oraDB_Parameter_SIMEDATE = New OracleParameter("SIMEDATE", OracleDbType.Int32)
        oraDB_Parameter_SDATE = New OracleParameter("SDATE", OracleDbType.Int32)
        oraDB_Parameter_EDATE = New OracleParameter("EDATE", OracleDbType.Int32)

        oraDB_Parameter_KAISYA.Direction = ParameterDirection.Input
        oraDB_Parameter_TENPO.Direction = ParameterDirection.Input
        oraDB_Parameter_TNMTNO.Direction = ParameterDirection.Input
        oraDB_Parameter_TTENPO.Direction = ParameterDirection.Input
        oraDB_Parameter_CD.Direction = ParameterDirection.Input
        oraDB_Parameter_SIMEDATE.Direction = ParameterDirection.Input
        oraDB_Parameter_SDATE.Direction = ParameterDirection.Input
        oraDB_Parameter_EDATE.Direction = ParameterDirection.Input

        oraDB_Parameter_KAISYA.Value = mintKAISYA
        oraDB_Parameter_TENPO.Value = mintTENPO
        oraDB_Parameter_TNMTNO.Value = mintTNMTNO
        oraDB_Parameter_TTENPO.Value = mintTTENPO
        oraDB_Parameter_CD.Value = mlngCD
        oraDB_Parameter_SIMEDATE.Value = mintSIMEDATE
        oraDB_Parameter_SDATE.Value = mintSDATE
        oraDB_Parameter_EDATE.Value = mintEDATE

        ' The add order matches the column and placeholder order of the VALUES list.
        With oraDB_Cmnd
            .Parameters.Add(oraDB_Parameter_KAISYA)
            .Parameters.Add(oraDB_Parameter_TENPO)
            .Parameters.Add(oraDB_Parameter_TNMTNO)
            .Parameters.Add(oraDB_Parameter_TTENPO)
            .Parameters.Add(oraDB_Parameter_CD)
            .Parameters.Add(oraDB_Parameter_SIMEDATE)
            .Parameters.Add(oraDB_Parameter_SDATE)
            .Parameters.Add(oraDB_Parameter_EDATE)
        End With

        blnReturn = FncSQL_write_Exec_No(oraDB_Cmnd, strSQL)

        oraDB_Cmnd = Nothing

        Return blnReturn

    End Function
    ''' <summary>
    ''' For one customer, adds a KAURKAN row for every store code in the TENPO master of this
    ''' company between TENPO_S and TENPO_E. TTENPO is that store, and SIMEDATE is the customer's
    ''' latest live sale there before SDATE. Example: stores 1 to 3 with sales for the customer only
    ''' at store 2, on S_DATE 40 and 70, and SDATE 60 give SIMEDATE 0, 40 and 0.
    ''' </summary>
    Public Function FncKAURKAN_配列_URInsert() As Boolean

        Dim blnReturn As Boolean = True
        Dim oraDB_Cmnd As New OracleCommand
        Dim oraDB_Parameter_KAISYA As OracleParameter
        Dim oraDB_Parameter_KAISYA1 As OracleParameter
        Dim oraDB_Parameter_KAISYA2 As OracleParameter
        Dim oraDB_Parameter_TENPO As OracleParameter
        Dim oraDB_Parameter_TNMTNO As OracleParameter
        Dim oraDB_Parameter_TTENPO As OracleParameter
        Dim oraDB_Parameter_CD As OracleParameter
        Dim oraDB_Parameter_CD1 As OracleParameter
        Dim oraDB_Parameter_SIMEDATE As OracleParameter
        Dim oraDB_Parameter_SDATE As OracleParameter
        Dim oraDB_Parameter_SDATE1 As OracleParameter
        Dim oraDB_Parameter_EDATE As OracleParameter
        Dim oraDB_Parameter_TENPO_S As OracleParameter
        Dim oraDB_Parameter_TENPO_E As OracleParameter
        Dim strSQL As String

        strSQL = ""
        strSQL = strSQL & " INSERT INTO  KAURKAN  ( "
        strSQL = strSQL & " KAISYA ,TENPO , TNMTNO ,TTENPO ,CD ,SIMEDATE ,SDATE ,EDATE )  "
        strSQL = strSQL & " SELECT "
        strSQL = strSQL & "  :KAISYA "
        strSQL = strSQL & ", :TENPO "
        strSQL = strSQL & ", :TNMTNO "
        strSQL = strSQL & ", Z.TENPO "

        strSQL = strSQL & ", :CD "
        ' SIMEDATE is computed here and TTENPO comes from Z.TENPO, so these two columns take no
        ' bound values.
        strSQL = strSQL & ", NVL(MAX(NVL(B.S_DATE, 0 )),0) "
        strSQL = strSQL & ", :SDATE "
        strSQL = strSQL & ", :EDATE "

        strSQL = strSQL & " FROM URTZT B , "
        strSQL = strSQL & "( SELECT A.CD AS TENPO FROM TENPO A "
        strSQL = strSQL & " WHERE A.KAISYA = :KAISYA1 "
        strSQL = strSQL & "   AND A.CD BETWEEN  :TENPO_S  AND :TENPO_E "
        strSQL = strSQL & ") Z "
        ' Every condition on B carries (+), so it is part of the outer join and not a filter.
        ' Stores without matching sales stay in the result with null B columns, which the NVLs
        ' turn into 0. GROUP BY Z.TENPO yields exactly one row per store.
        strSQL = strSQL & " WHERE :KAISYA2  = B.KAISYA(+)   "
        strSQL = strSQL & " AND Z.TENPO = B.TENPO(+) "
        strSQL = strSQL & " AND :CD1  = B.KYAKU(+) "
        strSQL = strSQL & " AND 0 = B.DELDATE(+) "
        strSQL = strSQL & " AND 0 = B.KUBN(+) "
        strSQL = strSQL & " AND 100 = B.DKUBN(+)"
        strSQL = strSQL & " AND :SDATE1 > B.S_DATE(+)"
        strSQL = strSQL & " GROUP BY  Z.TENPO  "

        oraDB_Parameter_KAISYA = New OracleParameter("KAISYA", OracleDbType.Int32)
        oraDB_Parameter_KAISYA1 = New OracleParameter("KAISYA1", OracleDbType.Int32)
        oraDB_Parameter_KAISYA2 = New OracleParameter("KAISYA2", OracleDbType.Int32)
        oraDB_Parameter_TENPO = New OracleParameter("TENPO", OracleDbType.Int32)
        oraDB_Parameter_TNMTNO = New OracleParameter("TNMTNO", OracleDbType.Int32)
        oraDB_Parameter_TTENPO = New OracleParameter("TTENPO", OracleDbType.Int32)
        oraDB_Parameter_CD = New OracleParameter("CD", OracleDbType.Int64)
        oraDB_Parameter_CD1 = New OracleParameter("CD1", OracleDbType.Int64)
        oraDB_Parameter_SIMEDATE = New OracleParameter("SIMEDATE", OracleDbType.Int32)
        oraDB_Parameter_SDATE = New OracleParameter("SDATE", OracleDbType.Int32)
        oraDB_Parameter_SDATE1 = New OracleParameter("SDATE1", OracleDbType.Int32)
        oraDB_Parameter_EDATE = New OracleParameter("EDATE", OracleDbType.Int32)
        oraDB_Parameter_TENPO_S = New OracleParameter("TENPO_S", OracleDbType.Int32)
        oraDB_Parameter_TENPO_E = New OracleParameter("TENPO_E", OracleDbType.Int32)

        oraDB_Parameter_KAISYA.Direction = ParameterDirection.Input
        oraDB_Parameter_KAISYA1.Direction = ParameterDirection.Input
        oraDB_Parameter_KAISYA2.Direction = ParameterDirection.Input
        oraDB_Parameter_TENPO.Direction = ParameterDirection.Input
        oraDB_Parameter_TNMTNO.Direction = ParameterDirection.Input
        oraDB_Parameter_TTENPO.Direction = ParameterDirection.Input
        oraDB_Parameter_CD.Direction = ParameterDirection.Input
        oraDB_Parameter_CD1.Direction = ParameterDirection.Input
        oraDB_Parameter_SIMEDATE.Direction = ParameterDirection.Input
        oraDB_Parameter_SDATE.Direction = ParameterDirection.Input
        oraDB_Parameter_SDATE1.Direction = ParameterDirection.Input
        oraDB_Parameter_EDATE.Direction = ParameterDirection.Input
        oraDB_Parameter_TENPO_S.Direction = ParameterDirection.Input
        oraDB_Parameter_TENPO_E.Direction = ParameterDirection.Input

        ' The same array feeds KAISYA, KAISYA1 and KAISYA2, and likewise CD and CD1 and SDATE and
        ' SDATE1. Each placeholder occurrence needs its own positional parameter even when the
        ' value repeats.
        oraDB_Parameter_KAISYA.Value = mintKAISYA
        oraDB_Parameter_KAISYA1.Value = mintKAISYA
        oraDB_Parameter_KAISYA2.Value = mintKAISYA
        oraDB_Parameter_TENPO.Value = mintTENPO
        oraDB_Parameter_TNMTNO.Value = mintTNMTNO
        oraDB_Parameter_CD.Value = mlngCD
        oraDB_Parameter_CD1.Value = mlngCD
        oraDB_Parameter_SIMEDATE.Value = mintSIMEDATE
        oraDB_Parameter_SDATE.Value = mintSDATE
        oraDB_Parameter_SDATE1.Value = mintSDATE
        oraDB_Parameter_EDATE.Value = mintEDATE
        oraDB_Parameter_TENPO_S.Value = mintTENPO_S
        oraDB_Parameter_TENPO_E.Value = mintTENPO_E

        ' The twelve parameters follow the placeholder order in the SQL text: the select list,
        ' then the store subquery, then the join conditions.
        With oraDB_Cmnd
            .Parameters.Add(oraDB_Parameter_KAISYA)
            .Parameters.Add(oraDB_Parameter_TENPO)
            .Parameters.Add(oraDB_Parameter_TNMTNO)
            .Parameters.Add(oraDB_Parameter_CD)
            .Parameters.Add(oraDB_Parameter_SDATE)
            .Parameters.Add(oraDB_Parameter_EDATE)
            .Parameters.Add(oraDB_Parameter_KAISYA1)
            .Parameters.Add(oraDB_Parameter_TENPO_S)
            .Parameters.Add(oraDB_Parameter_TENPO_E)
            .Parameters.Add(oraDB_Parameter_KAISYA2)
            .Parameters.Add(oraDB_Parameter_CD1)
            .Parameters.Add(oraDB_Parameter_SDATE1)
        End With

        blnReturn = FncSQL_write_Exec_No(oraDB_Cmnd, strSQL)

        oraDB_Cmnd = Nothing

        Return blnReturn

    End Function

    Private Sub mFrm集計_Load(sender As Object, e As System.EventArgs) Handles MyBase.Load

        ' The window title shows the assembly version.
        Me.Text = "売掛買掛集計(" & Me.ProductVersion & ")"

        ' The common DB object receives the startup folder before the common start routine runs.
        gstrAPL_PATH = Application.StartupPath
        gobjCommDB.mstrPATH = gstrAPL_PATH                       ' Backendのパスを渡す

        ' 共通パートの開始処理
        If gobjCommDB.pfc共通開始(True) = False Then
            ' Only flags the failure. Shown sees mbln強制終了 and closes the form, and FormClosed then
            ' skips the common end routine.
            MsgBox("プログラム開始できませんでした。強制終了いたします。")
            mbln強制終了 = True
            Exit Sub
        End If

        '↓↓↓2006.11.01 Add
        If gcnnMate.State = ConnectionState.Closed Then
            ' If the global connection is closed, the common object opens its own connection and
            ' that becomes the global one. mblnDBOpen records that this form opened it, so
            ' FormClosed knows to close it.
            If gobjCommDB.pfcDBOpen = False Then
                MsgBox("データベースに接続できませんでした。強制終了いたします。")
                mbln強制終了 = True
                Exit Sub
            End If
            gcnnMate = gobjCommDB.mcnnMate
            mblnDBOpen = True
        Else
            ' An already open global connection is handed to the common object instead, and this
            ' form leaves it open at exit.
            gobjCommDB.mcnnMate = gcnnMate
            mblnDBOpen = False
        End If

        ' The KMF and SNAME helpers share the same connection and common object, so their reads
        ' use this session.
        mobjKMF.mcnnMate = gobjCommDB.mcnnMate
        mobjKMF.mobjcommDB = gobjCommDB

        mobjSNAME.mcnnMate = gobjCommDB.mcnnMate
        mobjSNAME.mobjcommDB = gobjCommDB
        '↑↑↑2006.11.01 End

        gobjCommDB.pfcGetSysdate()

        ' Start date and time come from the database SYSDATE fetched by pfcGetSysdate, not from
        ' the local clock.
        gintSTART_Date = gobjCommDB.mintSYSDATE
        gintSTART_Time = gobjCommDB.mintSYSDATE_Time

        '共通変数への代入-----------------------------------------------------------------------------------------------
        gintIni会社 = gobjCommDB.Xml初期設定.Xml会社                  '会社コード
        ' Copies every initial setting from the XML configuration into the program-wide globals
        ' read by the rest of the program.
        gintIni店舗 = gobjCommDB.Xml初期設定.Xml店舗
        gstrIni名称 = gobjCommDB.Xml初期設定.Xml名称
        gintIni端末 = gobjCommDB.Xml初期設定.Xml端末                  '端末コード
        gstrIni端末名称 = gobjCommDB.Xml初期設定.Xml端末名称
        glngIni担当者 = gobjCommDB.Xml初期設定.Xml担当者
        gintInt複数起動 = gobjCommDB.Xml初期設定.Xml複数起動
        gstrIniオラクル = gobjCommDB.Xml初期設定.Xmlオラクル
        gstrIniCSV_READ_PATH = gobjCommDB.Xml初期設定.XmlCSV_READ_PATH
        gstrIniCSV_READ_PATHLast = gobjCommDB.Xml初期設定.XmlCSV_READ_PATHLast
        gintIniCSV_READ_Last = gobjCommDB.Xml初期設定.XmlCSV_READ_Last
        gstrIniCSV_WRITE_PATH = gobjCommDB.Xml初期設定.XmlCSV_WRITE_PATH
        gstrIniCSV_WRITE_PATHLast = gobjCommDB.Xml初期設定.XmlCSV_WRITE_PATHLast
        gintIniCSV_WRITE_Last = gobjCommDB.Xml初期設定.XmlCSV_WRITE_Last
        gstrIniEXCEL_PATH = gobjCommDB.Xml初期設定.XmlEXCEL_PATH
        gstrIniPDF_PATH = gobjCommDB.Xml初期設定.XmlPDF_PATH
        gstrIniLOG_PATH = gobjCommDB.Xml初期設定.XmlLOG_PATH
        gstrIniLOG = gobjCommDB.Xml初期設定.XmlLOG
        gintIni端末Level = gobjCommDB.Xml初期設定.Xml端末Level
        gintIni担当Level = gobjCommDB.Xml初期設定.Xml担当Level
        gintIniメンテMode = gobjCommDB.Xml初期設定.XmlメンテMode
        gblnIni実行chk = gobjCommDB.Xml初期設定.Xml実行チェック
        gintIniSuperPassWord = gobjCommDB.Xml初期設定.XmlSuperPassWord
        gintIniPrintNo = gobjCommDB.Xml初期設定.XmlPrintNo                '20090924追加
        gintIni検索 = gobjCommDB.Xml初期設定.Xml検索

        'その他名称マスタ読込(ITF有効可否)
        gintITAK_Off = 0
        ' Each lookup reuses element 0 of mudtSNAME with key company, main code 999 and a sub
        ' code. When fncその他名_get returns False, the flag keeps the default assigned just before.
        With mobjSNAME
            .mudtSNAME(0).mintKAISYA = gintIni会社
            .mudtSNAME(0).mintMAIN = 999
            .mudtSNAME(0).mlngSUB = 259
            If .fncその他名_get() = True Then
                ' Sub codes 259 and 260 read VALUE2, while 40 and 402 below read VALUE1.
                gintITAK_Off = Convert.ToInt32(.mudtSNAME(0).mdecVALUE2)
            End If
        End With

        'その他名称マスタ読込(売上アタラ有効可否)
        gintUriITAK_ON = 0
        With mobjSNAME
            .mudtSNAME(0).mintKAISYA = gintIni会社
            .mudtSNAME(0).mintMAIN = 999
            .mudtSNAME(0).mlngSUB = 260
            If .fncその他名_get() = True Then
                gintUriITAK_ON = Convert.ToInt32(.mudtSNAME(0).mdecVALUE2)
            End If
        End With

        'その他名称マスタ(商品画面検索条件店舗フラグ読込）
        gintSyohnTenpoLock = 0
        With mobjSNAME
            .mudtSNAME(0).mintKAISYA = gintIni会社                         ' 会社コード
            .mudtSNAME(0).mintMAIN = 999                                 'コード
            .mudtSNAME(0).mlngSUB = 40                                  'サブコード
            If .fncその他名_get() = True Then
                gintSyohnTenpoLock = Convert.ToInt32(.mudtSNAME(0).mdecVALUE1)
            End If
        End With

        'その他名称マスタ読込(伝票区分4を含むかどうかのフラグ）
        gblnContainDkubn4 = False
        With mobjSNAME
            .mudtSNAME(0).mintKAISYA = gintIni会社                        ' 会社コード
            .mudtSNAME(0).mintMAIN = 999                                'コード
            .mudtSNAME(0).mlngSUB = 402                                 ' 参照売売掛集計しない(伝取）
            If .fncその他名_get() Then
                ' The flag is True only when VALUE1 is exactly 1. Any other value, or a missing
                ' row, leaves it False.
                gblnContainDkubn4 = (.mudtSNAME(0).mdecVALUE1 = 1)
            End If
        End With

    End Sub

    ''' <summary>
    ''' After a failed start, only gblnCancel is raised so the caller can tell the run did not
    ''' complete. The common end routine and the connection close are skipped.
    ''' </summary>
    Private Sub mFrm集計_FormClosed(sender As Object, e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed

        If mbln強制終了 Then
            gblnCancel = True
            Exit Sub
        End If

        gobjCommDB.psb共通終了()                           ' 共通パートの終了処理

        '↓↓↓2006.11.01 Add
        If mblnDBOpen Then
            ' The connection is closed only when this form opened it in Load, so a connection it
            ' was given stays open for its owner.
            gobjCommDB.mcnnMate.Close()
        End If
        '↑↑↑2006.11.01 End

    End Sub

    ''' <summary>
    ''' Work starts in Shown, not Load, so the progress form is visible while the tally runs. Either
    ''' way the form closes when this handler ends.
    ''' </summary>
    Private Sub mFrm集計_Shown(sender As Object, e As System.EventArgs) Handles Me.Shown

        If mbln強制終了 Then
            Me.Close()
        Else

            ' gblnCancel is cleared before the main work and may be set during it to request
            ' cancellation.
            gblnCancel = False ''メイン処理実行中キャンセル判定用変数

            mdtb明細 = New DataTable

            ' Order matters: table names are set first, customer codes are converted next, and
            ' subMain_Syori then fills mdtb明細.
            Call subTableName_SET()                         'テーブル名を設定
            Call sub顧客CCD_TO_CD()
            Call subMain_Syori()
            ' The row count is taken from the unsorted table. The sorted copy below has the same
            ' rows.
            gintRowCo = mdtb明細.Rows.Count

            Dim dtb As DataTable
            Dim drv As DataRowView
            Dim dtv As DataView

            ' Clone copies only the columns. Rows are imported one by one from the view sorted by
            ' strSORT, so the copy holds them in that order.
            dtb = mdtb明細.Clone

            dtv = mdtb明細.DefaultView
            dtv.Sort = strSORT
            For Each drv In dtv
                dtb.ImportRow(drv.Row)
            Next

            ' Which global receives the result depends on gintDataTableNo. A value outside 1 to 5
            ' assigns nothing and the sorted copy is dropped.
            Select Case gintDataTableNo
                Case 1
                    gudtOutTable_1 = dtb
                Case 2
                    gudtOutTable_2 = dtb
                Case 3
                    gudtOutTable_3 = dtb
                Case 4
                    gudtOutTable_4 = dtb
                Case 5
                    gudtOutTable_5 = dtb
            End Select

            ' ImportRow copied the rows into dtb, so the working table can be disposed without
            ' affecting the result.
            mdtb明細.Dispose()
        End If

        Me.Close()

    End Sub

End Class
