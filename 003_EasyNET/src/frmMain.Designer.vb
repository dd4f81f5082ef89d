Option Explicit On
Option Strict On

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

#Region " Windows フォーム デザイナ で生成されたコード "

    'フォームは Dispose をオーバーライドして、コンポーネント一覧をクリーンアップします。
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Windows フォーム デザイナで必要です。
    Private components As System.ComponentModel.IContainer

    '注意: 以下のプロシージャは Windows フォーム デザイナで必要です。
    'Windows フォーム デザイナを使用して変更できます。  
    'コード エディタを使って変更しないでください。
    Friend WithEvents btnMenu1 As System.Windows.Forms.Button
    Friend WithEvents btnMenu4 As System.Windows.Forms.Button
    Friend WithEvents btnMenu2 As System.Windows.Forms.Button
    Friend WithEvents btnMenu5 As System.Windows.Forms.Button
    Friend WithEvents btnMenu6 As System.Windows.Forms.Button
    Friend WithEvents btnMenu3 As System.Windows.Forms.Button
    Friend WithEvents lblNote As System.Windows.Forms.Label
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.btnMenu1 = New System.Windows.Forms.Button
        Me.btnMenu4 = New System.Windows.Forms.Button
        Me.btnMenu2 = New System.Windows.Forms.Button
        Me.btnMenu5 = New System.Windows.Forms.Button
        Me.btnMenu6 = New System.Windows.Forms.Button
        Me.btnMenu3 = New System.Windows.Forms.Button
        Me.lblNote = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'btnMenu1
        '
        Me.btnMenu1.BackColor = System.Drawing.SystemColors.Control
        Me.btnMenu1.Location = New System.Drawing.Point(24, 40)
        Me.btnMenu1.Name = "btnMenu1"
        Me.btnMenu1.Size = New System.Drawing.Size(136, 32)
        Me.btnMenu1.TabIndex = 0
        Me.btnMenu1.Text = "売上登録"
        '
        'btnMenu4
        '
        Me.btnMenu4.Location = New System.Drawing.Point(24, 160)
        Me.btnMenu4.Name = "btnMenu4"
        Me.btnMenu4.Size = New System.Drawing.Size(136, 32)
        Me.btnMenu4.TabIndex = 3
        Me.btnMenu4.Text = "メンテナンス"
        '
        'btnMenu2
        '
        Me.btnMenu2.Location = New System.Drawing.Point(24, 80)
        Me.btnMenu2.Name = "btnMenu2"
        Me.btnMenu2.Size = New System.Drawing.Size(136, 32)
        Me.btnMenu2.TabIndex = 1
        Me.btnMenu2.Text = "実績照会"
        '
        'btnMenu5
        '
        Me.btnMenu5.Location = New System.Drawing.Point(24, 200)
        Me.btnMenu5.Name = "btnMenu5"
        Me.btnMenu5.Size = New System.Drawing.Size(136, 32)
        Me.btnMenu5.TabIndex = 4
        Me.btnMenu5.Text = "マスタ取り込み"
        '
        'btnMenu6
        '
        Me.btnMenu6.Location = New System.Drawing.Point(24, 240)
        Me.btnMenu6.Name = "btnMenu6"
        Me.btnMenu6.Size = New System.Drawing.Size(136, 32)
        Me.btnMenu6.TabIndex = 5
        Me.btnMenu6.Text = "DB接続設定"
        '
        'btnMenu3
        '
        Me.btnMenu3.Location = New System.Drawing.Point(24, 120)
        Me.btnMenu3.Name = "btnMenu3"
        Me.btnMenu3.Size = New System.Drawing.Size(136, 32)
        Me.btnMenu3.TabIndex = 2
        Me.btnMenu3.Text = "ブラウザ機能"
        '
        'lblNote
        '
        Me.lblNote.Location = New System.Drawing.Point(176, 88)
        Me.lblNote.Name = "lblNote"
        Me.lblNote.Size = New System.Drawing.Size(232, 184)
        Me.lblNote.TabIndex = 6
        '
        'frmMain
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 13)
        Me.ClientSize = New System.Drawing.Size(432, 293)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.lblNote, Me.btnMenu3, Me.btnMenu6, Me.btnMenu5, Me.btnMenu2, Me.btnMenu4, Me.btnMenu1})
        Me.Font = New System.Drawing.Font("ＭＳ Ｐゴシック", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmMain"
        Me.Text = "かんたん .NET - 店舗側DEMOシステム"
        Me.ResumeLayout(False)

    End Sub

#End Region

End Class
