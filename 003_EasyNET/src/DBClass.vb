''' <summary>
''' Wraps one DBEngine connection per instance. Methods that check connectId return 0 or False
''' when not connected; ResultClose, MoveNext, the GetValue and CvFld calls and CountRecord do
''' not check it. A failed connect, ResultSQL, ExecuteSQL, BeginTran or CommitTran shows a
''' MessageBox.
''' </summary>
Public Class DBClass

#Region "構造体"

	''' <summary>
	''' データベースエンジンクラス
	''' </summary>
	Private dbEngine As CEasyNETLib.DBEngine = Nothing

	''' <summary>
	''' データベースマネージメントID
	''' </summary>
	Private connectId As Short = 0

#End Region

#Region "共通コンポーネント(接続管理)"

	''' <summary>
	''' データベースオブジェクト初期化
	''' </summary>
	Public Sub InitailizeConnect()

		'データベース スレッドの初期化
		Try

			'DB接続/オープン
			dbEngine = New CEasyNETLib.DBEngine
			' An exception from construction or Connect is treated like a 0 id. The message
			' shows only if the engine object was created.
			connectId = dbEngine.Connect()

		Catch
			connectId = 0
		End Try

		'オブジェクトがない場合:DB接続エラー
		If connectId = 0 Then
			If Not dbEngine Is Nothing Then
				MessageBox.Show("データベースとの接続失敗" & vbCr & "------------------------" & vbCr & dbEngine.GetErrorString)
			End If
		End If
	End Sub

	''' <summary>
	''' データベースオブジェクト解体
	''' </summary>
	''' <remarks>データベースオブジェクトの破棄処理 ※通常使用不可</remarks>
	Public Sub CloseConnect()

		'データベース オブジェクトの破棄処理
		If Not dbEngine Is Nothing Then

			'接続中ならば切断する
			If connectId <> 0 Then
				' A second call finds dbEngine Nothing and does nothing.
				dbEngine.Cutoff(connectId)
			End If
			dbEngine = Nothing
			connectId = 0

		End If

	End Sub

	''' <summary>
	''' 接続チェック
	''' </summary>
	''' <returns>接続されているかを返す</returns>
	Public Function IsConnect() As Boolean
		'接続中かを返す
		If connectId = 0 Then
			Return False
		End If
		Return True
	End Function

	''' <summary>
	''' SQL文 読込発行(バッファ接続)
	''' </summary>
	''' <param name="sql">読込するＳＱＬ文</param>
	''' <returns>発行したＩＤ 0の時はエラー</returns>
	''' <remarks>必ず閉じる時は、ResuiltCloseにて閉じます</remarks>
	Public Function ResultSQL(ByVal sql As String) As Short

		'接続中かを返す
		If connectId = 0 Then
			' Returns 0 without a message when not connected. A failed query shows the engine
			' error and also returns 0. A non-zero id must be closed with ResultClose.
			Return 0
		End If

		'SQL文発行(通常バッファ)
		Dim rid As Short = dbEngine.ResultSQL(connectId, sql)

		'発行できた？
		If rid = 0 Then
			MessageBox.Show("データベースの読込失敗" & vbCr & "------------------------" & vbCr & dbEngine.GetErrorString)
		End If
		Return rid

	End Function

	''' <summary>
	''' SQL文 クローズ
	''' </summary>
	''' <param name="resultId">開いていたID</param>
	''' <remarks>この関数を必ず呼び出してください</remarks>
	Public Sub ResultClose(ByVal resultId As Short)
		dbEngine.ResultClose(resultId)
	End Sub

	''' <summary>
	''' データを次に移動
	''' </summary>
	''' <param name="resultId">使用するカーソルID</param>
	''' <returns>データが取得できた時はTRUEを返す</returns>
	Public Function MoveNext(ByVal resultId As Short) As Boolean
		Return dbEngine.MoveNext(resultId)
	End Function

	''' <summary>
	''' データを取得(文字列)
	''' </summary>
	''' <param name="resultId">使用するカーソルID</param>
	''' <param name="number">フィールド番号</param>
	''' <param name="defValue">初期値(省略可能)</param>
	''' <returns>取得データ</returns>
	''' <remarks>データを取得するときに使います</remarks>
	Public Function GetValueText(ByVal resultId As Short, ByVal number As Integer, _
	Optional ByVal defValue As String = "") As String

		Dim ret As String = defValue
		' A NULL field returns defValue without calling the engine getter.
		If dbEngine.IsNull(resultId, number) = False Then
			ret = dbEngine.GetValueText(resultId, number, False)
		End If
		Return ret
	End Function

	''' <summary>
	''' データを取得(Long型)
	''' </summary>
	''' <param name="resultId">使用するカーソルID</param>
	''' <param name="number">フィールド番号</param>
	''' <returns>取得データ</returns>
	''' <remarks>データを取得するときに使います</remarks>
	Public Function GetValueInt64(ByVal resultId As Short, ByVal number As Integer, Optional ByVal defValue As Long = 0) As Long
		Dim ret As Long = defValue
		If dbEngine.IsNull(resultId, number) = False Then
			ret = dbEngine.GetValueInt64(resultId, number, False)
		End If
		Return ret
	End Function

	''' <summary>
	''' データを取得(Duble型)
	''' </summary>
	''' <param name="resultId">使用するカーソルID</param>
	''' <param name="number">フィールド番号</param>
	''' <returns>取得データ</returns>
	''' <remarks>データを取得するときに使います</remarks>
	Public Function GetValueDouble(ByVal resultId As Short, ByVal number As Integer, Optional ByVal defValue As Double = 0) As Double
		Dim ret As Double = defValue
		If dbEngine.IsNull(resultId, number) = False Then
			ret = dbEngine.GetValueDouble(resultId, number, False)
		End If
		Return ret
	End Function

	''' <summary>
	''' データを取得(Date型)
	''' </summary>
	''' <param name="resultId">使用するカーソルID</param>
	''' <param name="number">フィールド番号</param>
	''' <returns>取得データ</returns>
	''' <remarks>データを取得するときに使います</remarks>
	Public Function GetValueDate(ByVal resultId As Short, ByVal number As Integer, Optional ByVal defValue As String = "1900/1/1") As Date
		' The default is a string parsed with CDate; 1900/1/1 matches the starting key in
		' WebServiceTrade.
		Dim ret As Date = CDate(defValue)
		If dbEngine.IsNull(resultId, number) = False Then
			ret = dbEngine.GetValueDate(resultId, number, False)
		End If
		Return ret
	End Function

	''' <summary>
	''' SQL文を生成で変換(文字列)
	''' </summary>
	''' <param name="data">変換文字列</param>
	''' <returns>変換後文字列</returns>
	''' <remarks>SQL文を生成するときに使います</remarks>
	Public Function CvFld(ByVal data As String) As String
		' These overloads turn a value into SQL text through the engine for this connection.
		' Callers build WHERE clauses from their results.
		Return dbEngine.CvFld(connectId, data)
	End Function

	''' <summary>
	''' SQL文を生成で変換(Date型)
	''' </summary>
	''' <param name="data">変換文字列</param>
	''' <param name="mode">変換モード 0:Date 1:Time 2:TimeStamp 3:Only</param>
	''' <returns>変換後文字列</returns>
	''' <remarks>SQL文を生成するときに使います</remarks>
	Public Function CvFld(ByVal data As Date, Optional ByVal mode As Short = 3) As String
		Return dbEngine.CvFld(connectId, data, mode)
	End Function

	''' <summary>
	''' SQL文を生成で変換(Long型)
	''' </summary>
	''' <param name="data">変換文字列</param>
	''' <returns>変換後文字列</returns>
	''' <remarks>SQL文を生成するときに使います</remarks>
	Public Function CvFld(ByVal data As Long) As String
		Return dbEngine.CvFld(connectId, data)
	End Function

	''' <summary>
	''' SQL文を生成で変換(Duble型)
	''' </summary>
	''' <param name="data">変換文字列</param>
	''' <returns>変換後文字列</returns>
	''' <remarks>SQL文を生成するときに使います</remarks>
	Public Function CvFld(ByVal data As Double) As String
		Return dbEngine.CvFld(connectId, data)
	End Function

	''' <summary>
	''' レコード数を数える
	''' </summary>
	''' <param name="table">テーブル名</param>
	''' <param name="where">WHERE文 (省略可)</param>
	''' <returns>レコード数</returns>
	Public Function CountRecord(ByVal table As String, Optional ByVal where As String = "") As Long

		'リターン値宣言
		Dim ret As Long = -1

		'行数カウント
		Dim resultId As Short
		' The where text is appended unchanged after " Where ". The result is -1 when the
		' query fails or returns no row, so a caller comparing with 0 treats a failure as a
		' non-zero count.
		Dim sqltx As String = "Select Count(*) From " & table
		If where <> "" Then
			sqltx &= " Where " & where
		End If
		resultId = dbEngine.ResultSQL(connectId, sqltx)
		If resultId <> 0 Then
			If dbEngine.MoveNext(resultId) Then
				ret = dbEngine.GetValueInt64(resultId, 0, False)
			End If
			dbEngine.ResultClose(resultId)
		End If

		'リターン
		Return ret
	End Function
#End Region

#Region "共通コンポーネント(データベース操作)"

	''' <summary>
	''' SQL文 実行発行(バッファ接続)
	''' </summary>
	''' <param name="sql">変更するＳＱＬ文</param>
	''' <returns>True:実行完了/False:失敗</returns>
	Public Function ExecuteSQL(ByVal sql As String) As Boolean

		'接続中かを返す
		If connectId = 0 Then
			Return False
		End If

		'SQL文実行
		Dim ret As Boolean = dbEngine.ExecuteSQL(connectId, sql)

		'発行できた？
		If ret = False Then
			MessageBox.Show("データベースの操作失敗" & vbCr & "------------------------" & vbCr & dbEngine.GetErrorString)
		End If
		Return ret

	End Function

	''' <summary>
	''' トランザクション開始
	''' </summary>
	''' <returns>True:開始完了/False:失敗</returns>
	Public Function BeginTran() As Boolean

		'接続中かを返す
		If connectId = 0 Then
			Return False
		End If

		'トランザクション開始コマンド発行
		Dim ret As Boolean = dbEngine.BeginTran(connectId)

		'発行できた？
		If ret = False Then
			MessageBox.Show("データベースへのトランザクション開始失敗" & vbCr & "------------------------" & vbCr & dbEngine.GetErrorString)
		End If
		Return ret

	End Function

	''' <summary>
	''' トランザクション確定
	''' </summary>
	''' <returns>True:成功/False:失敗</returns>
	Public Function CommitTran() As Boolean

		'接続中かを返す
		If connectId = 0 Then
			Return False
		End If

		'トランザクション確定コマンド発行
		Dim ret As Boolean = dbEngine.CommitTran(connectId)

		'発行できた？
		If ret = False Then
			MessageBox.Show("データベースへのトランザクション確定失敗" & vbCr & "------------------------" & vbCr & dbEngine.GetErrorString)
		End If
		Return ret

	End Function

	''' <summary>
	''' トランザクションロールバック
	''' </summary>
	''' <returns>True:成功/False:失敗</returns>
	Public Function RollbackTran() As Boolean

		'接続中かを返す
		If connectId = 0 Then
			' Returns False with no message here and also when the rollback fails, unlike the
			' other transaction calls.
			Return False
		End If

		'トランザクションロールバックコマンド発行 
		Return dbEngine.RollbackTran(connectId)

	End Function

#End Region

#Region "プロパティ"

	''' <summary>
	''' エンジンクラス
	''' </summary>
	Public ReadOnly Property Eng() As CEasyNETLib.DBEngine
		Get
			' Exposes the engine and id for calls this class does not wrap. An ID of 0 means
			' not connected.
			Return dbEngine
		End Get
	End Property

	''' <summary>
	''' 接続ID
	''' </summary>
	Public ReadOnly Property ID() As Short
		Get
			Return connectId
		End Get
	End Property

#End Region

End Class
