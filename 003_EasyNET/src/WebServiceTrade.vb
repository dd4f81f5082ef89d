' Uploads locally logged sales trades to a central SOAP service on a background thread, one trade
' at a time, and remembers the last uploaded business date and trade number so each run resumes
' after them. The caller ticks TimerCheck; every 180th tick it counts unsent TradeLog rows and, if
' any, calls Action, which starts WebServiceClient on a new thread. The worker sets RunMode to 1
' (done) or 2 (failed), and FinishCheck, on the calling thread, turns that into status label text
' and clears the running flag. The locked properties carry state between the two threads.
Imports System.Xml
Imports System.Threading

Public Class WebServiceTrade

#Region "構造体 本体"

	''' <summary>
	''' URLテキスト
	''' </summary>
	Private url As String = "http://localhost/CALRIZO/Service.asmx"

	''' <summary>
	''' エラーメッセージ
	''' </summary>
	Private errorMsg As String = ""

	''' <summary>
	''' 動作中フラグ
	''' </summary>
	Private isRunning As Boolean = False

	''' <summary>
	''' 動作変数
	''' </summary>
	Private runModeFlg As Integer = 0

	''' <summary>
	''' 親フォーム(フレームワーク用)
	''' </summary>
	Private frmParent As frmSales

	''' <summary>
	''' スレッドデリゲート
	''' </summary>
	Private threadDelegate As ThreadStart

	''' <summary>
	''' スレッドクラス
	''' </summary>
	Private threadCls As Thread

	''' <summary>
	''' タイミングカウンター
	''' </summary>
	Private timeCounter As Integer = 0

	''' <summary>
	''' 最終転送業務日付
	''' </summary>
	Private businessDate As Date = CDate("1900/1/1")

	''' <summary>
	''' 最終転送伝票番号
	''' </summary>
	Private tradeNumber As Long = 0

	''' <summary>
	''' 店舗コード
	''' </summary>
	Private storeCodeText As String = "9999999"

#End Region

#Region "コンストラクタ/デストラクタ"

	''' <summary>
	''' コンストラクタ
	''' </summary>
	Public Sub New()
		'前回キーを読込
		Dim reader As XmlTextReader = Nothing
		' If the key file is missing, unreadable or malformed, the defaults stay, so the first run
		' sends every TradeLog row.
		Try
			If Dir(GetAppDir() & "TradeSend.xml") <> "" Then

				'XML定義取込
				reader = New XmlTextReader(GetAppDir() & "TradeSend.xml")
				'外部エンティティを解決しない
				reader.XmlResolver = Nothing
				' Expects a SendKey root holding BusinessDate then TradeNumber, in the order
				' WebServiceClient writes them.
				reader.MoveToContent()
				reader.ReadStartElement("SendKey")

				'データ読込
				businessDate = CDate(reader.ReadElementString("BusinessDate"))
				tradeNumber = CLng(reader.ReadElementString("TradeNumber"))
				reader.Close()

			End If

		Catch
			' A failure after the reader opened would otherwise leave the key file open.
			If Not reader Is Nothing Then reader.Close()
		End Try

		'店舗コード
		Dim db As New DBClass
		Dim rid As Short

		' Reads the first StoreMaster row only. On a failed connect, a failed query, no row or a
		' null column, storeCodeText keeps its default.
		db.InitailizeConnect()
		rid = db.ResultSQL("Select StoreCode From StoreMaster")
		If rid <> 0 Then
			If db.MoveNext(rid) Then
				storeCodeText = db.GetValueText(rid, 0, "9999999")
			End If
			db.ResultClose(rid)
		End If
		db.CloseConnect()
	End Sub

	''' <summary>
	''' アクション
	''' </summary>
	Public Sub Action()

		'動作チェック
		FinishCheck()
		' FinishCheck runs first, so a thread that has already reported a result counts as
		' finished and a new upload can start.
		If isRunning = True Then
			Exit Sub
		End If

		'動作モードをリセット
		RunMode = 0

		'処理スレッドを呼出し
		Try
			threadDelegate = New System.Threading.ThreadStart(AddressOf WebServiceClient)
			threadCls = New Thread(threadDelegate)
			' isRunning is set before Start. If Start throws, the catch sets RunMode 2, and the
			' next FinishCheck reports the failure and clears the flag.
			isRunning = True

			'メインバーに表示
			frmParent.lblStatus2.Text = "センターへのデータ転送処理中..."
			frmParent.lblStatus2.ForeColor = Color.MidnightBlue

			threadCls.Start()
		Catch ex As Exception
			' Goes through the locked properties because the worker thread may also write these
			' values.
			ErrorMessage = ex.ToString
			RunMode = 2
		End Try

	End Sub

	''' <summary>
	''' タイミングチェック
	''' </summary>
	Public Sub TimerCheck()

		'180秒絶えたら
		timeCounter += 1

		'動作チェック
		FinishCheck()
		If isRunning = True Then
			Exit Sub
		End If
		' timeCounter increases on every call, even while an upload runs, so the database is
		' checked at most once every 180 calls.
		If timeCounter < 180 Then
			Exit Sub
		End If
		timeCounter = 0

		'未転送確認
		Dim db As New DBClass
		db.InitailizeConnect()
		' CountRecord returns -1 when its query fails. Because that is also non-zero, a failed
		' count still starts an upload. Rows qualify if they have the same business date and a
		' higher trade number, or any later date.
		If db.CountRecord("TradeLog", "(BusinessDate=" & db.CvFld(businessDate, 3) & " And TradeNumber>" & db.CvFld(tradeNumber) & ") Or (BusinessDate>" & db.CvFld(businessDate, 3) & ")") <> 0 Then
			Action()
		End If
		db.CloseConnect()

	End Sub

	''' <summary>
	''' エラーメッセージ
	''' </summary>
	Public Property ErrorMessage() As String
		Get
			' SyncLock Me protects each field shared with the worker thread. ParentForm has no
			' lock because only the calling thread uses the form.
			SyncLock Me
				Return errorMsg
			End SyncLock
		End Get
		Set(ByVal Value As String)
			SyncLock Me
				errorMsg = Value
			End SyncLock
		End Set
	End Property

	''' <summary>
	''' URLテキスト
	''' </summary>
	Public Property CenterURL() As String
		Get
			SyncLock Me
				Return url
			End SyncLock
		End Get
		Set(ByVal Value As String)
			SyncLock Me
				url = Value
			End SyncLock
		End Set
	End Property

	''' <summary>
	''' 最終転送業務日付
	''' </summary>
	Public Property LastBusinessDate() As Date
		Get
			SyncLock Me
				Return businessDate
			End SyncLock
		End Get
		Set(ByVal Value As Date)
			SyncLock Me
				businessDate = Value
			End SyncLock
		End Set
	End Property

	''' <summary>
	''' 最終転送伝票番号
	''' </summary>
	Public Property LastTradeNum() As Long
		Get
			SyncLock Me
				Return tradeNumber
			End SyncLock
		End Get
		Set(ByVal Value As Long)
			SyncLock Me
				tradeNumber = Value
			End SyncLock
		End Set
	End Property

	''' <summary>
	''' 店舗コード
	''' </summary>
	Public Property StoreCode() As String
		Get
			SyncLock Me
				Return storeCodeText
			End SyncLock
		End Get
		Set(ByVal Value As String)
			SyncLock Me
				storeCodeText = Value
			End SyncLock
		End Set
	End Property

	''' <summary>
	''' 親フォーム(フレームワーク用)
	''' </summary>
	Public Property ParentForm() As frmSales
		Get
			Return frmParent
		End Get
		Set(ByVal Value As frmSales)
			frmParent = Value
		End Set
	End Property

	''' <summary>
	''' 動作変数
	''' </summary>
	Public Property RunMode() As Integer
		Get
			SyncLock Me
				Return runModeFlg
			End SyncLock
		End Get
		Set(ByVal Value As Integer)
			SyncLock Me
				runModeFlg = Value
			End SyncLock
		End Set
	End Property

#End Region

#Region "構造体 補助"

	''' <summary>
	''' Runs on the worker thread with its own DBEngine connection, separate from any DBClass. It
	''' never touches the form. Its only output is the key, ErrorMessage and RunMode.
	''' </summary>
	Protected Sub WebServiceClient()
		Dim proxy As New EasyNET.WebSrv.Service
		Dim trade As New EasyNET.WebSrv.Trade
		Dim dbEngine As New CEasyNETLib.DBEngine
		Dim connectId As Short = 0
		Dim nowId As Short = 0

		'URL書き込み
		proxy.Url = CenterURL

		Try
			'DBオープン/リード
			'-----------------_
			connectId = dbEngine.Connect
			If connectId = 0 Then
				Throw New Exception("データベース接続失敗" & vbCr & "------------------------" & vbCr & dbEngine.GetErrorString)
			End If

			'リードカーソルオープン
			Do
				' The query is run again on each pass and only its first row is used, so the order
				' by BusinessDate, TradeNumber makes the oldest unsent trade go next. For example,
				' with a last key of trade 5, trade 6 on that date is picked before any trade on a
				' later date.
				nowId = dbEngine.ResultSQL(connectId, "Select * From TradeLog Where (BusinessDate=" & dbEngine.CvFld(connectId, LastBusinessDate, 1) & " And TradeNumber>" & dbEngine.CvFld(connectId, LastTradeNum) & ") Or (BusinessDate>" & dbEngine.CvFld(connectId, LastBusinessDate, 3) & ") Order by BusinessDate,TradeNumber")
				If nowId = 0 Then
					Throw New Exception("データベース読込失敗" & vbCr & "------------------------" & vbCr & dbEngine.GetErrorString)
				End If

				'レコード解析
				'-----------------
				If dbEngine.MoveNext(nowId) = False Then
					' When no unsent trade is left, the loop ends normally and leads to RunMode 1.
					Exit Do
				End If
				trade.StoreCode = StoreCode
				' Columns are read by position from Select *: 0 is the business date, 1 the trade
				' number, 2 to 7 the time and amounts. A change in the table's column order
				' changes what is sent.
				trade.BusinessDate = dbEngine.GetValueDate(nowId, 0, False)
				trade.TradeNumber = dbEngine.GetValueInt64(nowId, 1, False)
				trade.TradeLog = New EasyNET.WebSrv.TradeLog
				trade.TradeLog.TradeDateTime = dbEngine.GetValueDate(nowId, 2, False)
				trade.TradeLog.Price = New EasyNET.WebSrv.Price
				trade.TradeLog.Price.SalesPrice = dbEngine.GetValueInt64(nowId, 3, False)
				trade.TradeLog.SalesQuantity = dbEngine.GetValueInt64(nowId, 4, False)
				trade.TradeLog.Price.OutTaxPrice = dbEngine.GetValueInt64(nowId, 5, False)
				trade.TradeLog.Price.InTaxPrice = dbEngine.GetValueInt64(nowId, 6, False)
				trade.TradeLog.Price.SubPrice = dbEngine.GetValueInt64(nowId, 7, False)
				' The trade cursor is closed before the child queries reuse nowId.
				dbEngine.ResultClose(nowId)

				'情報行書き込み
				'-----------------_
				nowId = dbEngine.ResultSQL(connectId, "Select * From TradeLineItemLog Where BusinessDate=" & dbEngine.CvFld(connectId, trade.BusinessDate, 1) & " And TradeNumber=" & dbEngine.CvFld(connectId, trade.TradeNumber) & " Order by LineItemNo")
				If nowId = 0 Then
					Throw New Exception("データベース読込失敗" & vbCr & "------------------------" & vbCr & dbEngine.GetErrorString)
				End If
				' ReDim to (0) makes one element, and each row grows the array by one and fills
				' index UBound-1. With two rows the lengths go 1, 2, 3, indexes 0 and 1 are
				' filled, and the last slot stays Nothing. With no rows there is a single Nothing
				' element.
				ReDim trade.TradeLineItemLog(0)
				Do While dbEngine.MoveNext(nowId)

					'配列拡張
					ReDim Preserve trade.TradeLineItemLog(UBound(trade.TradeLineItemLog) + 1)

					'データ代入
					trade.TradeLineItemLog(UBound(trade.TradeLineItemLog) - 1) = New EasyNET.WebSrv.TradeLineItemLog
					trade.TradeLineItemLog(UBound(trade.TradeLineItemLog) - 1).LineItemNo = dbEngine.GetValueInt64(nowId, 2, False)
					trade.TradeLineItemLog(UBound(trade.TradeLineItemLog) - 1).ItemCode = dbEngine.GetValueText(nowId, 3, False)
					trade.TradeLineItemLog(UBound(trade.TradeLineItemLog) - 1).MiddleGroupCode = dbEngine.GetValueText(nowId, 4, False)
					trade.TradeLineItemLog(UBound(trade.TradeLineItemLog) - 1).LargeGroupCode = dbEngine.GetValueText(nowId, 5, False)
					trade.TradeLineItemLog(UBound(trade.TradeLineItemLog) - 1).SalesPrice = dbEngine.GetValueInt64(nowId, 6, False)
					trade.TradeLineItemLog(UBound(trade.TradeLineItemLog) - 1).Quantity = dbEngine.GetValueInt64(nowId, 7, False)
					trade.TradeLineItemLog(UBound(trade.TradeLineItemLog) - 1).TaxArea = dbEngine.GetValueText(nowId, 8, False)

				Loop
				dbEngine.ResultClose(nowId)

				'支払行書き込み
				'-----------------_
				nowId = dbEngine.ResultSQL(connectId, "Select * From TradePaymentLog Where BusinessDate=" & dbEngine.CvFld(connectId, trade.BusinessDate, 1) & " And TradeNumber=" & dbEngine.CvFld(connectId, trade.TradeNumber) & " Order by PaymentNo")
				If nowId = 0 Then
					Throw New Exception("データベース読込失敗" & vbCr & "------------------------" & vbCr & dbEngine.GetErrorString)
				End If
				' The payment array is built the same way as the line items and also ends with one
				' Nothing slot.
				ReDim trade.TradePaymentLog(0)
				Do While dbEngine.MoveNext(nowId)

					'配列拡張
					ReDim Preserve trade.TradePaymentLog(UBound(trade.TradePaymentLog) + 1)

					'データ代入
					trade.TradePaymentLog(UBound(trade.TradePaymentLog) - 1) = New EasyNET.WebSrv.TradePaymentLog
					trade.TradePaymentLog(UBound(trade.TradePaymentLog) - 1).PaymentNo = dbEngine.GetValueInt64(nowId, 2, False)
					trade.TradePaymentLog(UBound(trade.TradePaymentLog) - 1).PaymentArea = dbEngine.GetValueText(nowId, 3, False)
					' The payment price comes from column 5, and column 4 is not read.
					trade.TradePaymentLog(UBound(trade.TradePaymentLog) - 1).PaymentPrice = dbEngine.GetValueInt64(nowId, 5, False)
				Loop
				dbEngine.ResultClose(nowId)
				' Reset so the cleanup after the loop does not close this cursor a second time.
				nowId = 0

				'WEB発送
				'-----------------_
				proxy.UploadTrade(trade)

				'終了書き込み
				'-----------------_
				Me.LastBusinessDate = trade.BusinessDate
				' The in-memory key advances only after UploadTrade returns without throwing. A
				' failed upload leaves the trade to be sent again next time.
				Me.LastTradeNum = trade.TradeNumber
				' A failed save is ignored. The in-memory key still moves on, but after a restart
				' the constructor loads the older key and resends those trades.
				Try
					Dim tw As New XmlTextWriter(GetAppDir() & "TradeSend.xml", System.Text.Encoding.Default)

					'出力
					tw.WriteStartDocument(True)
					tw.WriteStartElement("SendKey")
					' This format is the one the constructor reads back with CDate.
					tw.WriteElementString("BusinessDate", Format(trade.BusinessDate, "yyyy/MM/dd"))
					tw.WriteElementString("TradeNumber", trade.TradeNumber.ToString)
					tw.WriteEndElement()
					tw.WriteEndDocument()
					tw.Close()

				Catch

				End Try

			Loop

			' Setting RunMode is the worker's last shared write. Once FinishCheck sees 1 or 2, it
			' treats the thread as done.
			RunMode = 1

		Catch ex As Exception
			ErrorMessage = ex.ToString
			RunMode = 2
		End Try

		'DBクローズ
		If nowId <> 0 Then
			' The cursor and connection are released here whether the loop finished or threw.
			dbEngine.ResultClose(nowId)
		End If
		If connectId <> 0 Then
			dbEngine.Cutoff(connectId)
		End If

	End Sub

	''' <summary>
	''' スレッドステータス保守
	''' </summary>
	Protected Sub FinishCheck()

		' Returns early while idle or while the worker is still at RunMode 0. Only a reported
		' result changes the label and frees the slot for the next Action.
		If isRunning = False Then
			Exit Sub
		End If
		If RunMode = 0 Then
			Exit Sub
		End If

		If RunMode = 1 Then
			frmParent.lblStatus2.Text = "センターへのデータ転送完了"
			frmParent.lblStatus2.ForeColor = Color.Blue
		ElseIf RunMode = 2 Then
			frmParent.lblStatus2.Text = "センターへのデータ転送失敗 (Click!)"
			frmParent.lblStatus2.ForeColor = Color.Red
		End If

		' The thread is not joined. After it reports, only the references to it are dropped.
		threadCls = Nothing
		threadDelegate = Nothing
		isRunning = False

	End Sub

	''' <summary>
	''' アプリケーション ディレクトリ名取得
	''' </summary>
	''' <returns>アプリケーション ディレクトリ名(呼び出し元アセンブリが取得する)</returns>
	Protected Function GetAppDir() As String

		'カレントディレクトリ取得(末尾に \記号がつく)
		Dim apppath As String = System.Reflection.Assembly.GetExecutingAssembly.Location
		' Keeps the trailing backslash, so file names can be appended directly. If there is no
		' backslash, an empty string is returned and the file name is used as given.
		Dim idx As Integer = apppath.LastIndexOf("\")
		If idx < 0 Then
			Return ""
		Else
			Return Left(apppath, idx + 1)
		End If

	End Function

#End Region

End Class
