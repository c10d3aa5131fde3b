Imports System.Web
Imports System.Web.SessionState

Public Class GlobalRich
    Inherits System.Web.HttpApplication

#Region " コンポーネント デザイナで生成されたコード "

    Public Sub New()
        MyBase.New()

        'この呼び出しはコンポーネント デザイナで必要です。
        InitializeComponent()

    End Sub

    'メモ: 以下のプロシージャは、コンポーネント デザイナで必要です。
    'コンポーネント デザイナを使用して変更してください。  
    'コード エディタを使って変更しないでください。
    Private components As System.ComponentModel.Container

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
    End Sub

#End Region

    ''' <summary>
    ''' Runs once when the application starts, before any request uses application state.
    ''' </summary>
    Sub Application_Start(ByVal sender As Object, ByVal e As EventArgs)
        'アプリケーションが開始されたときにコードを実行します。

        Application.Lock()
        ' Application state is shared by every session; the lock keeps other requests from
        ' touching it while the value is written.
        Application("CONNECTION_STRING") = System.Configuration.ConfigurationManager.ConnectionStrings("ASPNETKIT").ConnectionString
        Application.UnLock()

    End Sub

End Class
