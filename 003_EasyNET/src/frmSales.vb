''' <summary>
''' Runs a sales register screen. The user moves from large groups to middle groups to items on a
''' grid of nine buttons filled from database queries, and each item press adds a sale line to an
''' in-memory list and updates the running quantity and subtotal. Choosing a payment type or
''' pressing the fixed button first runs TradeSubFix once, which computes tax and the total and
''' switches the form into payment mode through subTotalFlag. Payments are then added until they
''' cover the total. TradeWrite then stores the trade, its lines and its payments in one transaction
''' and, after commit, starts the web trade object. The line and payment arrays always keep one
''' spare trailing slot, so the entries in use run from 0 to UBound-1.
''' </summary>
Public Class frmSales
    ''' <summary>
    ''' Database wrapper shared by every method here; its connection is opened in InitailizeForm and
    ''' closed when the form closes, and each ResultSQL handle is closed before another query reuses
    ''' the variable.
    ''' </summary>
    Private db As New DBClass()
    ''' <summary>
    ''' Receives this form as ParentForm, takes its CenterURL from txtURL, has Action called after
    ''' each committed trade, and is polled by TimerCheck on every timer tick.
    ''' </summary>
    Private webTrade As New WebServiceTrade()

    ''' <summary>
    ''' 0 shows large groups, 1 middle groups and 2 items; scrItem_ValueChanged and btnItem_Click
    ''' use it to choose the query and the meaning of a button press.
    ''' </summary>
    Private dispLevel As Short
    ''' <summary>
    ''' Totals of the current trade; price becomes subPrice + taxPrice in TradeSubFix, while
    ''' inTaxPrice is stored but not added because it is already inside the line prices.
    ''' </summary>
    Private Structure TRADE_DATA
        Dim price As Long                       '取引総額
        Dim quantity As Long                    '売上点数
        Dim taxPrice As Long                    '外税額
        Dim inTaxPrice As Long                  '内税額
        Dim subPrice As Long                    '小計
    End Structure
    ''' <summary>
    ''' One sale line. It also serves as the Tag of item buttons, where ItemRead fills only the
    ''' code, tax fields, price and name, and the group codes and names are taken from btnMGroup and
    ''' btnLGroup when the line is added.
    ''' </summary>
    Private Structure TRADELINE_DATA
        Dim itemCode As String                  '品番
        Dim middleCode As String                '中分類コード    
        Dim largeCode As String                 '大分類コード
        Dim price As Long                       '売上額
        Dim quantity As Long                    '売上点数
        Dim taxArea As String                   '税コード
        Dim taxRate As Double                   '税率
        Dim itemName As String                  '品名
        Dim middleName As String                '中分類名
        Dim largeName As String                 '大分類名   
        ''' <summary>
        ''' Set while TradeSubFix groups lines for tax so a line is counted in exactly one group; a
        ''' new line starts as False.
        ''' </summary>
        Dim taxCalcuFlag As Boolean             '消費税計算済フラグ
    End Structure
    Private Structure TRADEPAYMENT_DATA
        Dim paymentArea As String               '支払区分
        Dim paymentName As String               '支払区分名
        Dim paymentPrice As Long                '支払額
    End Structure
    Private dataTrade As TRADE_DATA
    ''' <summary>
    ''' Number of lines in use equals UBound; each add grows the array by one and writes to
    ''' UBound-1, so the last slot stays empty.
    ''' </summary>
    Private dataLine() As TRADELINE_DATA
    Private dataPayment() As TRADEPAYMENT_DATA
    ''' <summary>
    ''' Sum of paymentPrice over dataPayment; reset to 0 by TradeSubFix, and compared with
    ''' dataTrade.price to decide when to write and how much change to show.
    ''' </summary>
    Private paymentTotal As Long
    ''' <summary>
    ''' False while items are being entered, True after TradeSubFix; while True, the next item press
    ''' discards the finished trade and starts a new one.
    ''' </summary>
    Private subTotalFlag As Boolean
    ''' <summary>
    ''' Lets txtURL_Leave rebuild CenterURL only when the text was edited since the last rebuild.
    ''' </summary>
    Private urlChangeFlag As Boolean

    Public Sub New()
        MyBase.New()

        'この呼び出しは、Windows フォーム デザイナで必要です。
        InitializeComponent()

        '初期化はInitializeComponent() 呼び出しの後で追加します。
        Call InitailizeForm()

    End Sub

    ''' <summary>
    ''' Returns the folder of the running assembly with its trailing backslash, for example
    ''' "C:\app\pos.exe" gives "C:\app\", or "" when the path has no backslash.
    ''' </summary>
    Private Function GetAppDir() As String
        Dim appDir As String, i As Integer
        appDir = System.Reflection.Assembly.GetExecutingAssembly.Location
        i = appDir.LastIndexOf("\")
        If i < 0 Then Return ""
        Return Strings.Left(appDir, i + 1)
    End Function
    ''' <summary>
    ''' Sets up empty line and payment lists, opens the connection and preselects the first large
    ''' group and its first middle group, so the grid opens at the item level; if either query
    ''' returns no row, the grid stays blank.
    ''' </summary>
    Private Sub InitailizeForm()
        Dim r As Short
        subTotalFlag = False
        ReDim dataLine(0)
        ReDim dataPayment(0)

        webTrade.ParentForm = Me
        ' The connection must be open before the master-table queries below.
        db.InitailizeConnect()

        ' Cleared after InitializeComponent so that a TextChanged raised while the controls were
        ' set up does not count as a user edit.
        urlChangeFlag = False
        ' A zero handle means the query failed, and the If r tests skip all reading in that case.
        r = db.ResultSQL("Select * From LargeGroupMaster")
        If r Then
            If db.MoveNext(r) Then
                btnLGroup.Tag = db.GetValueText(r, 0, "")
                btnLGroup.Text = db.GetValueText(r, 1, "")
                db.ResultClose(r)
                ' Column 0 of the first large-group row is kept in the Tag as the key for
                ' filtering the middle groups.
                r = db.ResultSQL("Select * From MiddleGroupMaster Where LargeGroupCode=" & db.CvFld(btnLGroup.Tag))
                If r Then
                    If db.MoveNext(r) Then
                        btnMGroup.Tag = db.GetValueText(r, 0, "")
                        ' Column 2 is used as the name here, while MGroupRead selects the name
                        ' explicitly as its column 1.
                        btnMGroup.Text = db.GetValueText(r, 2, "")
                        db.ResultClose(r)
                        Call btnIGroup_Click()
                    Else
                        db.ResultClose(r)
                    End If
                End If
            Else
                db.ResultClose(r)
            End If
        End If
        ' Both stay disabled until btnItem_Click adds the first line.
        btnFixed.Enabled = False
        btnPayment.Enabled = False

    End Sub
    Private Sub frmSales_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Closed
        Call db.CloseConnect()
    End Sub
    Private Sub txtURL_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtURL.TextChanged
        urlChangeFlag = True
    End Sub
    Private Sub txtURL_Leave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtURL.Leave
        If urlChangeFlag Then
            urlChangeFlag = False
            ' Only the host part is typed; the scheme and the fixed service path are added around
            ' it.
            webTrade.CenterURL = "http://" & txtURL.Text & "/CALRIZO/Service.asmx"
        End If
    End Sub
    ''' <summary>
    ''' Blanks the nine captions and, when fColorSet is True, recolours them. Scrolling passes False
    ''' so the level colour stays. Tags are not cleared, so btnItem_Click relies on an empty Text to
    ''' ignore a button.
    ''' </summary>
    Private Sub btnItem_Clear(ByVal fColorSet As Boolean, ByVal colItem As Color)
        btnItem1.Text = ""
        btnItem2.Text = ""
        btnItem3.Text = ""
        btnItem4.Text = ""
        btnItem5.Text = ""
        btnItem6.Text = ""
        btnItem7.Text = ""
        btnItem8.Text = ""
        btnItem9.Text = ""
        If fColorSet Then
            btnItem1.BackColor = colItem
            btnItem2.BackColor = colItem
            btnItem3.BackColor = colItem
            btnItem4.BackColor = colItem
            btnItem5.BackColor = colItem
            btnItem6.BackColor = colItem
            btnItem7.BackColor = colItem
            btnItem8.BackColor = colItem
            btnItem9.BackColor = colItem
        End If
    End Sub
    ''' <summary>
    ''' Returns to the large-group level and hides the group breadcrumb buttons and labels.
    ''' </summary>
    Private Sub btnTop_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnTop.Click
        Dim iCount As Long

        dispLevel = 0
        btnLGroup.Visible = False
        btnMGroup.Visible = False
        lblLGroup.Visible = False
        lblMGroup.Visible = False
        Call btnItem_Clear(True, Color.OldLace)

        iCount = db.CountRecord("LargeGroupMaster", "")
        scrItem.Minimum = 0
        ' Each scroll step moves one row of three buttons, and Maximum is the last row. For
        ' example, 9 records give 8 \ 3 = 2, 11 records give 10 \ 3 = 3, and 0 records give 0.
        scrItem.Maximum = CInt((iCount - 1) \ 3)
        scrItem.Value = 0
        ' Positions 1 to 9 fill the first three rows of the grid.
        Call LGroupRead(1, 9)

    End Sub
    ''' <summary>
    ''' startPoint and endPoint are 1-based positions in the ordered result; earlier rows are
    ''' skipped and position startPoint lands on btnItem1. For example, scroll value 2 requests 7 to
    ''' 15, so record 7 goes to btnItem1 and record 15 to btnItem9.
    ''' </summary>
    Private Sub LGroupRead(ByVal startPoint As Integer, ByVal endPoint As Integer)
        Dim r As Short, i As Integer

        i = 1
        r = db.ResultSQL("Select * From LargeGroupMaster Order by LargeGroupCode")
        If r Then
            Do While db.MoveNext(r)
                ' Stops reading once the window is full instead of walking the rest of the result.
                If i > endPoint Then Exit Do
                If i >= startPoint Then
                    Select Case i - startPoint
                        Case 0
                            btnItem1.Tag = db.GetValueText(r, 0, "")
                            btnItem1.Text = db.GetValueText(r, 1, "")
                        Case 1
                            btnItem2.Tag = db.GetValueText(r, 0, "")
                            btnItem2.Text = db.GetValueText(r, 1, "")
                        Case 2
                            btnItem3.Tag = db.GetValueText(r, 0, "")
                            btnItem3.Text = db.GetValueText(r, 1, "")
                        Case 3
                            btnItem4.Tag = db.GetValueText(r, 0, "")
                            btnItem4.Text = db.GetValueText(r, 1, "")
                        Case 4
                            btnItem5.Tag = db.GetValueText(r, 0, "")
                            btnItem5.Text = db.GetValueText(r, 1, "")
                        Case 5
                            btnItem6.Tag = db.GetValueText(r, 0, "")
                            btnItem6.Text = db.GetValueText(r, 1, "")
                        Case 6
                            btnItem7.Tag = db.GetValueText(r, 0, "")
                            btnItem7.Text = db.GetValueText(r, 1, "")
                        Case 7
                            btnItem8.Tag = db.GetValueText(r, 0, "")
                            btnItem8.Text = db.GetValueText(r, 1, "")
                        Case 8
                            btnItem9.Tag = db.GetValueText(r, 0, "")
                            btnItem9.Text = db.GetValueText(r, 1, "")
                    End Select
                End If
                i = i + 1
            Loop
            db.ResultClose(r)
        End If

    End Sub
    ''' <summary>
    ''' Also called from btnItem_Click at level 0 after btnLGroup.Tag is set. It counts only the
    ''' middle groups under that large group, so the scroll range matches the filtered list.
    ''' </summary>
    Private Sub btnLGroup_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnLGroup.Click
        Dim iCount As Long

        dispLevel = 1
        btnMGroup.Visible = False
        lblMGroup.Visible = False
        Call btnItem_Clear(True, Color.Cornsilk)

        iCount = db.CountRecord("MiddleGroupMaster", "LargeGroupCode=" & db.CvFld(btnLGroup.Tag))
        scrItem.Minimum = 0
        scrItem.Maximum = CInt((iCount - 1) \ 3)
        scrItem.Value = 0
        Call MGroupRead(1, 9)

    End Sub
    ''' <summary>
    ''' Same windowing as LGroupRead, limited to middle groups whose LargeGroupCode equals
    ''' btnLGroup.Tag.
    ''' </summary>
    Private Sub MGroupRead(ByVal startPoint As Integer, ByVal endPoint As Integer)
        Dim r As Short, i As Integer

        i = 1
        r = db.ResultSQL("Select MiddleGroupCode,Name From MiddleGroupMaster Where LargeGroupCode=" & db.CvFld(btnLGroup.Tag) & " Order by MiddleGroupCode")
        If r Then
            Do While db.MoveNext(r)
                If i > endPoint Then Exit Do
                If i >= startPoint Then
                    Select Case i - startPoint
                        Case 0
                            btnItem1.Tag = db.GetValueText(r, 0, "")
                            btnItem1.Text = db.GetValueText(r, 1, "")
                        Case 1
                            btnItem2.Tag = db.GetValueText(r, 0, "")
                            btnItem2.Text = db.GetValueText(r, 1, "")
                        Case 2
                            btnItem3.Tag = db.GetValueText(r, 0, "")
                            btnItem3.Text = db.GetValueText(r, 1, "")
                        Case 3
                            btnItem4.Tag = db.GetValueText(r, 0, "")
                            btnItem4.Text = db.GetValueText(r, 1, "")
                        Case 4
                            btnItem5.Tag = db.GetValueText(r, 0, "")
                            btnItem5.Text = db.GetValueText(r, 1, "")
                        Case 5
                            btnItem6.Tag = db.GetValueText(r, 0, "")
                            btnItem6.Text = db.GetValueText(r, 1, "")
                        Case 6
                            btnItem7.Tag = db.GetValueText(r, 0, "")
                            btnItem7.Text = db.GetValueText(r, 1, "")
                        Case 7
                            btnItem8.Tag = db.GetValueText(r, 0, "")
                            btnItem8.Text = db.GetValueText(r, 1, "")
                        Case 8
                            btnItem9.Tag = db.GetValueText(r, 0, "")
                            btnItem9.Text = db.GetValueText(r, 1, "")
                    End Select
                End If
                i = i + 1
            Loop
            db.ResultClose(r)
        End If

    End Sub
    ''' <summary>
    ''' Has no event signature because it is called directly from InitailizeForm and btnItem_Click
    ''' once btnMGroup.Tag holds a middle-group code.
    ''' </summary>
    Private Sub btnIGroup_Click()
        Dim iCount As Long

        dispLevel = 2
        Call btnItem_Clear(True, Color.Beige)

        iCount = db.CountRecord("ItemMaster", "MiddleGroupCode=" & db.CvFld(btnMGroup.Tag))
        scrItem.Minimum = 0
        scrItem.Maximum = CInt((iCount - 1) \ 3)
        scrItem.Value = 0
        Call ItemRead(1, 9)

    End Sub
    ''' <summary>
    ''' Reads items of the selected middle group joined to their tax rate row. Each button's Tag
    ''' receives a TRADELINE_DATA value, which btnItem_Click later unboxes to build a sale line. The
    ''' third argument of the GetValue calls is passed as the default value.
    ''' </summary>
    Private Sub ItemRead(ByVal startPoint As Integer, ByVal endPoint As Integer)
        Dim r As Short, i As Integer
        Dim tmpWork As TRADELINE_DATA

        i = 1
        r = db.ResultSQL("Select IM.ItemCode,TM.TaxArea,TM.TaxRate,IM.UnitPrice,IM.Name From ItemMaster As IM,TaxRateMaster As TM Where IM.TaxRateCode=TM.TaxRateCode And IM.MiddleGroupCode=" & db.CvFld(btnMGroup.Tag) & " Order by ItemCode")
        If r Then
            Do While db.MoveNext(r)
                If i > endPoint Then Exit Do
                If i >= startPoint Then
                    ' tmpWork is reused for every row; all five fields read here are overwritten
                    ' before each assignment to a Tag.
                    tmpWork.itemCode = db.GetValueText(r, 0, "")
                    tmpWork.taxArea = db.GetValueText(r, 1, "")
                    tmpWork.taxRate = db.GetValueDouble(r, 2, 5.0#)
                    tmpWork.price = db.GetValueInt64(r, 3, 0)
                    tmpWork.itemName = db.GetValueText(r, 4, "")
                    Select Case i - startPoint
                        Case 0
                            btnItem1.Tag = tmpWork
                            btnItem1.Text = tmpWork.itemName
                        Case 1
                            btnItem2.Tag = tmpWork
                            btnItem2.Text = tmpWork.itemName
                        Case 2
                            btnItem3.Tag = tmpWork
                            btnItem3.Text = tmpWork.itemName
                        Case 3
                            btnItem4.Tag = tmpWork
                            btnItem4.Text = tmpWork.itemName
                        Case 4
                            btnItem5.Tag = tmpWork
                            btnItem5.Text = tmpWork.itemName
                        Case 5
                            btnItem6.Tag = tmpWork
                            btnItem6.Text = tmpWork.itemName
                        Case 6
                            btnItem7.Tag = tmpWork
                            btnItem7.Text = tmpWork.itemName
                        Case 7
                            btnItem8.Tag = tmpWork
                            btnItem8.Text = tmpWork.itemName
                        Case 8
                            btnItem9.Tag = tmpWork
                            btnItem9.Text = tmpWork.itemName
                    End Select
                End If
                i = i + 1
            Loop
            db.ResultClose(r)
        End If

    End Sub
    ''' <summary>
    ''' Handles all nine grid buttons. At level 0 a press selects a large group, at level 1 a middle
    ''' group, and at level 2 it appends the item as a sale line with quantity 1.
    ''' </summary>
    Private Sub btnItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnItem1.Click, btnItem2.Click, btnItem3.Click, btnItem4.Click, btnItem5.Click, btnItem6.Click, btnItem7.Click, btnItem8.Click, btnItem9.Click
        Dim locBtnWork As Button, tradeBounds As Rectangle, tmpWork As TRADELINE_DATA

        locBtnWork = CType(sender, Button)
        ' Blank buttons past the end of the list still carry old Tags, so the empty caption is the
        ' test that ignores them.
        If locBtnWork.Text = "" Then Exit Sub

        If dispLevel = 0 Then
            btnLGroup.Visible = True
            lblLGroup.Visible = True
            btnLGroup.Tag = locBtnWork.Tag
            btnLGroup.Text = locBtnWork.Text
            Call btnLGroup_Click(btnLGroup, e)
        Else
            If dispLevel = 1 Then
                btnMGroup.Visible = True
                lblMGroup.Visible = True
                btnMGroup.Tag = locBtnWork.Tag
                btnMGroup.Text = locBtnWork.Text
                Call btnIGroup_Click()
            Else
                ' The region covers the summary panel drawn in frmSales_Paint at 8,8 with size
                ' 554x88.
                tradeBounds = New Rectangle(0, 0, 570, 100)

                tmpWork = CType(locBtnWork.Tag, TRADELINE_DATA)
                ' A press after the subtotal begins a new trade: payments are emptied and the
                ' lines reset to one slot, so the new item lands at index 0.
                If subTotalFlag Then
                    ReDim dataPayment(0)
                    ReDim dataLine(1)
                    subTotalFlag = False
                    lblStatus1.Text = "商品登録中..."
                    lblStatus1.ForeColor = System.Drawing.SystemColors.ControlText
                Else
                    ' Grows by one while keeping existing lines; the new line is written at the
                    ' old UBound, now UBound-1.
                    ReDim Preserve dataLine(UBound(dataLine) + 1)
                End If
                dataLine(UBound(dataLine) - 1).itemCode = tmpWork.itemCode
                dataLine(UBound(dataLine) - 1).middleCode = btnMGroup.Tag
                dataLine(UBound(dataLine) - 1).largeCode = btnLGroup.Tag
                dataLine(UBound(dataLine) - 1).price = tmpWork.price
                dataLine(UBound(dataLine) - 1).quantity = 1
                dataLine(UBound(dataLine) - 1).taxArea = tmpWork.taxArea
                dataLine(UBound(dataLine) - 1).taxRate = tmpWork.taxRate
                dataLine(UBound(dataLine) - 1).itemName = tmpWork.itemName
                dataLine(UBound(dataLine) - 1).middleName = btnMGroup.Text
                dataLine(UBound(dataLine) - 1).largeName = btnLGroup.Text
                dataLine(UBound(dataLine) - 1).taxCalcuFlag = False
                ' UBound 1 means this is the first line of the trade, so totals are assigned
                ' rather than added, which clears the previous trade's quantity and subtotal.
                If UBound(dataLine) = 1 Then
                    dataTrade.quantity = dataLine(UBound(dataLine) - 1).quantity
                    dataTrade.subPrice = dataLine(UBound(dataLine) - 1).price
                Else
                    dataTrade.quantity = dataTrade.quantity + dataLine(UBound(dataLine) - 1).quantity
                    dataTrade.subPrice = dataTrade.subPrice + dataLine(UBound(dataLine) - 1).price
                End If
                btnFixed.Enabled = True
                btnPayment.Enabled = True

                ' Repaints only the summary panel so the new line and subtotal appear.
                Me.Invalidate(tradeBounds)
            End If
        End If

    End Sub
    ''' <summary>
    ''' Each scroll value is one row of three buttons, so value v shows positions 3v+1 to 3v+9; for
    ''' example, v = 1 shows 4 to 12.
    ''' </summary>
    Private Sub scrItem_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles scrItem.ValueChanged

        If dispLevel = 0 Then
            Call btnItem_Clear(False, Color.OldLace)
            Call LGroupRead(scrItem.Value * 3 + 1, scrItem.Value * 3 + 9)
        Else
            If dispLevel = 1 Then
                Call btnItem_Clear(False, Color.Cornsilk)
                Call MGroupRead(scrItem.Value * 3 + 1, scrItem.Value * 3 + 9)
            Else
                Call btnItem_Clear(False, Color.Beige)
                Call ItemRead(scrItem.Value * 3 + 1, scrItem.Value * 3 + 9)
            End If
        End If

    End Sub
    Private Sub TradeSubFix()
        Dim i As Integer, iTotal As Long, tradeBounds As Rectangle, keepTaxArea As String, keepTaxRate As Double

        tradeBounds = New Rectangle(0, 0, 570, 100)

        ' Item selection is locked while paying; it is re-enabled only at the end of TradeWrite.
        btnTop.Enabled = False
        btnLGroup.Enabled = False
        btnMGroup.Enabled = False
        btnItem1.Enabled = False
        btnItem2.Enabled = False
        btnItem3.Enabled = False
        btnItem4.Enabled = False
        btnItem5.Enabled = False
        btnItem6.Enabled = False
        btnItem7.Enabled = False
        btnItem8.Enabled = False
        btnItem9.Enabled = False
        lblStatus1.Text = "支払い情報の登録中..."

        ' Zeroed because both are accumulated group by group below.
        dataTrade.taxPrice = 0
        dataTrade.inTaxPrice = 0

        '----- 消費税額の計算(税込方式で計算) -----
        Do
            ' An empty key on entry to the For loop marks that no group has been chosen yet in
            ' this pass.
            keepTaxArea = ""
            iTotal = 0
            For i = 0 To UBound(dataLine) - 1
                If Not dataLine(i).taxCalcuFlag Then
                    If keepTaxArea = "" Then
                        keepTaxArea = dataLine(i).taxArea
                        keepTaxRate = dataLine(i).taxRate
                        iTotal = iTotal + dataLine(i).price
                        dataLine(i).taxCalcuFlag = True
                    Else
                        If keepTaxArea = dataLine(i).taxArea And keepTaxRate = dataLine(i).taxRate Then
                            iTotal = iTotal + dataLine(i).price
                            dataLine(i).taxCalcuFlag = True
                        End If
                    End If
                End If
            Next
            ' Area "1" adds tax on top of the price; the rate is held as a percentage, so 8
            ' becomes 0.08.
            If keepTaxArea = "1" Then
                If keepTaxRate <> 0.0# Then
                    keepTaxRate = keepTaxRate / 100
                End If
                dataTrade.taxPrice = dataTrade.taxPrice + CLng(iTotal * keepTaxRate)
            Else
                If keepTaxArea = "2" Then
                    ' Area "2" prices already include tax, so the tax part is extracted as total *
                    ' rate / (100 + rate).
                    dataTrade.inTaxPrice = dataTrade.inTaxPrice + CLng(iTotal * keepTaxRate / (100 + keepTaxRate))
                ElseIf keepTaxArea = "" Then
                    Exit Do
                End If
            End If
        Loop

        ' Only the added-on tax enters the total; included tax is already part of subPrice.
        dataTrade.price = dataTrade.subPrice + dataTrade.taxPrice

        paymentTotal = 0
        ' Switches the paint handler and btnItem_Click into payment mode.
        subTotalFlag = True
        Me.Invalidate(tradeBounds)

    End Sub
    ''' <summary>
    ''' Writes the trade with the next trade number for today's business date. If no trade exists
    ''' yet for today, MAX yields no value and the number becomes 1 when the default 0 is returned.
    ''' The header, lines, payments and any change row are written in one transaction, which is
    ''' committed only if every insert succeeds.
    ''' </summary>
    Private Sub TradeWrite()
        Dim i As Integer
        Dim r As Short, nowDate As DateTime
        Dim newTradeNumber As Long, tradeWriteFlag As Boolean

        nowDate = Now()
        newTradeNumber = 0
        tradeWriteFlag = False

        btnFixed.Enabled = False
        btnPayment.Enabled = False
        lblStatus1.Text = "データベース内、取引データの書き込み中..."
        lblStatus1.ForeColor = Color.MidnightBlue

        '----- 取引番号の最大値を求める -----
        r = db.ResultSQL("Select MAX(TradeNumber) From TradeLog Where BusinessDate=" & db.CvFld(nowDate, 1))
        ' A zero handle means the MAX query failed, and nothing is written.
        If r <> 0 Then
            If db.MoveNext(r) Then
                newTradeNumber = db.GetValueInt64(r, 0, 0) + 1
                db.ResultClose(r)

                '----- 売上データを格納 -----
                If db.BeginTran Then
                    If db.ExecuteSQL("Insert Into TradeLog VALUES(" & db.CvFld(nowDate, 1) & "," & db.CvFld(newTradeNumber) & "," & db.CvFld(nowDate, 3) & "," & db.CvFld(dataTrade.price) & "," & db.CvFld(dataTrade.quantity) _
                         & "," & db.CvFld(dataTrade.taxPrice) & "," & db.CvFld(dataTrade.inTaxPrice) & "," & db.CvFld(dataTrade.subPrice) & ")") Then

                        ' Line numbers are stored 1-based as i + 1.
                        For i = 0 To UBound(dataLine) - 1
                            If db.ExecuteSQL("Insert Into TradeLineItemLog VALUES(" & db.CvFld(nowDate, 1) & "," & db.CvFld(newTradeNumber) & "," & db.CvFld(i + 1) & "," & db.CvFld(dataLine(i).itemCode) & "," _
                                & db.CvFld(dataLine(i).middleCode) & "," & db.CvFld(dataLine(i).largeCode) & "," & db.CvFld(dataLine(i).price) & "," & db.CvFld(dataLine(i).quantity) & "," & db.CvFld(dataLine(i).taxArea) & "," _
                                & db.CvFld(dataLine(i).taxRate) & "," & db.CvFld(dataLine(i).itemName) & "," & db.CvFld(dataLine(i).middleName) & "," & db.CvFld(dataLine(i).largeName) & ")") = False Then GoTo TradeWriteError
                        Next
                        For i = 0 To UBound(dataPayment) - 1
                            If db.ExecuteSQL("Insert Into TradePaymentLog VALUES(" & db.CvFld(nowDate, 1) & "," & db.CvFld(newTradeNumber) & "," & db.CvFld(i + 1) & "," & db.CvFld(dataPayment(i).paymentArea) & "," _
                                & db.CvFld(dataPayment(i).paymentName) & "," & db.CvFld(dataPayment(i).paymentPrice) & ")") = False Then GoTo TradeWriteError
                        Next

                        ' After the payment loop, i equals the payment count, so i + 1 numbers the
                        ' change row after the last payment. For example, a total of 3280 paid
                        ' with 5000 in two payments gives rows 1 and 2, then row 3 with -1720.
                        If paymentTotal - dataTrade.price > 0 Then
                            '----- おつりを登録 -----
                            If db.ExecuteSQL("Insert Into TradePaymentLog VALUES(" & db.CvFld(nowDate, 1) & "," & db.CvFld(newTradeNumber) & "," & db.CvFld(i + 1) & "," & db.CvFld("01") & "," _
                                & db.CvFld("現金") & "," & db.CvFld((paymentTotal - dataTrade.price) * -1) & ")") = False Then GoTo TradeWriteError
                        End If

                        ' Reached only when every insert above succeeded.
                        tradeWriteFlag = True
                    End If

' Every failed insert jumps here with tradeWriteFlag still False, which leads to rollback.
TradeWriteError:
                    If tradeWriteFlag Then
                        ' The web service is started only after the data is committed.
                        db.CommitTran()
                        '----- Webサービスを起動 -----
                        webTrade.Action()
                    Else
                        db.RollbackTran()
                    End If
                End If
            Else
                db.ResultClose(r)
            End If
        End If

        ' Selection is re-enabled whatever the outcome; subTotalFlag stays True, so the next item
        ' press starts a new trade.
        btnTop.Enabled = True
        btnLGroup.Enabled = True
        btnMGroup.Enabled = True
        btnItem1.Enabled = True
        btnItem2.Enabled = True
        btnItem3.Enabled = True
        btnItem4.Enabled = True
        btnItem5.Enabled = True
        btnItem6.Enabled = True
        btnItem7.Enabled = True
        btnItem8.Enabled = True
        btnItem9.Enabled = True
        btnItem1.Focus()
        If tradeWriteFlag Then
            lblStatus1.Text = "データベース内、取引データの書き込み完了"
        Else
            lblStatus1.Text = "データベース内、取引データの書き込み失敗"
            lblStatus1.ForeColor = Color.Red
        End If

    End Sub
    ''' <summary>
    ''' Settles the remaining balance as a cash payment, so paymentTotal equals the total, and
    ''' writes the trade. For example, a total of 3280 with 1000 already paid by credit adds a cash
    ''' payment of 2280.
    ''' </summary>
    Private Sub btnFixed_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnFixed.Click
        Dim tradeBounds As Rectangle

        tradeBounds = New Rectangle(0, 0, 570, 100)

        If subTotalFlag = False Then
            ' The subtotal is computed only once per trade, so tax is not summed twice when
            ' earlier payments already ran it.
            TradeSubFix()
        End If

        '----- 預り金計上 -----
        ReDim Preserve dataPayment(UBound(dataPayment) + 1)
        dataPayment(UBound(dataPayment) - 1).paymentPrice = dataTrade.price - paymentTotal
        dataPayment(UBound(dataPayment) - 1).paymentArea = "01"
        dataPayment(UBound(dataPayment) - 1).paymentName = "現金"
        paymentTotal = paymentTotal + dataPayment(UBound(dataPayment) - 1).paymentPrice
        Me.Invalidate(tradeBounds)

        ' Because the payments now exactly match the total, TradeWrite adds no change row.
        Call TradeWrite()

    End Sub
    Private Sub btnPayment_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnPayment.Click

        Call DisplayPaymentMenu()

    End Sub
    ''' <summary>
    ''' Both a press and a click open the menu, so a press followed by a click shows it twice.
    ''' </summary>
    Private Sub btnPayment_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles btnPayment.MouseDown

        Call DisplayPaymentMenu()

    End Sub
    Private Sub DisplayPaymentMenu()
        Dim contextPoint As Point

        ' Places the payment menu 56 pixels below the top-left corner of btnFixed.
        contextPoint = New Point(0, 56)
        Call menuPayment.Show(btnFixed, contextPoint)

    End Sub
    Private Sub MenuItem1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItem1.Click
        Call PayAction("01", "現金")
    End Sub
    Private Sub MenuItem2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItem2.Click
        Call PayAction("20", "クレジット")
    End Sub
    Private Sub MenuItem3_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItem3.Click
        Call PayAction("30", "デビット")
    End Sub
    Private Sub MenuItem4_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItem4.Click
        Call PayAction("10", "商品券")
    End Sub
    Private Sub MenuItem5_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItem5.Click
        Call PayAction("11", "ギフト券")
    End Sub
    Private Sub MenuItem6_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItem6.Click
        Call PayAction("12", "サービス券")
    End Sub
    Private Sub MenuItem7_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItem7.Click
        Call PayAction("13", "クーポン券")
    End Sub
    Private Sub MenuItem8_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItem8.Click
        Call PayAction("02", "売掛")
    End Sub
    ''' <summary>
    ''' Shows the payment dialog for one payment type, prefilled with the remaining balance. An
    ''' amount confirmed with OK is appended to dataPayment, and the trade is written once the
    ''' payments cover the total; entering more than the balance leads to a change row in
    ''' TradeWrite.
    ''' </summary>
    Private Sub PayAction(ByVal szPayCode As String, ByVal szPayName As String)
        Dim dlgPayment As frmPayment, tradeBounds As Rectangle

        dlgPayment = New frmPayment
        tradeBounds = New Rectangle(0, 0, 570, 100)

        If subTotalFlag = False Then
            TradeSubFix()
        End If

        dlgPayment.lblArea.Text = szPayName
        ' For example, a total of 3280 with 1000 already paid prefills 2280.
        dlgPayment.txtPayment.Text = CStr(dataTrade.price - paymentTotal)
        If dlgPayment.ShowDialog() = DialogResult.OK Then

            '----- 預り金計上 -----
            ReDim Preserve dataPayment(UBound(dataPayment) + 1)
            dataPayment(UBound(dataPayment) - 1).paymentPrice = CLng(dlgPayment.txtPayment.Text)
            dataPayment(UBound(dataPayment) - 1).paymentArea = szPayCode
            dataPayment(UBound(dataPayment) - 1).paymentName = szPayName
            paymentTotal = paymentTotal + dataPayment(UBound(dataPayment) - 1).paymentPrice
            Me.Invalidate(tradeBounds)

            ' A zero or negative remainder means the payments cover the total; a positive
            ' remainder waits for further payments.
            If dataTrade.price - paymentTotal <= 0 Then Call TradeWrite()
        End If

        ' The dialog is created on every call, so it is disposed here whether or not OK was
        ' chosen.
        dlgPayment.Dispose()
        dlgPayment = Nothing

    End Sub
    Private Sub Timer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer.Tick
        webTrade.TimerCheck()
    End Sub
    Private Sub lblStatus2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblStatus2.Click
        ' The error details are shown only when the label text ends with the 8-character marker
        ' "(Click!)".
        If Strings.Right(lblStatus2.Text, 8) = "(Click!)" Then
            MessageBox.Show(webTrade.ErrorMessage, "実績送信でのエラー内容")
        End If
    End Sub
    ''' <summary>
    ''' Draws the summary panel. Before the subtotal it shows the last four sale lines with the
    ''' quantity and subtotal. After the subtotal it shows the last four payments with the quantity,
    ''' subtotal, added-on tax, total, amount paid, remaining balance and change.
    ''' </summary>
    Private Sub frmSales_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles MyBase.Paint
        Dim g As Graphics, gBrush As Drawing2D.LinearGradientBrush, p As Pen
        Dim startPoint As Point, endPoint As Point
        Dim brush As Brush, brushTitle As Brush
        Dim brushFont1 As Font, brushFont2 As Font, brushFont3 As Font, brushFont4 As Font
        Dim stringFormat As StringFormat
        Dim i As Integer, startPoint2 As Integer
        Dim work As Long

        '----- 描画環境の定義 -----
        g = e.Graphics
        startPoint = New Point(8, 8)
        endPoint = New Point(1000, 200)
        brushFont1 = New Font("MS UI Gothic", 11, FontStyle.Bold)
        brushFont2 = New Font("MS UI Gothic", 18, FontStyle.Bold)
        brushFont3 = New Font("MS UI Gothic", 16, FontStyle.Bold)
        brushFont4 = New Font("MS UI Gothic", 14, FontStyle.Regular)
        p = New Pen(System.Drawing.SystemColors.Control)
        brushTitle = New SolidBrush(System.Drawing.Color.AliceBlue)
        gBrush = New Drawing2D.LinearGradientBrush(startPoint, endPoint, System.Drawing.Color.DimGray, System.Drawing.Color.Gainsboro)
        brush = New SolidBrush(System.Drawing.Color.White)
        stringFormat = New StringFormat
        stringFormat.Alignment = StringAlignment.Far

        ' The gradient panel spans 8 to 562 across and 8 to 96 down; the short strokes below paint
        ' each corner pixel pair in the control colour to blunt the corners.
        g.FillRectangle(gBrush, 8, 8, 554, 88)
        g.DrawLine(p, 8, 8, 8, 9)
        g.DrawLine(p, 8, 8, 9, 8)
        g.DrawLine(p, 562, 96, 561, 96)
        g.DrawLine(p, 562, 96, 562, 95)
        g.DrawLine(p, 8, 96, 8, 95)
        g.DrawLine(p, 8, 96, 9, 96)
        g.DrawLine(p, 562, 8, 561, 8)
        g.DrawLine(p, 562, 8, 562, 9)

        If subTotalFlag Then
            ' Shows at most the last four payments; for example, with 6 payments (UBound 6) it
            ' draws indices 2 to 5.
            If UBound(dataPayment) <= 4 Then
                startPoint2 = 0
            Else
                startPoint2 = UBound(dataPayment) - 4
            End If
            For i = startPoint2 To UBound(dataPayment) - 1
                g.DrawString(dataPayment(i).paymentName, brushFont4, brushTitle, 20, 12 + (i - startPoint2) * 20)
                g.DrawString(Format(dataPayment(i).paymentPrice, "###,###,##0") & "円", brushFont4, brushTitle, 220, 13 + (i - startPoint2) * 20, stringFormat)
            Next

            g.DrawString("個数", brushFont4, brushTitle, 240, 12)
            g.DrawString(Format(dataTrade.quantity, "###,###,##0") & " 個", brushFont4, brushTitle, 390, 12, stringFormat)
            g.DrawString("小計", brushFont4, brushTitle, 240, 32)
            g.DrawString(Format(dataTrade.subPrice, "###,###,##0") & " 円", brushFont4, brushTitle, 390, 32, stringFormat)
            g.DrawString("外税", brushFont4, brushTitle, 240, 52)
            g.DrawString(Format(dataTrade.taxPrice, "###,###,##0") & " 円", brushFont4, brushTitle, 390, 52, stringFormat)

            g.DrawString("合計", brushFont3, brushTitle, 400, 12)
            g.DrawString(Format(dataTrade.price, "###,###,##0") & " 円", brushFont3, brushTitle, 560, 12, stringFormat)
            g.DrawString("預り", brushFont3, brushTitle, 400, 32)
            g.DrawString(Format(paymentTotal, "###,###,##0") & " 円", brushFont3, brushTitle, 560, 32, stringFormat)
            g.DrawString("残高", brushFont3, brushTitle, 400, 52)
            ' The balance and the change are each clamped at zero, so only one of them shows a
            ' nonzero value.
            If dataTrade.price - paymentTotal >= 0 Then work = dataTrade.price - paymentTotal Else work = 0
            g.DrawString(Format(work, "###,###,##0") & " 円", brushFont3, brushTitle, 560, 52, stringFormat)
            g.DrawString("お釣", brushFont3, brushTitle, 400, 72)
            If paymentTotal - dataTrade.price >= 0 Then work = paymentTotal - dataTrade.price Else work = 0
            g.DrawString(Format(work, "###,###,##0") & " 円", brushFont3, brushTitle, 560, 72, stringFormat)
        Else
            ' Same last-four window for sale lines, with 13-pixel rows that fit above the subtotal
            ' row at y = 70.
            If UBound(dataLine) <= 4 Then
                startPoint2 = 0
            Else
                startPoint2 = UBound(dataLine) - 4
            End If
            For i = startPoint2 To UBound(dataLine) - 1
                g.DrawString(dataLine(i).itemName, brushFont1, brushTitle, 20, 13 + (i - startPoint2) * 13)
                g.DrawString(Format(dataLine(i).price, "###,###,##0") & "円", brushFont1, brushTitle, 540, 13 + (i - startPoint2) * 13, stringFormat)
            Next

            g.DrawString("小計", brushFont2, brushTitle, 200, 70)
            g.DrawString(Format(dataTrade.quantity, "#,###,##0") & " 点", brushFont2, brushTitle, 400, 70, stringFormat)
            g.DrawString(Format(dataTrade.subPrice, "###,###,##0") & " 円", brushFont2, brushTitle, 540, 70, stringFormat)
        End If

        ' All drawing objects are created on each paint, so each is disposed before returning.
        brushFont1.Dispose()
        brushFont2.Dispose()
        brushFont3.Dispose()
        brushFont4.Dispose()
        p.Dispose()
        brushTitle.Dispose()
        gBrush.Dispose()
        brush.Dispose()
        stringFormat.Dispose()
    End Sub
End Class
