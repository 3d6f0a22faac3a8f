' Stand-in for the maker's common library clsCommDB (settings, database connection, system date,
' log). Settings come from the XML file Settings.xml in mstrPATH: one element a setting, named as the
' Xml初期設定 member without its "Xml" prefix, under a root element; オラクル is the connection string.
Imports System.Data
Imports System.IO
Imports System.Xml.Linq
Imports Oracle.DataAccess.Client

Namespace clsCommDB

    Public Class 初期設定
        Public Xml会社 As Integer
        Public Xml店舗 As Integer
        Public Xml名称 As String
        Public Xml端末 As Integer
        Public Xml端末名称 As String
        Public Xml担当者 As Long
        Public Xml複数起動 As Integer
        Public Xmlオラクル As String
        Public XmlCSV_READ_PATH As String
        Public XmlCSV_READ_PATHLast As String
        Public XmlCSV_READ_Last As Integer
        Public XmlCSV_WRITE_PATH As String
        Public XmlCSV_WRITE_PATHLast As String
        Public XmlCSV_WRITE_Last As Integer
        Public XmlEXCEL_PATH As String
        Public XmlPDF_PATH As String
        Public XmlLOG_PATH As String
        Public XmlLOG As String
        Public Xml端末Level As Integer
        Public Xml担当Level As Integer
        Public XmlメンテMode As Integer
        Public Xml実行チェック As Boolean
        Public XmlSuperPassWord As Integer
        Public XmlPrintNo As Integer
        Public Xml検索 As Integer
    End Class

    Public Class mclsCommDB

        Public Const SettingsFile As String = "Settings.xml"

        Public mstrPATH As String = ""
        Public Xml初期設定 As New 初期設定
        Public mcnnMate As New OracleConnection
        Public mintSYSDATE As Integer
        Public mintSYSDATE_Time As Integer

        ''' <summary>Reads the settings; False when the file is missing or unreadable.</summary>
        Public Function pfc共通開始(ByVal blnLog As Boolean) As Boolean
            Try
                Dim root As XElement = XDocument.Load(Path.Combine(mstrPATH, SettingsFile)).Root
                For Each field As Reflection.FieldInfo In GetType(初期設定).GetFields()
                    Dim element As XElement = root.Element(field.Name.Substring(3))
                    If element IsNot Nothing Then
                        field.SetValue(Xml初期設定, Convert.ChangeType(element.Value, field.FieldType, Globalization.CultureInfo.InvariantCulture))
                    End If
                Next
            Catch ex As Exception
                Return False
            End Try
            Return True
        End Function

        ''' <summary>Opens mcnnMate from the settings' connection string; False when it can't.</summary>
        Public Function pfcDBOpen() As Boolean
            Try
                mcnnMate = New OracleConnection(Xml初期設定.Xmlオラクル)
                mcnnMate.Open()
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>Sets mintSYSDATE (yyyymmdd) and mintSYSDATE_Time (hhmmss) from the database clock.</summary>
        Public Sub pfcGetSysdate()
            Using cmd As OracleCommand = mcnnMate.CreateCommand()
                cmd.CommandText = "SELECT CAST(strftime('%Y%m%d', 'now', 'localtime') AS INTEGER) AS D, CAST(strftime('%H%M%S', 'now', 'localtime') AS INTEGER) AS T"
                Dim rdr As OracleDataReader = cmd.ExecuteReader()
                rdr.Read()
                mintSYSDATE = CInt(rdr("D"))
                mintSYSDATE_Time = CInt(rdr("T"))
                rdr.Close()
            End Using
        End Sub

        Public Sub psbログ出力(ByVal strText As String)
            WriteLog("INFO", strText, "")
        End Sub

        Public Sub psbログ出力ERR(ByVal strPGMID As String, ByVal strSQL As String, ByVal ex As Exception)
            WriteLog("ERR", strPGMID, strSQL)
        End Sub

        Public Sub psbログ出力ERR_LOG(ByVal strPGMID As String, ByVal strSQL As String, ByVal ex As Exception)
            WriteLog("ERR_LOG", strPGMID, strSQL)
        End Sub

        Public Sub psb共通終了()
            WriteLog("INFO", "END", "")
        End Sub

        ''' <summary>Appends one line to Frm.log under the settings' log path (mstrPATH when none is set).</summary>
        Private Sub WriteLog(ByVal strKind As String, ByVal strText As String, ByVal strSQL As String)
            Dim folder As String = If(String.IsNullOrEmpty(Xml初期設定.XmlLOG_PATH), mstrPATH, Xml初期設定.XmlLOG_PATH)
            If folder <> "" Then Directory.CreateDirectory(folder)
            File.AppendAllText(Path.Combine(folder, "Frm.log"),
                               String.Join(vbTab, Date.Now.ToString("yyyy/MM/dd HH:mm:ss"), strKind, strText, strSQL.Replace(vbCrLf, " ").Replace(vbLf, " ")) & vbLf)
        End Sub
    End Class

End Namespace
