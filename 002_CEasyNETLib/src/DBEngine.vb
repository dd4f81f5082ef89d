' Wraps OLE DB access behind small integer handles. Connect builds a connection string from the
' stored settings in dataConnect, opens it in the first free of five connection slots, and returns
' the slot index plus one as the connection id. ResultSQL does the same for ten reader slots that
' all connections share. Callers pass those ids to ExecuteSQL, the transaction functions, MoveNext
' and the GetValue functions, each of which checks the id and the slot before touching the OLE DB
' object. Caught failures come back as 0, False or a fallback value, set errorString for
' GetErrorString, and are written to a text log filtered by logLevel.
Option Strict On
Option Explicit On 

Imports System
Imports System.ComponentModel
Imports System.Data.OleDb
Imports System.IO
Imports System.Xml

''' <summary>
''' Derives from Component so it can sit in a designer container. Disposing it closes every
''' connection still open through FreeMyClass.
''' </summary>
Public Class DBEngine
    Inherits System.ComponentModel.Component

#Region "プライベート定数/構造体の型定義"
    ''' <summary>
    ''' Connection ids run from 1 to MAX_CONNECTION and result ids from 1 to MAX_RESULT. Each id is
    ''' its array index plus one.
    ''' </summary>
    Private Const MAX_CONNECTION As Short = 5
    Private Const MAX_RESULT As Short = 10

    Private Const ERR_MAX_CONNECT As String = "これ以上の同時接続は行えません。"
    Private Const ERR_MAX_RESULT As String = "これ以上同時に結果セットを取得することはできません。"
    Private Const ERR_MAX_TRAN As String = "これ以上同時にトランザクションをかけることはできません。"
    Private Const ERR_CUTOFF_ID As String = "IDの指定に誤りがあります。"
    Private Const ERR_NON_CONNECT As String = "指定の接続IDは現在､接続されていません。"
    Private Const ERR_NON_RESULT As String = "指定の結果セットIDは現在､開かれていません。"
    Private Const ERR_NON_TRAN As String = "指定のトランザクションは現在､開始されていません。"

    ''' <summary>
    ''' One set of connection settings. dataConnect is the only instance, and Connect reads it
    ''' afresh on every call.
    ''' </summary>
    Private Structure CONNECTION_DATA
        Dim dbmsKind As Short               'DBMSの種類(1:HDB,2:SQLServer,3:Oracle)
        Dim server As String                '.SQLServer･HDBサーバー名 .Oracle=ネット名
        Dim user As String                  'データベース接続 ユーザー
        Dim password As String              'データベース接続 パスワード
        Dim defDb As String                 'SQL Server:デフォルトDB / Oracle:null
        Dim path As String                  'MDBファイルパス
        Dim oleDb As String                 'OLE-DB プロバイダー
        Dim oleConnection As String         'OLE直接接続文字列
        Dim execSQL1 As String              '接続直後に実行するSQL文1
        Dim execSQL2 As String              '接続直後に実行するSQL文2
        Dim execSQL3 As String              '接続直後に実行するSQL文3
    End Structure
#End Region

#Region "変数宣言"
    Private errorString As String
    ''' <summary>
    ''' An array declared with (MAX_CONNECTION) has elements 0 to 5, but the slot searches only use
    ''' 0 to 4, so the last element stays unused. A Nothing entry marks a free connection slot.
    ''' </summary>
    Private oleCnt(MAX_CONNECTION) As OleDbConnection                   '接続オブジェクト
    ''' <summary>
    ''' A command that is not Nothing marks the result slot as taken, and ResultClose clears it.
    ''' Result slots are not tied to any one connection, so one connection may hold several of them.
    ''' </summary>
    Private oleRCmd(MAX_RESULT) As OleDbCommand                         '結果セット取得用コマンド
    Private oleRSet(MAX_RESULT) As OleDbDataReader                      '結果セットオブジェクト
    ''' <summary>
    ''' Holds at most one open transaction per connection. ExecuteSQL and ResultSQL attach it to
    ''' every new command they create on that connection.
    ''' </summary>
    Private oleTran(MAX_CONNECTION) As OleDbTransaction                 '各接続におけるトランザクション
    ''' <summary>
    ''' Written by Connect and read by GetDBMSKind and the date overload of CvFld. Cutoff leaves the
    ''' value in place.
    ''' </summary>
    Private dbmsKind(MAX_CONNECTION) As Short                           '各接続におけるDBMS種別
    ''' <summary>
    ''' Threshold for WriteOutputLog: a message is written only when its level is at or below this
    ''' value, so 0 turns logging off.
    ''' </summary>
    Private logLevel As Short
    Private logFile As String
    ''' <summary>
    ''' Settings for the next Connect. The properties, ResetConnectionData and WriteConnectionData
    ''' all read or write this one copy.
    ''' </summary>
    Private dataConnect As CONNECTION_DATA
#End Region

