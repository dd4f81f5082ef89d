' Acts as the application's launcher menu. A shared Main starts the message loop on this form. The
' first menu button opens the sales entry dialog, the other five show a fixed notice, and hovering
' over or tabbing onto any button puts its description into lblNote. EnterMenu stores the chosen
' number in focusMenuNumber and invalidates a strip at the top right; the Paint handler then reads
' that number and draws the matching button caption as a heading beside the gradient title. Moving
' the mouse off any button, or reactivating the form, calls EnterMenu(0), which restores the
' general prompt and the "DEMO" heading.
Option Explicit On
Option Strict On

Imports System.Drawing.Drawing2D

Partial Public Class frmMain

    ''' <summary>
    ''' メイン処理
    ''' </summary>
    <STAThread()> Public Shared Sub Main()
        ' Application.Run pumps messages until this form closes, so closing the menu ends the
        ' program; STAThread is required for Windows Forms components.
        Application.Run(New frmMain)
    End Sub

    Public Sub New()
        ' InitializeComponent must run before any handler fires, because every handler below
        ' touches designer-created controls such as lblNote and btnMenu1.
        MyBase.New()

        'この呼び出しは Windows フォーム デザイナで必要です。
        InitializeComponent()

    End Sub

#Region " メニューボタン処理 "

    ''' <summary>
    ''' [Button] 売上登録ボタン処理
    ''' </summary>
    ''' <param name="sender">イベント発生オブジェクト</param>
    ''' <param name="e">イベント引数</param>
    Private Sub btnMenu1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnMenu1.Click
        ' A new sales form is created on each click, so no state carries over between openings.
        Dim frm As New frmSales()
        ' ShowDialog blocks here until the sales form closes. When this form becomes active again,
        ' the Activated handler resets the menu display to number 0.
        frm.ShowDialog()
        ' A form shown with ShowDialog is hidden, not disposed, when it closes, so it is released
        ' explicitly here.
        frm.Dispose()
    End Sub

    ''' <summary>
    ''' [Button] 実績照会
    ''' </summary>
    ''' <param name="sender">イベント発生オブジェクト</param>
    ''' <param name="e">イベント引数</param>
    Private Sub btnMenu2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnMenu2.Click
        ' Buttons 2 to 6 share this exact notice and title and perform no other action.
        MessageBox.Show("この機能は書籍版でしか利用できません。", "利用できません")
    End Sub

    ''' <summary>
    ''' [Button] ブラウザ機能
    ''' </summary>
    ''' <param name="sender">イベント発生オブジェクト</param>
    ''' <param name="e">イベント引数</param>
    Private Sub btnMenu3_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnMenu3.Click
        MessageBox.Show("この機能は書籍版でしか利用できません。", "利用できません")
    End Sub

    ''' <summary>
    ''' [Button] メンテナンス
    ''' </summary>
    ''' <param name="sender">イベント発生オブジェクト</param>
    ''' <param name="e">イベント引数</param>
    Private Sub btnMenu4_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnMenu4.Click
        MessageBox.Show("この機能は書籍版でしか利用できません。", "利用できません")
    End Sub

    ''' <summary>
    ''' [Button] マスタ取り込み
    ''' </summary>
    ''' <param name="sender">イベント発生オブジェクト</param>
    ''' <param name="e">イベント引数</param>
    Private Sub btnMenu5_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnMenu5.Click
        MessageBox.Show("この機能は書籍版でしか利用できません。", "利用できません")
    End Sub

    ''' <summary>
    ''' [Button] DB接続設定
    ''' </summary>
    ''' <param name="sender">イベント発生オブジェクト</param>
    ''' <param name="e">イベント引数</param>
    Private Sub btnMenu6_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnMenu6.Click
        MessageBox.Show("この機能は書籍版でしか利用できません。", "利用できません")
    End Sub

#End Region

#Region " メニューフォーカス処理 "

    ''' <summary>メニュー説明文：全体</summary>
    Const NOTE_MENU0 As String = "左側のメニューより" & vbCrLf & "動作を選択してください。"
    ''' <summary>メニュー説明文：売上登録</summary>
    Const NOTE_MENU1 As String = "簡易売上登録を通じて実績情報をセンターへ送信するデモを行います。" & vbCrLf & vbCrLf & "売上登録を行なうとローカルデータベース上の実績テーブルに取引情報が格納されます。" & vbCrLf & "それに続いてほぼリアルにWebサービスクライアントの機能を用いてセンターへ実績情報を通知するデモです。"
    ''' <summary>メニュー説明文：実績照会</summary>
    Const NOTE_MENU2 As String = "実績情報を照会して表示するデモを行います。" & vbCrLf & vbCrLf & "売上登録にて登録したローカルデータベース上の実績情報を読み込み、画面へ表示するデモです。" & vbCrLf & vbCrLf & "(※書籍版のみ利用可能です)"
    ''' <summary>メニュー説明文：ブラウザ機能</summary>
    Const NOTE_MENU3 As String = "ブラウザ機能を利用してセンター側の情報を表示するデモを行います。" & vbCrLf & vbCrLf & "Windowsフォーム上にブラウザ機能を実装し指定URLを表示するデモです。" & vbCrLf & vbCrLf & "(※書籍版のみ利用可能です)"
    ''' <summary>メニュー説明文：メンテナンス</summary>
    Const NOTE_MENU4 As String = "ローカルデータベース内のマスタ情報をメンテナンスするデモを行います。" & vbCrLf & vbCrLf & "ローカルデータベース上のマスタ情報を表示/更新するデモです。ここで更新されたマスタ情報は売上登録で使用されます。" & vbCrLf & vbCrLf & "(※書籍版のみ利用可能です)"
    ''' <summary>メニュー説明文：マスタ取り込み</summary>
    Const NOTE_MENU5 As String = "センター側の指定位置よりマスタ情報を受信するデモを行います。" & vbCrLf & vbCrLf & "HTTPプロトコルによるマスタ情報の取得を行い、更新されていればそれをローカルデータベースに取り込むデモです。" & vbCrLf & vbCrLf & "(※書籍版のみ利用可能です)"
    ''' <summary>メニュー説明文：DB接続設定</summary>
    Const NOTE_MENU6 As String = "データベースの接続情報を設定します。" & vbCrLf & vbCrLf & "このデモシステム内で使用するローカルデータベースの情報を設定します。" & vbCrLf & vbCrLf & "(※書籍版のみ利用可能です)"

    ''' <summary>
    ''' Shared between EnterMenu, which writes it, and the Paint handler, which reads it. It starts
    ''' at 0, so "DEMO" is drawn until a menu is chosen.
    ''' </summary>
    Private focusMenuNumber As Integer

    ''' <summary>
    ''' メニュー選択表示処理
    ''' </summary>
    ''' <param name="menuNumber">メニュー番号</param>
    Private Sub EnterMenu(ByVal menuNumber As Integer)
        Dim rectMenuInfo As Rectangle
        ' Covers x 170–390 and y 45–75, the area where Paint draws the heading at (200, 45).
        ' Invalidating only this strip avoids repainting the title and gradient line.
        rectMenuInfo = New Rectangle(170, 45, 220, 30)

        ' The number is stored before invalidation because the repaint that follows reads it to
        ' choose which caption to draw.
        Me.focusMenuNumber = menuNumber

        ' A number outside 0 to 6 leaves lblNote unchanged, but it is still stored, so Paint falls
        ' through to its Case Else and draws "DEMO".
        Select Case menuNumber
            Case 0
                Me.lblNote.Text = NOTE_MENU0
            Case 1
                Me.lblNote.Text = NOTE_MENU1
            Case 2
                Me.lblNote.Text = NOTE_MENU2
            Case 3
                Me.lblNote.Text = NOTE_MENU3
            Case 4
                Me.lblNote.Text = NOTE_MENU4
            Case 5
                Me.lblNote.Text = NOTE_MENU5
            Case 6
                Me.lblNote.Text = NOTE_MENU6
        End Select
        ' Invalidate only queues a repaint of the rectangle. The heading changes on the next
        ' Paint, not during this call.
        Invalidate(rectMenuInfo)
    End Sub

    ''' <summary>
    ''' メニュー１選択処理 start
    ''' </summary>
    ''' <param name="sender">イベント発生オブジェクト</param>
    ''' <param name="e">イベント引数</param>
    Private Sub btnMenu1_MouseEnter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnMenu1.MouseEnter
        ' Mouse hover and keyboard focus (the Enter handlers below) both go through EnterMenu, so
        ' either way of selecting a button shows the same text and heading.
        EnterMenu(1)
    End Sub

    ''' <summary>
    ''' メニュー２選択処理 start
    ''' </summary>
    ''' <param name="sender">イベント発生オブジェクト</param>
    ''' <param name="e">イベント引数</param>
    Private Sub btnMenu2_MouseEnter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnMenu2.MouseEnter
        EnterMenu(2)
    End Sub

    ''' <summary>
    ''' メニュー３選択処理 start
    ''' </summary>
    ''' <param name="sender">イベント発生オブジェクト</param>
    ''' <param name="e">イベント引数</param>
    Private Sub btnMenu3_MouseEnter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnMenu3.MouseEnter
        EnterMenu(3)
    End Sub

    ''' <summary>
    ''' メニュー４選択処理 start
    ''' </summary>
    ''' <param name="sender">イベント発生オブジェクト</param>
    ''' <param name="e">イベント引数</param>
    Private Sub btnMenu4_MouseEnter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnMenu4.MouseEnter
        EnterMenu(4)
    End Sub

    ''' <summary>
    ''' メニュー５選択処理 start
    ''' </summary>
    ''' <param name="sender">イベント発生オブジェクト</param>
    ''' <param name="e">イベント引数</param>
    Private Sub btnMenu5_MouseEnter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnMenu5.MouseEnter
        EnterMenu(5)
    End Sub

    ''' <summary>
    ''' メニュー６選択処理 start
    ''' </summary>
    ''' <param name="sender">イベント発生オブジェクト</param>
    ''' <param name="e">イベント引数</param>
    Private Sub btnMenu6_MouseEnter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnMenu6.MouseEnter
        EnterMenu(6)
    End Sub

    ''' <summary>
    ''' メニュー選択処理 end
    ''' </summary>
    ''' <param name="sender">イベント発生オブジェクト</param>
    ''' <param name="e">イベント引数</param>
    Private Sub btnMenu1_MouseLeave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnMenu1.MouseLeave, btnMenu2.MouseLeave, btnMenu3.MouseLeave, btnMenu4.MouseLeave, btnMenu5.MouseLeave, btnMenu6.MouseLeave
        ' One handler serves all six buttons. Leaving any of them with the mouse returns to menu
        ' 0: the general prompt in lblNote and "DEMO" as the heading.
        EnterMenu(0)
    End Sub

    ''' <summary>
    ''' メニュー選択処理 focus
    ''' </summary>
    ''' <param name="sender">イベント発生オブジェクト</param>
    ''' <param name="e">イベント引数</param>
    Private Sub btnMenu1_Enter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnMenu1.Enter
        ' Enter fires when the button gains focus, for example by Tab, so keyboard users see the
        ' same description as mouse users.
        EnterMenu(1)
    End Sub

    Private Sub btnMenu2_Enter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnMenu2.Enter
        EnterMenu(2)
    End Sub

    Private Sub btnMenu3_Enter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnMenu3.Enter
        EnterMenu(3)
    End Sub

    Private Sub btnMenu4_Enter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnMenu4.Enter
        EnterMenu(4)
    End Sub

    Private Sub btnMenu5_Enter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnMenu5.Enter
        EnterMenu(5)
    End Sub

    Private Sub btnMenu6_Enter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnMenu6.Enter
        EnterMenu(6)
    End Sub

