' Hooks the ASP.NET application, session, request, authentication and error events; every handler
' here is empty, so each event passes through with no added work.
Imports System.Web
Imports System.Web.SessionState

Public Class [Global]
    Inherits System.Web.HttpApplication

#Region " Component Designer 生成コード "

    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' The constructor only creates the components container through InitializeComponent, and
    ''' nothing else in this class reads that container.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'このコール は Component Designer では必須です。
        InitializeComponent()

        'InitializeComponent() コール以降でコードを追加してください。
    End Sub

    'Component Designer では必須です。
    'コード エディターを使用して変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        components = New System.ComponentModel.Container
    End Sub

#End Region

    Sub Application_Start(ByVal sender As Object, ByVal e As EventArgs)
        ' アプリケーションが起動されたときに発生します

    End Sub

    Sub Session_Start(ByVal sender As Object, ByVal e As EventArgs)
        ' セッションが起動されたときに発生します

    End Sub

    Sub Application_BeginRequest(ByVal sender As Object, ByVal e As EventArgs)
        ' 各要求の開始時に発生します

    End Sub

    Sub Application_AuthenticateRequest(ByVal sender As Object, ByVal e As EventArgs)
        ' 認証を試みるときに発生します

    End Sub

    Sub Application_Error(ByVal sender As Object, ByVal e As EventArgs)
        ' エラーが発生したときに発生します

    End Sub

    Sub Session_End(ByVal sender As Object, ByVal e As EventArgs)
        ' セッションが終了したときに発生します

    End Sub

    Sub Application_End(ByVal sender As Object, ByVal e As EventArgs)
        ' アプリケーションが終了したときに発生します

    End Sub

End Class
