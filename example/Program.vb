' The host's part, as a caller of the dialog does it: prepares KAURKAN for the settings' store and
' terminal, asks for February's payables by store and supplier, shows the dialog and prints the table.
Imports System.Windows.Forms
Imports Frm買掛売掛明細

Module Program

    Function Main() As Integer
        Dim common As New clsCommDB.mclsCommDB With {.mstrPATH = Application.StartupPath}
        If Not common.pfc共通開始(True) OrElse Not common.pfcDBOpen() Then
            Console.Error.WriteLine("Settings.xml or its database can't be read.")
            Return 1
        End If
        Dim store As Integer = common.Xml初期設定.Xml店舗
        Dim terminal As Integer = common.Xml初期設定.Xml端末

        Dim frm As New mFrm買掛売掛明細
        frm.gcnnMate = common.mcnnMate
        frm.gintIni会社 = common.Xml初期設定.Xml会社
        frm.mtrnOracle = frm.gcnnMate.BeginTransaction()
        frm.FncKAURkan_Delete(store, terminal)
        For Each supplier As Integer In {101, 102, 103}
            If Not frm.FncKAURKAN_KaInsert(store, terminal, supplier, 1, 99999, 20260201, 20260228) Then Return 1
        Next
        frm.mtrnOracle.Commit()

        frm.subPara_new()
        frm.gPara基本(2).intGroup = 0          ' store
        frm.gPara基本(3).intGroup = 1          ' supplier
        For Each item As Integer In {31, 32, 33}   ' carried forward, balance, February's slips
            frm.gPara取得(item).blnGetFlag = True
        Next
        For Each detail As Integer In {1, 2, 3, 4, 6}
            frm.gPara明細(detail).blnGetFlag = True
        Next
        frm.gintDataTableNo = 1
        frm.ShowDialog()
        If frm.gblnCancel Then Return 1

        Dim table As DataTable = frm.gudtOutTable_1
        Console.WriteLine(String.Join(vbTab, table.Columns.Cast(Of DataColumn)().Select(Function(c) c.ColumnName)))
        For Each row As DataRow In table.Rows
            Console.WriteLine(String.Join(vbTab, row.ItemArray))
        Next
        Return 0
    End Function

End Module
