Partial Public Class frmSales
    Inherits System.Windows.Forms.Form

#Region " Windows フォーム デザイナで生成されたコード "

    'Form は、コンポーネント一覧に後処理を実行するために dispose をオーバーライドします。
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso Not (components Is Nothing) Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents btnTop As System.Windows.Forms.Button
    Friend WithEvents btnItem1 As System.Windows.Forms.Button
    Friend WithEvents btnItem4 As System.Windows.Forms.Button
    Friend WithEvents btnItem7 As System.Windows.Forms.Button
    Friend WithEvents btnLGroup As System.Windows.Forms.Button
    Friend WithEvents btnItem2 As System.Windows.Forms.Button
    Friend WithEvents btnItem5 As System.Windows.Forms.Button
    Friend WithEvents btnItem8 As System.Windows.Forms.Button
    Friend WithEvents btnFixed As System.Windows.Forms.Button
    Friend WithEvents btnPayment As System.Windows.Forms.Button
    Friend WithEvents lblHelp As System.Windows.Forms.Label
    Friend WithEvents lblLGroup As System.Windows.Forms.Label
    Friend WithEvents lblMGroup As System.Windows.Forms.Label
    Friend WithEvents btnMGroup As System.Windows.Forms.Button
    Friend WithEvents btnItem9 As System.Windows.Forms.Button
    Friend WithEvents btnItem6 As System.Windows.Forms.Button
    Friend WithEvents btnItem3 As System.Windows.Forms.Button
    Friend WithEvents scrItem As System.Windows.Forms.VScrollBar
    Friend WithEvents txtURL As System.Windows.Forms.TextBox
    Friend WithEvents menuPayment As System.Windows.Forms.ContextMenu
    Friend WithEvents MenuItem1 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem2 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem3 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem4 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem5 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem6 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem7 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem8 As System.Windows.Forms.MenuItem
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents lblStatus1 As System.Windows.Forms.Label
    Friend WithEvents lblStatus2 As System.Windows.Forms.Label
    Friend WithEvents Timer As System.Windows.Forms.Timer
    Private components As System.ComponentModel.IContainer

    '注意: 以下のプロシージャは Windows フォーム デザイナで必要です。
    'Windows フォーム デザイナを使用して変更できます。  
    'コード エディタを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.btnTop = New System.Windows.Forms.Button
        Me.btnItem1 = New System.Windows.Forms.Button
        Me.btnItem4 = New System.Windows.Forms.Button
        Me.btnItem7 = New System.Windows.Forms.Button
        Me.btnLGroup = New System.Windows.Forms.Button
        Me.btnItem2 = New System.Windows.Forms.Button
        Me.btnItem5 = New System.Windows.Forms.Button
        Me.btnItem8 = New System.Windows.Forms.Button
        Me.btnFixed = New System.Windows.Forms.Button
        Me.btnPayment = New System.Windows.Forms.Button
        Me.lblHelp = New System.Windows.Forms.Label
        Me.lblLGroup = New System.Windows.Forms.Label
        Me.lblMGroup = New System.Windows.Forms.Label
        Me.btnMGroup = New System.Windows.Forms.Button
        Me.btnItem9 = New System.Windows.Forms.Button
        Me.btnItem6 = New System.Windows.Forms.Button
        Me.btnItem3 = New System.Windows.Forms.Button
        Me.scrItem = New System.Windows.Forms.VScrollBar
        Me.Label4 = New System.Windows.Forms.Label
        Me.Label5 = New System.Windows.Forms.Label
        Me.Label6 = New System.Windows.Forms.Label
        Me.txtURL = New System.Windows.Forms.TextBox
        Me.menuPayment = New System.Windows.Forms.ContextMenu
        Me.MenuItem1 = New System.Windows.Forms.MenuItem
        Me.MenuItem2 = New System.Windows.Forms.MenuItem
        Me.MenuItem3 = New System.Windows.Forms.MenuItem
        Me.MenuItem4 = New System.Windows.Forms.MenuItem
        Me.MenuItem5 = New System.Windows.Forms.MenuItem
        Me.MenuItem6 = New System.Windows.Forms.MenuItem
        Me.MenuItem7 = New System.Windows.Forms.MenuItem
        Me.MenuItem8 = New System.Windows.Forms.MenuItem
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.lblStatus2 = New System.Windows.Forms.Label
        Me.lblStatus1 = New System.Windows.Forms.Label
        Me.Timer = New System.Windows.Forms.Timer(Me.components)
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnTop
        '
        Me.btnTop.Location = New System.Drawing.Point(8, 104)
        Me.btnTop.Name = "btnTop"
        Me.btnTop.Size = New System.Drawing.Size(24, 24)
        Me.btnTop.TabIndex = 13
        Me.btnTop.Text = "■"
        '
        'btnItem1
        '
        Me.btnItem1.BackColor = System.Drawing.Color.Beige
        Me.btnItem1.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.btnItem1.Location = New System.Drawing.Point(8, 144)
        Me.btnItem1.Name = "btnItem1"
        Me.btnItem1.Size = New System.Drawing.Size(168, 32)
        Me.btnItem1.TabIndex = 0
        Me.btnItem1.Text = "チョコレート"
        '
        'btnItem4
        '
        Me.btnItem4.BackColor = System.Drawing.Color.Beige
        Me.btnItem4.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.btnItem4.Location = New System.Drawing.Point(8, 184)
        Me.btnItem4.Name = "btnItem4"
        Me.btnItem4.Size = New System.Drawing.Size(168, 32)
        Me.btnItem4.TabIndex = 3
        '
        'btnItem7
        '
        Me.btnItem7.BackColor = System.Drawing.Color.Beige
        Me.btnItem7.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.btnItem7.Location = New System.Drawing.Point(8, 224)
        Me.btnItem7.Name = "btnItem7"
        Me.btnItem7.Size = New System.Drawing.Size(168, 32)
        Me.btnItem7.TabIndex = 6
        '
        'btnLGroup
        '
        Me.btnLGroup.BackColor = System.Drawing.Color.OldLace
        Me.btnLGroup.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.btnLGroup.Location = New System.Drawing.Point(64, 104)
        Me.btnLGroup.Name = "btnLGroup"
        Me.btnLGroup.Size = New System.Drawing.Size(136, 24)
        Me.btnLGroup.TabIndex = 14
        Me.btnLGroup.Text = "大分類"
        '
        'btnItem2
        '
        Me.btnItem2.BackColor = System.Drawing.Color.Beige
        Me.btnItem2.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.btnItem2.Location = New System.Drawing.Point(184, 144)
        Me.btnItem2.Name = "btnItem2"
        Me.btnItem2.Size = New System.Drawing.Size(168, 32)
        Me.btnItem2.TabIndex = 1
        '
        'btnItem5
        '
        Me.btnItem5.BackColor = System.Drawing.Color.Beige
        Me.btnItem5.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.btnItem5.Location = New System.Drawing.Point(184, 184)
        Me.btnItem5.Name = "btnItem5"
        Me.btnItem5.Size = New System.Drawing.Size(168, 32)
        Me.btnItem5.TabIndex = 4
        '
        'btnItem8
        '
        Me.btnItem8.BackColor = System.Drawing.Color.Beige
        Me.btnItem8.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.btnItem8.Location = New System.Drawing.Point(184, 224)
        Me.btnItem8.Name = "btnItem8"
        Me.btnItem8.Size = New System.Drawing.Size(168, 32)
        Me.btnItem8.TabIndex = 7
        '
        'btnFixed
        '
        Me.btnFixed.Font = New System.Drawing.Font("ＭＳ ゴシック", 24.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.btnFixed.Location = New System.Drawing.Point(400, 272)
        Me.btnFixed.Name = "btnFixed"
        Me.btnFixed.Size = New System.Drawing.Size(136, 56)
        Me.btnFixed.TabIndex = 10
        Me.btnFixed.Text = "預/現計"
        '
        'btnPayment
        '
        Me.btnPayment.Location = New System.Drawing.Point(536, 272)
        Me.btnPayment.Name = "btnPayment"
        Me.btnPayment.Size = New System.Drawing.Size(24, 56)
        Me.btnPayment.TabIndex = 11
        Me.btnPayment.Text = "▼"
        '
        'lblHelp
        '
        Me.lblHelp.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblHelp.Location = New System.Drawing.Point(8, 336)
        Me.lblHelp.Name = "lblHelp"
        Me.lblHelp.Size = New System.Drawing.Size(552, 24)
        Me.lblHelp.TabIndex = 29
        Me.lblHelp.Text = "[商品]のボタンを押して購入する商品を登録した後、【預/現計】ボタンを押して取引を確定してください。"
        Me.lblHelp.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblLGroup
        '
        Me.lblLGroup.Font = New System.Drawing.Font("ＭＳ ゴシック", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.lblLGroup.Location = New System.Drawing.Point(40, 104)
        Me.lblLGroup.Name = "lblLGroup"
        Me.lblLGroup.Size = New System.Drawing.Size(16, 24)
        Me.lblLGroup.TabIndex = 30
        Me.lblLGroup.Text = ">"
        Me.lblLGroup.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblMGroup
        '
        Me.lblMGroup.Font = New System.Drawing.Font("ＭＳ ゴシック", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.lblMGroup.Location = New System.Drawing.Point(208, 104)
        Me.lblMGroup.Name = "lblMGroup"
        Me.lblMGroup.Size = New System.Drawing.Size(16, 24)
        Me.lblMGroup.TabIndex = 31
        Me.lblMGroup.Text = ">"
        Me.lblMGroup.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'btnMGroup
        '
        Me.btnMGroup.BackColor = System.Drawing.Color.Cornsilk
        Me.btnMGroup.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.btnMGroup.Location = New System.Drawing.Point(232, 104)
        Me.btnMGroup.Name = "btnMGroup"
        Me.btnMGroup.Size = New System.Drawing.Size(136, 24)
        Me.btnMGroup.TabIndex = 15
        Me.btnMGroup.Text = "中分類"
        '
        'btnItem9
        '
        Me.btnItem9.BackColor = System.Drawing.Color.Beige
        Me.btnItem9.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.btnItem9.Location = New System.Drawing.Point(360, 224)
        Me.btnItem9.Name = "btnItem9"
        Me.btnItem9.Size = New System.Drawing.Size(168, 32)
        Me.btnItem9.TabIndex = 8
        '
        'btnItem6
        '
        Me.btnItem6.BackColor = System.Drawing.Color.Beige
        Me.btnItem6.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.btnItem6.Location = New System.Drawing.Point(360, 184)
        Me.btnItem6.Name = "btnItem6"
        Me.btnItem6.Size = New System.Drawing.Size(168, 32)
        Me.btnItem6.TabIndex = 5
        '
        'btnItem3
        '
        Me.btnItem3.BackColor = System.Drawing.Color.Beige
        Me.btnItem3.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.btnItem3.Location = New System.Drawing.Point(360, 144)
        Me.btnItem3.Name = "btnItem3"
        Me.btnItem3.Size = New System.Drawing.Size(168, 32)
        Me.btnItem3.TabIndex = 2
        '
        'scrItem
        '
        Me.scrItem.LargeChange = 3
        Me.scrItem.Location = New System.Drawing.Point(536, 144)
        Me.scrItem.Name = "scrItem"
        Me.scrItem.Size = New System.Drawing.Size(24, 112)
        Me.scrItem.TabIndex = 9
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(8, 312)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(72, 24)
        Me.Label4.TabIndex = 37
        Me.Label4.Text = "センターURL："
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label5
        '
        Me.Label5.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label5.Location = New System.Drawing.Point(80, 312)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(48, 24)
        Me.Label5.TabIndex = 38
        Me.Label5.Text = "http://"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label6
        '
        Me.Label6.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label6.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label6.Location = New System.Drawing.Point(208, 312)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(176, 24)
        Me.Label6.TabIndex = 39
        Me.Label6.Text = "/CALRIZO/Service.asmx"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtURL
        '
        Me.txtURL.Location = New System.Drawing.Point(128, 312)
        Me.txtURL.Name = "txtURL"
        Me.txtURL.Size = New System.Drawing.Size(80, 19)
        Me.txtURL.TabIndex = 12
        Me.txtURL.Text = "localhost"
        '
        'menuPayment
        '
        Me.menuPayment.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuItem1, Me.MenuItem2, Me.MenuItem3, Me.MenuItem4, Me.MenuItem5, Me.MenuItem6, Me.MenuItem7, Me.MenuItem8})
        '
        'MenuItem1
        '
        Me.MenuItem1.Index = 0
        Me.MenuItem1.Text = "現金で支払い"
        '
        'MenuItem2
        '
        Me.MenuItem2.Index = 1
        Me.MenuItem2.Text = "クレジットカードで支払い"
        '
        'MenuItem3
        '
        Me.MenuItem3.Index = 2
        Me.MenuItem3.Text = "デビットカードで支払い"
        '
        'MenuItem4
        '
        Me.MenuItem4.Index = 3
        Me.MenuItem4.Text = "商品券で支払い"
        '
        'MenuItem5
        '
        Me.MenuItem5.Index = 4
        Me.MenuItem5.Text = "ギフト券で支払い"
        '
        'MenuItem6
        '
        Me.MenuItem6.Index = 5
        Me.MenuItem6.Text = "サービス券で支払い"
        '
        'MenuItem7
        '
        Me.MenuItem7.Index = 6
        Me.MenuItem7.Text = "クーポン券で支払い"
        '
        'MenuItem8
        '
        Me.MenuItem8.Index = 7
        Me.MenuItem8.Text = "売掛で支払い"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.AddRange(New System.Windows.Forms.Control() {Me.lblStatus2, Me.lblStatus1})
        Me.GroupBox1.Location = New System.Drawing.Point(16, 264)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(368, 46)
        Me.GroupBox1.TabIndex = 42
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "状況"
        '
        'lblStatus2
        '
        Me.lblStatus2.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.lblStatus2.Location = New System.Drawing.Point(16, 29)
        Me.lblStatus2.Name = "lblStatus2"
        Me.lblStatus2.Size = New System.Drawing.Size(344, 13)
        Me.lblStatus2.TabIndex = 45
        Me.lblStatus2.Text = "センターへのデータ転送待ち"
        Me.lblStatus2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblStatus1
        '
        Me.lblStatus1.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.lblStatus1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblStatus1.Location = New System.Drawing.Point(16, 14)
        Me.lblStatus1.Name = "lblStatus1"
        Me.lblStatus1.Size = New System.Drawing.Size(344, 13)
        Me.lblStatus1.TabIndex = 44
        Me.lblStatus1.Text = "商品登録中..."
        Me.lblStatus1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Timer
        '
        Me.Timer.Enabled = True
        Me.Timer.Interval = 1000
        '
        'frmSales
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 12)
        Me.ClientSize = New System.Drawing.Size(570, 368)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.GroupBox1, Me.txtURL, Me.Label6, Me.Label5, Me.Label4, Me.scrItem, Me.btnItem9, Me.btnItem6, Me.btnItem3, Me.btnMGroup, Me.lblMGroup, Me.lblLGroup, Me.lblHelp, Me.btnPayment, Me.btnFixed, Me.btnItem8, Me.btnItem5, Me.btnItem2, Me.btnLGroup, Me.btnItem7, Me.btnItem4, Me.btnItem1, Me.btnTop})
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MinimizeBox = False
        Me.Name = "frmSales"
        Me.Text = "売上登録"
        Me.GroupBox1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

#End Region

End Class
