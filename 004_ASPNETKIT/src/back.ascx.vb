Public MustInherit Class back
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

    Private Sub ImageButton1_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles ImageButton1.Click
        ' Abandoning the session drops values such as Orders and OrderID, so the billing pages
        ' cannot be reached again until the usual flow stores them anew.
        Session.Abandon()
        ' A relative URL resolves against the page that hosts this control, not the control's own
        ' folder.
        Response.Redirect("Default.aspx")
    End Sub
End Class