#Region "Windows フォーム デザイナで生成されたコード "
    Public Sub New(ByVal Container As System.ComponentModel.IContainer)
        ' Runs the parameterless constructor first, so settings are loaded before the component
        ' joins the container that later disposes it.
        MyClass.New()

        'Windows.Forms クラス コンポーネント デザイナでサポートされています。
        Container.Add(Me)
    End Sub

    ''' <summary>
    ''' Settings, including the log level and log file, are loaded here through InitMyClass, so
    ''' logging is configured before the first database call.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'この呼び出しは、コンポーネント デザイナで必要です。
        InitializeComponent()

        '初期化する処理はここに追加します。
        InitMyClass()
    End Sub

    'コンポーネントは、dispose をオーバーライドし、コンポーネント一覧をクリーンアップするために
    'Component によって必要とされます。
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
            ' Open connections are closed only on explicit disposal. A call with disposing False
            ' leaves them untouched.
            FreeMyClass()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'コンポーネント デザイナで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャはコンポーネント デザイナで必要です。
    'コンポーネント デザイナを使用して変更してください。
    'コード エディタを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
    End Sub

#End Region

    ''' <summary>
    ''' Returns the message set by the last failing call. A success does not clear it, so check the
    ''' call's own return value first.
    ''' </summary>
    Public Function GetErrorString() As String
        GetErrorString = errorString
    End Function

    ''' <summary>
    ''' Returns the new connection id (1 to 5), or 0 when no slot is free or opening the connection
    ''' throws.
    ''' </summary>
    Public Function Connect() As Short
        Dim dbConnect As String
        Dim logConnect As String
        Dim i As Integer

        '接続文字列を組み立てる
        dbConnect = "Provider=" & dataConnect.oleDb & ";"
        ' Kind 1 joins server as a file name onto path, or onto the assembly directory when path
        ' is empty. Kinds 2 and 3 add user, password and server keys. Any other kind appends the
        ' raw ConnectStr after the Provider key.
        If dataConnect.dbmsKind = 1 Then
            If dataConnect.path = "" Then
                dbConnect = dbConnect & "Data Source=" & GetAppDir() & "\" & dataConnect.server
            Else
                dbConnect = dbConnect & "Data Source=" & dataConnect.path & "\" & dataConnect.server
            End If
        ElseIf dataConnect.dbmsKind = 2 Then
            dbConnect = dbConnect & "Persist Security Info=False;User ID=" & dataConnect.user & _
                    ";Password=" & dataConnect.password & ";Initial Catalog=" & dataConnect.defDb & _
                    ";Data Source=" & dataConnect.server
        ElseIf dataConnect.dbmsKind = 3 Then
            dbConnect = dbConnect & "User ID=" & dataConnect.user & ";Password=" & dataConnect.password & _
                    ";Data Source=" & dataConnect.server
        Else
            dbConnect = dbConnect & dataConnect.oleConnection
        End If

        'ログにはパスワードを出力しない
        logConnect = dbConnect
        ' Skipped for an empty password, because replacing a bare "Password=" would insert
        ' asterisks into the log that are not in the real string. For a raw ConnectStr, masking
        ' works only if it contains "Password=" followed by the stored password.
        If dataConnect.password <> "" Then logConnect = logConnect.Replace("Password=" & dataConnect.password, "Password=****")

        '接続IDを決定する
        WriteOutputLog("接続=SQL:Open=[" & logConnect & "]", 2)
        ' If no slot is Nothing, the loop ends with i equal to MAX_CONNECTION, which the next test
        ' reports as a full table. Example: with slots 0 and 1 in use and slot 2 free, i is 2 and
        ' the returned id is 3.
        For i = 0 To MAX_CONNECTION - 1
            If oleCnt(i) Is Nothing Then Exit For
        Next
        If i >= MAX_CONNECTION Then
            errorString = ERR_MAX_CONNECT
            WriteOutputLog("接続=失敗:[" & errorString & "]", 1)
            Return 0
        End If

        'オブジェクトを生成し、接続する
        Try
            oleCnt(i) = New OleDbConnection
            oleCnt(i).ConnectionString = dbConnect
            oleCnt(i).Open()
            ' The kind is recorded only after Open succeeds.
            dbmsKind(i) = dataConnect.dbmsKind
            WriteOutputLog("接続=成功:[" & (i + 1).ToString & "]", 3)

            ' Startup statements run in order 1 to 3. A failing one is logged by ExecuteSQL but
            ' does not stop the later ones or make Connect return 0.
            If dataConnect.execSQL1 <> "" Then ExecuteSQL(CShort(i + 1), dataConnect.execSQL1)
            If dataConnect.execSQL2 <> "" Then ExecuteSQL(CShort(i + 1), dataConnect.execSQL2)
            If dataConnect.execSQL3 <> "" Then ExecuteSQL(CShort(i + 1), dataConnect.execSQL3)

            Return CShort(i + 1)
        Catch exOLE As OleDbException
            SetOleDBError("接続=失敗", exOLE)
        Catch ex As Exception
            WriteOutputLog("接続=失敗:[エラー原因不明]", 1)
        End Try

        ' Reached only after an exception, so the slot taken above is released for a later
        ' Connect.
        oleCnt(i) = Nothing
        Return 0
    End Function

    ''' <summary>
    ''' Returns True for any valid id, including a slot that is already closed. Result sets opened
    ''' on this connection keep their result slots until ResultClose is called.
    ''' </summary>
    Public Function Cutoff(ByVal connectId As Short) As Boolean

        'パラメータのチェック
        If connectId = 0 Or connectId > MAX_CONNECTION Then
            errorString = ERR_CUTOFF_ID
            WriteOutputLog("切断=失敗:[" & errorString & "]", 1)
            Return False
        End If

        '再切断はOkと見なす
        If oleCnt(connectId - 1) Is Nothing Then
            WriteOutputLog("切断=無効:[既に切断されています]", 1)
            Return True
        End If

        'コネクションオブジェクトの破棄
        WriteOutputLog("切断=SQL:Close", 2)
        oleCnt(connectId - 1).Close()
        oleCnt(connectId - 1) = Nothing
        ' Close rolls back the open transaction, so its slot is freed for the next Connect here.
        oleTran(connectId - 1) = Nothing         'トランザクション解放
        WriteOutputLog("切断=成功:[" & connectId.ToString & "]", 3)
        Return True
    End Function

    ''' <summary>
    ''' Returns 99 for an id out of range. A valid but closed slot returns the kind it last held, or
    ''' 0 if it was never used.
    ''' </summary>
    Public Function GetDBMSKind(ByVal connectId As Short) As Short

        If connectId = 0 Or connectId > MAX_CONNECTION Then
            GetDBMSKind = 99
        Else
            GetDBMSKind = dbmsKind(connectId - 1)
        End If

    End Function

    ''' <summary>
    ''' Fills dataConnect from DBConect.xml in the assembly directory. It falls back to the built-in
    ''' defaults when the file is absent or any read throws. ReadElementString requires the elements
    ''' in exactly the order WriteConnectionData writes them. Log settings are read or defaulted
    ''' only when connectionOnly is False.
    ''' </summary>
    Public Sub ResetConnectionData(Optional ByVal connectionOnly As Boolean = True)
        Dim reader As XmlTextReader = Nothing
        Try
            ' Dir returns an empty string when the file does not exist, which skips straight to
            ' the defaults below.
            If Dir(GetAppDir() & "DBConect.xml", FileAttribute.Normal) <> "" Then
                reader = New XmlTextReader(GetAppDir() & "DBConect.xml")
                ' With no resolver, the reader does not fetch external resources named in the
                ' document.
                reader.XmlResolver = Nothing
                reader.MoveToContent()
                reader.ReadStartElement("Connection")
                dataConnect.dbmsKind = CShort(reader.ReadElementString("DBMSKind"))
                dataConnect.server = reader.ReadElementString("Server")
                dataConnect.user = reader.ReadElementString("User")
                dataConnect.password = reader.ReadElementString("Password")
                dataConnect.defDb = reader.ReadElementString("DefaultDB")
                dataConnect.path = reader.ReadElementString("DBPath")
                dataConnect.oleDb = reader.ReadElementString("OleDB")
                dataConnect.oleConnection = reader.ReadElementString("ConnectStr")
                dataConnect.execSQL1 = reader.ReadElementString("ExecSQL1")
                dataConnect.execSQL2 = reader.ReadElementString("ExecSQL2")
                dataConnect.execSQL3 = reader.ReadElementString("ExecSQL3")
                ' A file written with connectionOnly True has no LogLevel element. Reading such a
                ' file here with False throws, and every setting then falls back to the defaults.
                If connectionOnly = False Then
                    logLevel = CShort(reader.ReadElementString("LogLevel"))
                    logFile = reader.ReadElementString("LogFile")
                End If
                reader.Close()
                ' Leaving here skips the defaults. An exception instead falls through to them,
                ' overwriting any fields already read.
                Exit Sub
            End If
        Catch
            If Not reader Is Nothing Then reader.Close()
            ' On the first load, logLevel is still 0 unless LogLevel was already read, so this
            ' level-1 message is normally dropped.
            WriteOutputLog("読込=失敗:[接続情報保存用のXMLからの読み込みに失敗しました]", 1)
        End Try

        'デフォルトの接続情報
        dataConnect.dbmsKind = 1
        dataConnect.server = "NetDEMO.mdb"
        dataConnect.user = "sa"
        dataConnect.password = ""
        dataConnect.defDb = "NETDEMO"
        dataConnect.path = ""
        dataConnect.oleDb = "Microsoft.Jet.OLEDB.4.0"
        dataConnect.oleConnection = ""
        dataConnect.execSQL1 = ""
        dataConnect.execSQL2 = ""
        dataConnect.execSQL3 = ""
        If connectionOnly = False Then
            logLevel = 0
            logFile = GetAppDir() & "DBOutput.log"
        End If
    End Sub

    ''' <summary>
    ''' Saves dataConnect to DBConect.xml in the assembly directory, in the element order
    ''' ResetConnectionData expects. Returns False, after logging, when writing throws. InitMyClass
    ''' reads with connectionOnly False, so only a file written with False keeps the log settings
    ''' across restarts.
    ''' </summary>
    Public Function WriteConnectionData(Optional ByVal connectionOnly As Boolean = True) As Boolean
        Try
            ' Text.Encoding.Default is the system code page. The writer names it in the XML
            ' declaration, so the reader decodes the file the same way.
            Dim writer As XmlTextWriter = New XmlTextWriter(GetAppDir() + "DBConect.xml", Text.Encoding.Default)
            writer.WriteStartDocument(True)
            writer.WriteStartElement("Connection")
            writer.WriteElementString("DBMSKind", dataConnect.dbmsKind.ToString)
            writer.WriteElementString("Server", dataConnect.server)
            writer.WriteElementString("User", dataConnect.user)
            writer.WriteElementString("Password", dataConnect.password)
            writer.WriteElementString("DefaultDB", dataConnect.defDb)
            writer.WriteElementString("DBPath", dataConnect.path)
            writer.WriteElementString("OleDB", dataConnect.oleDb)
            writer.WriteElementString("ConnectStr", dataConnect.oleConnection)
            writer.WriteElementString("ExecSQL1", dataConnect.execSQL1)
            writer.WriteElementString("ExecSQL2", dataConnect.execSQL2)
            writer.WriteElementString("ExecSQL3", dataConnect.execSQL3)
            If connectionOnly = False Then
                writer.WriteElementString("LogLevel", logLevel.ToString)
                writer.WriteElementString("LogFile", logFile)
            End If
            writer.WriteEndElement()
            writer.WriteEndDocument()
            writer.Close()
            Return True
        Catch
            WriteOutputLog("登録=失敗:[接続情報保存用のXMLへの書き込みに失敗しました]", 1)
        End Try
        Return False
    End Function

    Public Sub SetupConnectionData()
    End Sub

#Region "SQL文作成支援関数"
    ''' <summary>
    ''' Quotes text for SQL by doubling each single quote: it's becomes 'it''s'. The connectId
    ''' argument is not used by this overload.
    ''' </summary>
    Public Function CvFld(ByVal connectId As Short, ByVal data As String) As String
        If data.LastIndexOf("'") < 0 Then
            CvFld = "'" & data & "'"
        Else
            data = data.Replace("'", "''")
            CvFld = "'" & data & "'"
        End If
    End Function

    ''' <summary>
    ''' Mode 1 gives the date only, mode 2 the time only, and any other value both. A kind-1
    ''' connection gets # delimiters and every other kind, including an invalid id, gets quotes. For
    ''' example, mode 1 on kind 1 yields #yyyy/MM/dd#.
    ''' </summary>
    Public Function CvFld(ByVal connectId As Short, ByVal data As Date, Optional ByVal mode As Short = 3) As String
        Dim datastr As String
        Select Case mode
            Case 1                                              '日付のみ
                datastr = Format(data, "yyyy/MM/dd")
            Case 2                                              '時刻のみ
                datastr = Format(data, "HH:mm:ss")
            Case Else                                           '日付＋時刻
                datastr = Format(data, "yyyy/MM/dd HH:mm:ss")
        End Select
        If GetDBMSKind(connectId) = 1 Then
            CvFld = "#" & datastr & "#"
        Else
            CvFld = "'" & datastr & "'"
        End If
    End Function

    ''' <summary>
    ''' Numbers are emitted unquoted through ToString. connectId is unused here and in the Double
    ''' overload.
    ''' </summary>
    Public Function CvFld(ByVal connectId As Short, ByVal data As Int64) As String
        Return data.ToString
    End Function

    Public Function CvFld(ByVal connectId As Short, ByVal data As Double) As String
        Return data.ToString
    End Function
