''' <summary>
''' Payment dialog. The caller sets the payment kind in lblArea and the balance in txtPayment;
''' OK confirms the amount in txtPayment and Cancel records nothing.
''' </summary>
Public Class frmPayment

    Public Sub New()
        MyBase.New()

        'この呼び出しは、Windows フォーム デザイナで必要です。
        InitializeComponent()

    End Sub

End Class
