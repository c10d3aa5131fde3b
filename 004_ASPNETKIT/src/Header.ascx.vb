Public MustInherit Class Header
    Inherits System.Web.UI.UserControl
    Protected WithEvents ImageButton1 As System.Web.UI.WebControls.ImageButton
#Region " Web フォーム デザイナで生成されたコード "

    '前置詞呼び出し: この呼び出しは、Web フォーム デザイナで必要です。
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        '前置詞 CODEGEN: この関数の呼び出しは、Web フォーム デザイナで必要です。
        'コードを使って変更しないでください。
        InitializeComponent()
    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'サンプル: このセクションにユーザー コードを配置してページを初期化してください。
    End Sub

    ''' <summary>
    ''' Ends the session the same way as the back control: session data is dropped first, then
    ''' the user is sent to the start page.
    ''' </summary>
    Private Sub ImageButton1_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles ImageButton1.Click
        Session.Abandon()
        ' This relative URL also resolves against the hosting page's path, so host pages in
        ' other folders would send the user to a different Default.aspx.
        Response.Redirect("Default.aspx")
    End Sub

End Class