#End Region

    ''' <summary>
    ''' Runs a statement that returns no rows on the connection, inside its open transaction if
    ''' there is one, and returns True on success. The SQL text is logged at level 2 before the id
    ''' is checked.
    ''' </summary>
    Public Function ExecuteSQL(ByVal connectId As Short, ByVal sql As String) As Boolean
        Dim oleCmd As OleDbCommand

        WriteOutputLog("実行=SQL:[" & sql & "]", 2)

        'パラメータチェック
        If connectId = 0 Or connectId > MAX_CONNECTION Then
            errorString = ERR_CUTOFF_ID
            WriteOutputLog("実行=失敗:[" & errorString & "]", 1)
            Return False
        End If
        If oleCnt(connectId - 1) Is Nothing Then
            errorString = ERR_NON_CONNECT
            WriteOutputLog("実行=失敗:[" & errorString & "]", 1)
            Return False
        End If

        Try
            'クエリー発行
            oleCmd = New OleDbCommand(sql, oleCnt(connectId - 1))
            If Not oleTran(connectId - 1) Is Nothing Then oleCmd.Transaction = oleTran(connectId - 1)
            oleCmd.ExecuteNonQuery()
            Return True
        Catch exOLE As OleDbException
            SetOleDBError("実行=失敗", exOLE)
        Catch ex As Exception
            WriteOutputLog("実行=失敗:[エラー原因不明]", 1)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Opens a data reader and returns its result id (1 to 10). Returns 0 for a bad connection id,
    ''' a full result table or a query that throws. The slot stays taken until ResultClose is
    ''' called.
    ''' </summary>
    Public Function ResultSQL(ByVal connectId As Short, ByVal sql As String) As Short
        Dim i As Integer

        WriteOutputLog("取得=SQL:[" & sql & "]", 2)

        'パラメータチェック
        If connectId = 0 Or connectId > MAX_CONNECTION Then
            errorString = ERR_CUTOFF_ID
            WriteOutputLog("取得=失敗:[" & errorString & "]", 1)
            Return 0
        End If
        If oleCnt(connectId - 1) Is Nothing Then
            errorString = ERR_NON_CONNECT
            WriteOutputLog("取得=失敗:[" & errorString & "]", 1)
            Return 0
        End If
        ' Ends with i equal to MAX_RESULT when all ten slots are taken, exactly as the search in
        ' Connect does.
        For i = 0 To MAX_RESULT - 1
            If oleRCmd(i) Is Nothing Then Exit For
        Next
        If i >= MAX_RESULT Then
            errorString = ERR_MAX_RESULT
            WriteOutputLog("取得=失敗:[" & errorString & "]", 1)
            Return 0
        End If

        Try
            'クエリー発行
            oleRCmd(i) = New OleDbCommand(sql, oleCnt(connectId - 1))
            If Not oleTran(connectId - 1) Is Nothing Then oleRCmd(i).Transaction = oleTran(connectId - 1)
            oleRSet(i) = oleRCmd(i).ExecuteReader()
            WriteOutputLog("取得=成功:[" & (i + 1).ToString & "]", 3)

            Return CShort(i + 1)
        Catch exOLE As OleDbException
            SetOleDBError("取得=失敗", exOLE)
        Catch ex As Exception
            WriteOutputLog("取得=失敗:[エラー原因不明]", 1)
        End Try
        ' Frees the slot when the query throws, so a failed query does not use up a result set.
        oleRCmd(i) = Nothing
        Return 0
    End Function

    ''' <summary>
    ''' Closes the reader and frees its slot, so ResultSQL can hand out the same id again.
    ''' </summary>
    Public Sub ResultClose(ByVal resultId As Short)
        'パラメータチェック
        If resultId = 0 Or resultId > MAX_RESULT Then
            errorString = ERR_CUTOFF_ID
            WriteOutputLog("結閉=失敗:[" & errorString & "]", 1)
            Return
        End If
        If oleRCmd(resultId - 1) Is Nothing Then
            errorString = ERR_NON_RESULT
            WriteOutputLog("結閉=失敗:[" & errorString & "]", 1)
            Return
        End If

        'コマンドオブジェクトの破棄
        WriteOutputLog("結閉=SQL:[Close]", 2)
        oleRSet(resultId - 1).Close()
        oleRCmd(resultId - 1) = Nothing
    End Sub

    ''' <summary>
    ''' Builds "Select Count(*) From table", adding " Where " plus the condition when one is given,
    ''' and returns column 0 of the first row. For example, the condition "kind = 2" yields "...
    ''' Where kind = 2". Returns -1 when the query fails or produces no row.
    ''' </summary>
    Public Function CountRecord(ByVal connectId As Short, _
                                ByVal table As String, Optional ByVal where As String = "") As Long
        Dim result As Short
        Dim sql As String

        CountRecord = -1
        sql = "Select Count(*) From " & table
        If where <> "" Then sql = sql & " Where " & where
        result = ResultSQL(connectId, sql)
        If result = 0 Then Exit Function
        If MoveNext(result) Then CountRecord = GetValueInt64(result, 0)
        ' Runs even when MoveNext found no row, so the count query never leaves a result slot
        ' taken.
        ResultClose(result)
    End Function

    ''' <summary>
    ''' Advances the reader by one row. A new reader sits before its first row, so call this once
    ''' before any GetValue call. False means there are no more rows, the id is bad, or the read
    ''' threw.
    ''' </summary>
    Public Function MoveNext(ByVal resultId As Short) As Boolean
        'パラメータチェック
        If resultId = 0 Or resultId > MAX_RESULT Then
            errorString = ERR_CUTOFF_ID
            WriteOutputLog("読込=失敗:[" & errorString & "]", 1)
            Return False
        End If
        If oleRCmd(resultId - 1) Is Nothing Then
            errorString = ERR_NON_RESULT
            WriteOutputLog("読込=失敗:[" & errorString & "]", 1)
            Return False
        End If

        Try
            WriteOutputLog("読込=SQL:[Read]", 3)
            Return oleRSet(resultId - 1).Read()
        Catch exOLE As OleDbException
            SetOleDBError("読込=失敗", exOLE)
        Catch ex As Exception
            WriteOutputLog("読込=失敗:[エラー原因不明]", 1)
        End Try

        Return False
    End Function

    ''' <summary>
    ''' The column number is a zero-based ordinal. GetString accepts only text columns, so a
    ''' non-text or null column throws. That is caught and returned as an empty string with err set
    ''' to True. Call IsNull first to tell a null from an error.
    ''' </summary>
    Public Function GetValueText(ByVal resultId As Short, ByVal number As Integer, Optional ByRef err As Boolean = False) As String
        err = False
        'パラメータチェック
        If resultId = 0 Or resultId > MAX_RESULT Then
            errorString = ERR_CUTOFF_ID
            WriteOutputLog("Fild=失敗:[" & errorString & "]", 1)
            err = True
            Return ""
        End If
        If oleRCmd(resultId - 1) Is Nothing Then
            errorString = ERR_NON_RESULT
            WriteOutputLog("Fild=失敗:[" & errorString & "]", 1)
            err = True
            Return ""
        End If

        Try
            Return oleRSet(resultId - 1).GetString(number)
        Catch exOLE As OleDbException
            SetOleDBError("Field取得=失敗", exOLE)
        Catch ex As Exception
            WriteOutputLog("Field取得=失敗:[エラー原因不明]", 1)
        End Try
        err = True
        Return ""
    End Function

    ''' <summary>
    ''' GetValue followed by CLng converts any numeric or numeric-text value; for example, 12.6 in a
    ''' decimal column rounds to 13. A null column makes CLng throw, so the result is 0 with err set
    ''' to True.
    ''' </summary>
    Public Function GetValueInt64(ByVal resultId As Short, ByVal number As Integer, Optional ByRef err As Boolean = False) As Long
        err = False
        'パラメータチェック
        If resultId = 0 Or resultId > MAX_RESULT Then
            errorString = ERR_CUTOFF_ID
            WriteOutputLog("Fild=失敗:[" & errorString & "]", 1)
            err = True
            Return 0
        End If
        If oleRCmd(resultId - 1) Is Nothing Then
            errorString = ERR_NON_RESULT
            WriteOutputLog("Fild=失敗:[" & errorString & "]", 1)
            err = True
            Return 0
        End If

        Try
            Return CLng(oleRSet(resultId - 1).GetValue(number))
        Catch exOLE As OleDbException
            SetOleDBError("Field取得=失敗", exOLE)
        Catch ex As Exception
            WriteOutputLog("Field取得=失敗:[エラー原因不明]", 1)
        End Try
        err = True
        Return 0
    End Function

    ''' <summary>
    ''' Works the same way as GetValueInt64 but converts with CDbl, so fractions are kept. A null
    ''' column likewise returns 0 with err set.
    ''' </summary>
    Public Function GetValueDouble(ByVal resultId As Short, ByVal number As Integer, Optional ByRef err As Boolean = False) As Double
        err = False
        'パラメータチェック
        If resultId = 0 Or resultId > MAX_RESULT Then
            errorString = ERR_CUTOFF_ID
            WriteOutputLog("Fild=失敗:[" & errorString & "]", 1)
            err = True
            Return 0
        End If
        If oleRCmd(resultId - 1) Is Nothing Then
            errorString = ERR_NON_RESULT
            WriteOutputLog("Fild=失敗:[" & errorString & "]", 1)
            err = True
            Return 0
        End If

        Try
            Return CDbl(oleRSet(resultId - 1).GetValue(number))
        Catch exOLE As OleDbException
            SetOleDBError("Field取得=失敗", exOLE)
        Catch ex As Exception
            WriteOutputLog("Field取得=失敗:[エラー原因不明]", 1)
        End Try
        err = True
        Return 0
    End Function

    ''' <summary>
    ''' GetDateTime accepts only date columns. On any failure the same fixed fallback date is
    ''' returned, with err set to True.
    ''' </summary>
    Public Function GetValueDate(ByVal resultId As Short, ByVal number As Integer, Optional ByRef err As Boolean = False) As DateTime
        err = False
        'パラメータチェック
        If resultId = 0 Or resultId > MAX_RESULT Then
            errorString = ERR_CUTOFF_ID
            WriteOutputLog("Fild=失敗:[" & errorString & "]", 1)
            err = True
            Return CDate("1900/1/1")
        End If
        If oleRCmd(resultId - 1) Is Nothing Then
            errorString = ERR_NON_RESULT
            WriteOutputLog("Fild=失敗:[" & errorString & "]", 1)
            err = True
            Return CDate("1900/1/1")
        End If

        Try
            Return oleRSet(resultId - 1).GetDateTime(number)
        Catch exOLE As OleDbException
            SetOleDBError("Field取得=失敗", exOLE)
        Catch ex As Exception
            WriteOutputLog("Field取得=失敗:[エラー原因不明]", 1)
        End Try
        err = True
        Return CDate("1900/1/1")
    End Function

    ''' <summary>
    ''' Also returns False for a bad id or a failed check, so a False result alone does not prove
    ''' the column holds data.
    ''' </summary>
    Public Function IsNull(ByVal resultId As Short, ByVal number As Integer) As Boolean
        'パラメータチェック
        If resultId = 0 Or resultId > MAX_RESULT Then
            errorString = ERR_CUTOFF_ID
            WriteOutputLog("Null=失敗:[" & errorString & "]", 1)
            Return False
        End If
        If oleRCmd(resultId - 1) Is Nothing Then
            errorString = ERR_NON_RESULT
            WriteOutputLog("Null=失敗:[" & errorString & "]", 1)
            Return False
        End If

        Try
            Return oleRSet(resultId - 1).IsDBNull(number)
        Catch exOLE As OleDbException
            SetOleDBError("Null判定=失敗", exOLE)
        Catch ex As Exception
            WriteOutputLog("Null判定=失敗:[エラー原因不明]", 1)
        End Try
        Return False
    End Function

#Region "トランザクション制御関数"
    ''' <summary>
    ''' When a transaction is already open, returns True without starting another one. Repeated
    ''' calls therefore share one transaction, and the first Commit or Rollback ends it.
    ''' </summary>
    Public Function BeginTran(ByVal connectId As Short) As Boolean
        WriteOutputLog("TRAN=SQL:[BeginTransaction]", 2)
        If connectId = 0 Or connectId > MAX_CONNECTION Then
            errorString = ERR_CUTOFF_ID
            WriteOutputLog("TRAN=失敗:[" & errorString & "]", 1)
            Return False
        End If
        If oleCnt(connectId - 1) Is Nothing Then
            errorString = ERR_NON_CONNECT
            WriteOutputLog("TRAN=失敗:[" & errorString & "]", 1)
            Return False
        End If

        If Not oleTran(connectId - 1) Is Nothing Then Return True
        Try
            oleTran(connectId - 1) = oleCnt(connectId - 1).BeginTransaction()
            WriteOutputLog("TRAN=成功:[" & connectId.ToString & "]", 3)
            Return True
        Catch exOLE As OleDbException
            SetOleDBError("TRAN=失敗", exOLE)
        Catch ex As Exception
            WriteOutputLog("TRAN=失敗:[エラー原因不明]", 1)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Requires a valid, connected id with an open transaction. Each missing precondition returns
    ''' False with its own message in errorString.
    ''' </summary>
    Public Function CommitTran(ByVal connectId As Short) As Boolean
        If connectId = 0 Or connectId > MAX_CONNECTION Then
            errorString = ERR_CUTOFF_ID
            WriteOutputLog("TRAN=失敗:[" & errorString & "]", 1)
            Return False
        End If
        If oleCnt(connectId - 1) Is Nothing Then
            errorString = ERR_NON_CONNECT
            WriteOutputLog("TRAN=失敗:[" & errorString & "]", 1)
            Return False
        End If
        If oleTran(connectId - 1) Is Nothing Then
            errorString = ERR_NON_TRAN
            WriteOutputLog("TRAN=失敗:[" & errorString & "]", 1)
            Return False
        End If

        Try
            WriteOutputLog("TRAN=SQL:[Commit]", 2)
            oleTran(connectId - 1).Commit()
            oleTran(connectId - 1) = Nothing         'Commit済みトランザクション解放
            Return True
        Catch exOLE As OleDbException
            SetOleDBError("TRAN=失敗", exOLE)
        Catch ex As Exception
            WriteOutputLog("TRAN=失敗:[エラー原因不明]", 1)
        End Try
        ' The slot is cleared even when Commit throws, so the next BeginTran starts a fresh
        ' transaction instead of treating the failed one as still open.
        oleTran(connectId - 1) = Nothing         'トランザクション解放
        Return False
    End Function

    ''' <summary>
    ''' Requires the same preconditions as CommitTran and ends the transaction.
    ''' </summary>
    Public Function RollbackTran(ByVal connectId As Short) As Boolean
        If connectId = 0 Or connectId > MAX_CONNECTION Then
            errorString = ERR_CUTOFF_ID
            WriteOutputLog("TRAN=失敗:[" & errorString & "]", 1)
            Return False
        End If
        If oleCnt(connectId - 1) Is Nothing Then
            errorString = ERR_NON_CONNECT
            WriteOutputLog("TRAN=失敗:[" & errorString & "]", 1)
            Return False
        End If
        If oleTran(connectId - 1) Is Nothing Then
            errorString = ERR_NON_TRAN
            WriteOutputLog("TRAN=失敗:[" & errorString & "]", 1)
            Return False
        End If

        Try
            WriteOutputLog("TRAN=SQL:[Rollback]", 2)
            oleTran(connectId - 1).Rollback()
            oleTran(connectId - 1) = Nothing         'Rollback済みトランザクション解放
            Return True
        Catch exOLE As OleDbException
            SetOleDBError("TRAN=失敗", exOLE)
        Catch ex As Exception
            WriteOutputLog("TRAN=失敗:[エラー原因不明]", 1)
        End Try
        ' Cleared after a failed Rollback for the same reason as after a failed Commit.
        oleTran(connectId - 1) = Nothing         'トランザクション解放
        Return False
    End Function