#End Region

    ''' <summary>
    ''' [Form] 画面再描画処理
    ''' </summary>
    ''' <param name="sender">イベント発生オブジェクト</param>
    ''' <param name="e">イベント引数</param>
    Private Sub frmMain_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        ' 状態を初期化
        EnterMenu(0)
    End Sub

    ''' <summary>
    ''' [Form] 画面描画処理
    ''' </summary>
    ''' <param name="sender">イベント発生オブジェクト</param>
    ''' <param name="e">イベント引数</param>
    Private Sub frmMain_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles MyBase.Paint
        Dim g As Graphics = e.Graphics
        ' The gradient runs from x 8 to x 425 along the title underline, so the text and the bar
        ' fade from MidnightBlue on the left to AliceBlue on the right.
        Dim startPoint As Point = New Point(8, 29)
        Dim endPoint As Point = New Point(425, 31)
        Dim gradientBrush As LinearGradientBrush
        ' New fonts and brushes are created on every paint and disposed at the end of the handler,
        ' so no GDI objects outlive a single repaint.
        Dim fontTitle As Font = New Font("ＭＳ ゴシック", 16, FontStyle.Bold Or FontStyle.Italic)
        Dim fontInfo As Font = New Font("ＭＳ ゴシック", 16, FontStyle.Bold)
        Dim backBrush As Brush = New SolidBrush(Color.AliceBlue)
        Dim frontBrush As Brush = New SolidBrush(Color.MidnightBlue)

        ' グラデーション設定
        gradientBrush = New LinearGradientBrush(startPoint, endPoint, Color.MidnightBlue, Color.AliceBlue)

        ' タイトルテキスト描画
        g.DrawString("動作メニュー", fontTitle, backBrush, 12, 7)
        ' The AliceBlue copy drawn first at (12, 7) sits 2 pixels right and down of this gradient
        ' copy at (10, 5), which gives the title a drop shadow.
        g.DrawString("動作メニュー", fontTitle, gradientBrush, 10, 5)
        ' Draws a bar 415 pixels wide and 3 pixels tall under the title, at x 8–423 and y 29–32,
        ' using the same gradient brush.
        g.FillRectangle(gradientBrush, 8, 29, 415, 3)

        ' The heading is drawn at (200, 45), inside the rectangle that EnterMenu invalidates. For
        ' example, after EnterMenu(3) the caption of btnMenu3 appears here.
        Select Case focusMenuNumber
            Case 1
                g.DrawString(btnMenu1.Text, fontInfo, frontBrush, 200, 45)
            Case 2
                g.DrawString(btnMenu2.Text, fontInfo, frontBrush, 200, 45)
            Case 3
                g.DrawString(btnMenu3.Text, fontInfo, frontBrush, 200, 45)
            Case 4
                g.DrawString(btnMenu4.Text, fontInfo, frontBrush, 200, 45)
            Case 5
                g.DrawString(btnMenu5.Text, fontInfo, frontBrush, 200, 45)
            Case 6
                g.DrawString(btnMenu6.Text, fontInfo, frontBrush, 200, 45)
            ' Covers menu 0 and any number with no matching button.
            Case Else
                g.DrawString("DEMO", fontInfo, frontBrush, 200, 45)
        End Select

        ' Each GDI object created at the top of the handler is released here. The Graphics object
        ' is not released, because it belongs to the PaintEventArgs.
        gradientBrush.Dispose()
        fontTitle.Dispose()
        fontInfo.Dispose()
        backBrush.Dispose()
        frontBrush.Dispose()
    End Sub
End Class
