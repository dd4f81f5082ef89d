' Exposes a SOAP web method that stores one trade in Oracle: a header row in TradeLog, then one
' row per line item in TradeLineItemLog and one per payment in TradePaymentLog. All inserts run on
' the shared con and command fields inside one transaction. Either every row is committed, or on
' any exception the transaction is rolled back and the error rethrown. Before each insert,
' BindValues attaches that row's string values as Varchar2 parameters p0, p1 and so on.
Imports System.Web.Services
Imports System.ComponentModel
Imports Oracle.DataAccess.Client
Imports System.Web.Services.WebService
Imports System.Xml.Serialization
Imports System.Web.Services.Protocols

<System.Web.Services.WebService(Namespace:="http://www.lorsarex.co.jp/dotnet_book/webservices/")> _
Public Class Service1
    Inherits System.Web.Services.WebService

#Region " Web サービス デザイナで生成されたコード "

    Public Sub New()
        MyBase.New()

        'この呼び出しは Web サービス デザイナで必要です。
        InitializeComponent()

        'InitializeComponent() 呼び出しの後で独自の初期化コードを追加してください。

    End Sub

    ''' <summary>
    ''' InitializeComponent builds the connection and command once per service instance, and
    ''' UploadTrade reuses this one command for every insert by swapping its text and parameters.
    ''' </summary>
    Friend WithEvents con As OracleConnection
    Friend WithEvents command As OracleCommand
    Private components As System.ComponentModel.IContainer

    '   Web サービス デザイナで必要なメソッドです。
    '   コード エディタを使用して変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.con = New Oracle.DataAccess.Client.OracleConnection
        Me.command = New Oracle.DataAccess.Client.OracleCommand
        '
        'con
        '
        Me.con.ConnectionString = "user id=BRIVOVO;password=<password>;data source=demo01"
        '
        'command
        '
        Me.command.Connection = Me.con
        Me.command.FetchSize = 65536
    End Sub

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        'Web サービス デザイナで生成されたコンポーネントを破棄するために必要です。
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub
#End Region

    <WebMethod()> Public Function UploadTrade(ByVal dataTrade As Trade) _
        As Object

        'トランザクション
        Dim tr As OracleTransaction
        ' tr stays Nothing if Open or BeginTransaction fails, which lets the Catch skip the
        ' rollback in that case.
        Try
            'コネクションを開く
            con.Open()
            'トランザクション開始
            tr = con.BeginTransaction()

            '//// 各種変数を用意 ////
            'トレードログの配列用
            Dim tradeLogValues As String()
            'ラインログの配列用
            Dim lineItem As String()
            'ペイメントの配列用
            Dim payment As String()
            'for用インデックス
            Dim i As Integer
            'コマンド用文字列
            Dim commandText As String

            'ストアコードの取得
            Dim storeCode As String = dataTrade.StoreCode

            '//日付に関する共通コードブロック//
            Dim dateTime As Date

            ' Eight slots, indexes 0 to 7, one for each placeholder :p0 to :p7 in the TradeLog
            ' insert.
            ReDim tradeLogValues(7)
            dateTime = dataTrade.BusinessDate
            ' Month and day are not zero-padded, so year Y, month 3, day 5 is written as Y/3/5.
            ' Slot 2 follows the same pattern, then adds the current culture's long time string.
            tradeLogValues(0) = String.Format("{0}/{1}/{2}", dateTime.Year, dateTime.Month, dateTime.Day)
            tradeLogValues(1) = CType(dataTrade.TradeNumber, String)
            dateTime = dataTrade.TradeLog.TradeDateTime
            tradeLogValues(2) = String.Format("{0}/{1}/{2} {3}", dateTime.Year, dateTime.Month, dateTime.Day, dateTime.ToLongTimeString)

            '/////////　TradeLog Insert///////////////////

            '値の代入
            tradeLogValues(3) = CType(dataTrade.TradeLog.Price.SalesPrice, String)
            tradeLogValues(4) = CType(dataTrade.TradeLog.SalesQuantity, String)
            tradeLogValues(5) = CType(dataTrade.TradeLog.Price.OutTaxPrice, String)
            tradeLogValues(6) = CType(dataTrade.TradeLog.Price.InTaxPrice, String)
            tradeLogValues(7) = CType(dataTrade.TradeLog.Price.SubPrice, String)

            'コマンド文字列 
            commandText = "INSERT INTO TradeLog Values(:p0, :p1, :p2, :p3, :p4, :p5, :p6, :p7)"
            '値のバインド
            BindValues(tradeLogValues)

            'コマンドオブジェクトの、コマンド文字列を設定
            command.CommandText = commandText
            'コマンドを実行
            command.ExecuteNonQuery()

            ''' TradeLineItemLog Insert '''

            'ラインログの配列の数だけ実行
            For i = 0 To dataTrade.TradeLineItemLog.Length - 1

                Dim items As TradeLineItemLog = dataTrade.TradeLineItemLog(i)

                '値の代入
                ReDim lineItem(12)
                ' Line items and payments begin with the business date and trade number, so
                ' tradeLogValues must be filled before these loops.
                lineItem(0) = tradeLogValues(0)
                lineItem(1) = tradeLogValues(1)
                ' The INSERT lists no columns, so each slot fills the table column at the same
                ' position, and these assignments must keep the table's column order. The 13
                ' placeholders match the 13 slots from ReDim lineItem(12).
                lineItem(2) = CType(items.LineItemNo, String)
                lineItem(3) = items.ItemCode
                lineItem(4) = items.MiddleGroupCode
                lineItem(5) = items.LargeGroupCode
                lineItem(6) = CType(items.SalesPrice, String)
                lineItem(7) = CType(items.Quantity, String)
                lineItem(8) = items.TaxArea
                lineItem(9) = "0.5"
                lineItem(10) = ""
                lineItem(11) = ""
                lineItem(12) = ""
                'コマンド文字列
                commandText = "INSERT INTO TradeLineItemLog Values(:p0, :p1, :p2, :p3, :p4, :p5, :p6, :p7, :p8, :p9, :p10, :p11, :p12)"
                ' BindValues first clears whatever the previous insert left on the shared command,
                ' so each row gets its own parameters.
                BindValues(lineItem)
                command.CommandText = commandText
                command.ExecuteNonQuery()

            Next

            ''' TradePaymentLog Insert ''' 

            'ペイメントの配列の数だけ実行
            For i = 0 To dataTrade.TradePaymentLog.Length - 1

                Dim items As TradePaymentLog = dataTrade.TradePaymentLog(i)

                '値の代入
                ReDim payment(5)
                payment(0) = tradeLogValues(0)
                payment(1) = tradeLogValues(1)
                payment(2) = CType(items.PaymentNo, String)
                payment(3) = items.PaymentArea
                payment(4) = ""
                payment(5) = CType(items.PaymentPrice, String)
                'コマンド文字列
                commandText = "INSERT INTO TradePaymentLog Values(:p0, :p1, :p2, :p3, :p4, :p5)"
                BindValues(payment)
                command.CommandText = commandText
                command.ExecuteNonQuery()

            Next i

            'コミット
            tr.Commit()

        Catch ex As Exception
            'ロールバック
            If Not tr Is Nothing Then
                ' Rolling back discards the TradeLog row and any line item or payment rows already
                ' inserted for this trade.
                tr.Rollback()
            End If
            ' The new exception keeps the same message and holds the original as its inner
            ' exception.
            Throw New Exception(ex.Message, ex)
        Finally
            'コマンド破棄
            command.Dispose()
            'コネクションを閉じる
            con.Close()
            'コネクション破棄
            con.Dispose()
        End Try
    End Function

    '値をコマンドのパラメータとして順番にバインド
    Private Sub BindValues(ByVal values As String())
        ' Clearing first stops earlier parameters, such as a line item's 13, from staying bound
        ' when a six-value payment insert follows.
        command.Parameters.Clear()
        Dim index As Integer
        For index = 0 To values.Length - 1
            ' The name p plus the index matches the :pN placeholders, so a three-value array binds
            ' p0, p1 and p2, each as Varchar2 input.
            command.Parameters.Add("p" & index.ToString(), OracleDbType.Varchar2, values(index), ParameterDirection.Input)
        Next
    End Sub

End Class