#End Region

#Region "デフォルト接続情報プロパティー"
    ''' <summary>
    ''' A change takes effect at the next Connect; open connections keep the kind recorded when they
    ''' were made. 1 uses the file path, 2 and 3 use the user and password keys, and any other value
    ''' uses the raw ConnectStr.
    ''' </summary>
    Public Property DBKind() As Short
        Get
            Return dataConnect.dbmsKind
        End Get
        Set(ByVal Kind As Short)
            dataConnect.dbmsKind = Kind
        End Set
    End Property
    Public Property DBServer() As String
        Get
            Return dataConnect.server
        End Get
        Set(ByVal server As String)
            dataConnect.server = server
        End Set
    End Property
    Public Property DBUser() As String
        Get
            Return dataConnect.user
        End Get
        Set(ByVal user As String)
            dataConnect.user = user
        End Set
    End Property
    Public Property DBPassword() As String
        Get
            Return dataConnect.password
        End Get
        Set(ByVal password As String)
            dataConnect.password = password
        End Set
    End Property
    Public Property DBDefault() As String
        Get
            Return dataConnect.defDb
        End Get
        Set(ByVal defdb As String)
            dataConnect.defDb = defdb
        End Set
    End Property
    ''' <summary>
    ''' Used only for kind 1, where an empty value means the assembly directory.
    ''' </summary>
    Public Property DBMDBPath() As String
        Get
            Return dataConnect.path
        End Get
        Set(ByVal path As String)
            dataConnect.path = path
        End Set
    End Property
    Public Property DBOleProvider() As String
        Get
            Return dataConnect.oleDb
        End Get
        Set(ByVal oledb As String)
            dataConnect.oleDb = oledb
        End Set
    End Property
    ''' <summary>
    ''' Used only when DBKind is not 1, 2 or 3, and appended right after the Provider key.
    ''' </summary>
    Public Property DBOleConnection() As String
        Get
            Return dataConnect.oleConnection
        End Get
        Set(ByVal connectStr As String)
            dataConnect.oleConnection = connectStr
        End Set
    End Property
    ''' <summary>
    ''' The three startup statements run on every new connection, right after it opens.
    ''' </summary>
    Public Property DBInitSQL1() As String
        Get
            Return dataConnect.execSQL1
        End Get
        Set(ByVal execSQL As String)
            dataConnect.execSQL1 = execSQL
        End Set
    End Property
    Public Property DBInitSQL2() As String
        Get
            Return dataConnect.execSQL2
        End Get
        Set(ByVal execSQL As String)
            dataConnect.execSQL2 = execSQL
        End Set
    End Property
    Public Property DBInitSQL3() As String
        Get
            Return dataConnect.execSQL3
        End Get
        Set(ByVal execSQL As String)
            dataConnect.execSQL3 = execSQL
        End Set
    End Property
