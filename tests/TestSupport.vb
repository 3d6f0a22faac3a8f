Imports System.Collections.Generic
Imports System.IO
Imports System.Linq
Imports System.Windows.Forms
Imports Oracle.DataAccess.Client
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' A fresh database made from src/schema.sql plus the given statements, and the Settings.xml that
''' the dialog reads from Application.StartupPath (company 1, store 1, terminal 1).
''' </summary>
Friend Class TestDb
    ''' <summary>
    ''' Each instance gets a new GUID-named temp folder, so the database and log of one test never
    ''' mix with another's. The settings file is shared, and the assembly therefore runs tests one
    ''' at a time.
    ''' </summary>
    Public ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "frmtest_" & Guid.NewGuid().ToString("N"))
    Public ReadOnly DbPath As String = Path.Combine(Folder, "test.db")

    Public Sub New(ParamArray statements() As String)
        Directory.CreateDirectory(Folder)
        ' The database file exists, empty, before the first Connect opens it.
        File.WriteAllBytes(DbPath, New Byte() {})
        Using cnn As OracleConnection = Connect()
            ' schema.sql is read from the test binaries' folder. The statements then run in array
            ' order on one connection, so a later UPDATE sees earlier inserts.
            Exec(cnn, File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "schema.sql")))
            For Each statement As String In statements
                Exec(cnn, statement)
            Next
        End Using
        ' The settings are written last, once the data is in place. Every Run after this reads
        ' this database until another TestDb rewrites the file.
        WriteSettings("Data Source=" & DbPath)
    End Sub

    Public Sub WriteSettings(ByVal connection As String)
        ' LOG_PATH points at Folder, which is where Log looks for Frm.log.
        Dim xml As New XElement("Settings",
                                New XElement("会社", 1), New XElement("店舗", 1), New XElement("端末", 1),
                                New XElement("オラクル", connection), New XElement("LOG_PATH", Folder))
        xml.Save(SettingsPath)
    End Sub

    Public Shared ReadOnly Property SettingsPath As String
        Get
            ' The path is the same for every instance, so each constructor overwrites the previous
            ' test's settings.
            Return Path.Combine(Application.StartupPath, clsCommDB.mclsCommDB.SettingsFile)
        End Get
    End Property

    Public ReadOnly Property Log As String
        Get
            Dim file As String = Path.Combine(Folder, "Frm.log")
            ' Returns an empty string when no log was written, so a failing assert then shows no
            ' message.
            Return If(IO.File.Exists(file), IO.File.ReadAllText(file), "")
        End Get
    End Property

    ''' <summary>
    ''' The caller owns the opened connection and must dispose of it, as the tests' Using blocks do.
    ''' </summary>
    Public Function Connect() As OracleConnection
        Dim cnn As New OracleConnection("Data Source=" & DbPath)
        cnn.Open()
        Return cnn
    End Function

    Public Shared Sub Exec(ByVal cnn As OracleConnection, ByVal sql As String)
        Using cmd As OracleCommand = cnn.CreateCommand()
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    Public Function Query(ByVal sql As String) As DataTable
        ' Load has read every row before End Using closes the reader and connection, so the
        ' returned table stays usable.
        Using cnn As OracleConnection = Connect(), cmd As OracleCommand = cnn.CreateCommand()
            cmd.CommandText = sql
            Dim table As New DataTable
            table.Load(cmd.ExecuteReader())
            Return table
        End Using
    End Function
End Class

Friend Module Dialog
    ''' <summary>Shows the dialog as a host does: subPara_new, the caller's parameters, ShowDialog.</summary>
    Public Function Run(ByVal setup As Action(Of Frm買掛売掛明細.mFrm買掛売掛明細)) As Frm買掛売掛明細.mFrm買掛売掛明細
        ' subPara_new and gintDataTableNo = 1 come before setup, so the caller's parameters are
        ' applied on top of them. ShowDialog blocks until the dialog closes, after which its
        ' output fields are read.
        Dim frm As New Frm買掛売掛明細.mFrm買掛売掛明細
        frm.subPara_new()
        frm.gintDataTableNo = 1
        setup(frm)
        frm.ShowDialog()
        Return frm
    End Function

    ''' <summary>Does the host's part before the dialog: its own connection and transaction, committed after work.</summary>
    Public Sub InTransaction(ByVal frm As Frm買掛売掛明細.mFrm買掛売掛明細, ByVal db As TestDb, ByVal work As Action)
        ' The dialog is handed this connection and its transaction. Commit runs only if work
        ' returns normally; an exception leaves the transaction uncommitted.
        frm.gcnnMate = db.Connect()
        frm.gintIni会社 = 1
        frm.mtrnOracle = frm.gcnnMate.BeginTransaction()
        work()
        frm.mtrnOracle.Commit()
    End Sub

    ''' <summary>Groups by the given 基本 items in order; flags the 取得 and 明細 items.</summary>
    Public Sub Ask(ByVal frm As Frm買掛売掛明細.mFrm買掛売掛明細, ByVal groups() As Integer, ByVal items() As Integer, ByVal details() As Integer)
        For i As Integer = 0 To groups.Length - 1
            ' intGroup takes each item's position in the array, so the first group is 0, the
            ' second 1, and so on.
            frm.gPara基本(groups(i)).intGroup = i
        Next
        For Each item As Integer In items
            frm.gPara取得(item).blnGetFlag = True
        Next
        For Each detail As Integer In details
            frm.gPara明細(detail).blnGetFlag = True
        Next
    End Sub

    Public Sub Range(ByVal frm As Frm買掛売掛明細.mFrm買掛売掛明細, ByVal item As Integer, ByVal lngFrom As Long, ByVal lngTo As Long)
        ' Sets the flag together with both bounds; an item whose flag is not set keeps whatever
        ' bounds it had.
        frm.gPara基本(item).blnWhereFlag = True
        frm.gPara基本(item).lngFrom = lngFrom
        frm.gPara基本(item).lngTo = lngTo
    End Sub

    ''' <summary>The returned rows as "key=value" text, one line a row, in table order.</summary>
    Public Function Dump(ByVal table As DataTable, ParamArray columns() As String) As String
        ' Columns are joined by spaces and rows by LF, with no trailing LF, and values are written
        ' in invariant culture. An empty table gives "", and DBNull gives an empty value.
        Return String.Join(vbLf, table.Rows.Cast(Of DataRow)().Select(
            Function(r) String.Join(" ", columns.Select(Function(c) c & "=" & Convert.ToString(r(c), Globalization.CultureInfo.InvariantCulture)))))
    End Function

    ''' <summary>Closes every message box the dialog shows while action runs, and returns their texts.</summary>
    Public Function DismissingMessages(ByVal action As Action) As List(Of String)
        Dim texts As New List(Of String)
        ' This WinForms timer ticks on the UI thread only while a message loop runs, such as
        ' during ShowDialog inside action. Every 50 ms it closes each open form other than the
        ' dialog itself. The timer is disposed, and stops, when action returns.
        Using timer As New Timer With {.Interval = 50}
            AddHandler timer.Tick, Sub()
                                       For Each box As Form In Application.OpenForms.Cast(Of Form)().Where(Function(f) Not TypeOf f Is Frm買掛売掛明細.mFrm買掛売掛明細).ToList()
                                           ' Mono's message box paints its text, which it keeps in a private field.
                                           Dim field = box.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
                                           texts.Add(If(field Is Nothing, box.Text, CStr(field.GetValue(box))))
                                           box.Close()
                                       Next
                                   End Sub
            timer.Start()
            action()
        End Using
        Return texts
    End Function
End Module