#End Region

#Region "システム情報プロパティー"
    ''' <summary>
    ''' Calls in this class log at three levels: 1 for failures, 2 for SQL text and commands, 3 for
    ''' successes and reads. For example, a level of 2 records failures and SQL but no success
    ''' lines.
    ''' </summary>
    Public Property DBLogLevel() As Short
        Get
            Return logLevel
        End Get
        Set(ByVal level As Short)
            logLevel = level
        End Set
    End Property
    ''' <summary>
    ''' Full path of the file that WriteOutputLog appends to.
    ''' </summary>
    Public Property DBLogOutputFile() As String
        Get
            Return logFile
        End Get
        Set(ByVal file As String)
            logFile = file
        End Set
    End Property
#End Region

#Region "インスタンスの初期化/解放関数"
    ''' <summary>
    ''' Passes False, so the log level and log file are loaded along with the connection settings.
    ''' </summary>
    Protected Sub InitMyClass()
        errorString = ""

        '接続情報を読む
        ResetConnectionData(False)
    End Sub

    ''' <summary>
    ''' Runs on disposal.
    ''' </summary>
    Protected Sub FreeMyClass()
        Dim i As Integer

        For i = 0 To MAX_CONNECTION - 1
            ' Only drops the references: closing each connection below rolls back its
            ' transaction and ends its readers.
            If Not oleTran(i) Is Nothing Then oleTran(i) = Nothing
        Next
        For i = 0 To MAX_CONNECTION - 1
            If Not oleCnt(i) Is Nothing Then
                oleCnt(i).Close()
                oleCnt(i) = Nothing
            End If
        Next
        ' Only drops the command references. Their readers belong to connections that the loop
        ' above has already closed.
        For i = 0 To MAX_RESULT - 1
            If Not oleRCmd(i) Is Nothing Then oleRCmd(i) = Nothing
        Next
    End Sub
#End Region

#Region "エラー処理関数"
    ''' <summary>
    ''' Logs each provider error as its message, index, native code, source and SQL state.
    ''' errorString ends up holding the last one, and an exception with no errors logs a single
    ''' fixed message.
    ''' </summary>
    Protected Sub SetOleDBError(ByVal text As String, ByVal oleExp As OleDbException)
        Dim errCnt As Integer
        Dim i As Integer

        errCnt = oleExp.Errors.Count
        If errCnt = 0 Then
            errorString = text & ":[エラー情報なし]"
            WriteOutputLog(errorString, 1)
            Return
        End If
        For i = 0 To errCnt - 1
            errorString = text & ":[" & oleExp.Errors(i).Message & "],[" & i.ToString & "=" & _
                        oleExp.Errors(i).NativeError.ToString & "," & oleExp.Errors(i).Source & _
                        "," & oleExp.Errors(i).SQLState & "]"
            WriteOutputLog(errorString, 1)
        Next
    End Sub

    ''' <summary>
    ''' Appends one line, "timestamp,text" followed by CR LF, per message. Exceptions while writing
    ''' are swallowed, so logging cannot make a database call fail.
    ''' </summary>
    Protected Sub WriteOutputLog(ByVal text As String, ByVal outputLevel As Integer)
        If outputLevel > logLevel Then Exit Sub
        Try
            ' Uses the fixed file number 1. LockReadWrite keeps other openers out while writing,
            ' and Binary mode creates the file if it is missing.
            FileOpen(1, logFile, OpenMode.Binary, OpenAccess.Write, OpenShare.LockReadWrite)
            ' Binary positions start at 1, so FileLen + 1 is just past the last byte. For example,
            ' writing to a 100-byte file starts at position 101.
            Seek(1, FileLen(logFile) + 1)
            FilePut(1, Format(Now(), "yyyy/MM/dd HH:mm:ss") & "," & text & Microsoft.VisualBasic.ControlChars.Cr & Microsoft.VisualBasic.ControlChars.Lf)
            FileClose(1)
        Catch
        End Try
    End Sub
#End Region

#Region "アプリケーションの存在ディレクトリー取得関数"
    ''' <summary>
    ''' Returns the directory of this assembly with its trailing backslash, for example X:\app\ for
    ''' X:\app\Lib.dll. Returns an empty string when the location has no backslash. Callers append
    ''' file names directly.
    ''' </summary>
    Protected Function GetAppDir() As String
        Dim appPath As String
        Dim endPos As Integer
        appPath = Reflection.Assembly.GetExecutingAssembly().Location
        endPos = appPath.LastIndexOf("\")
        If endPos < 0 Then
            GetAppDir = ""
        Else
            GetAppDir = Microsoft.VisualBasic.Left(appPath, endPos + 1)
        End If
    End Function
#End Region
End Class
