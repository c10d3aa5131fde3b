''' <summary>
''' Main menu page; each button makes a new Controller and calls the one method for its area, and
''' the page itself keeps no state.
''' </summary>
Public Class Default2
    Inherits System.Web.UI.Page
    Protected WithEvents ShipButton As System.Web.UI.WebControls.ImageButton
    Protected WithEvents StockButton As System.Web.UI.WebControls.ImageButton
    Protected WithEvents OrderButton As System.Web.UI.WebControls.ImageButton
    Protected WithEvents BillButton As System.Web.UI.WebControls.ImageButton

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

    ''' <summary>
    ''' The menu needs no setup, since the buttons only call the Controller.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'サンプル: このセクションにユーザー コードを配置してページを初期化してください。
    End Sub


    '!Description : OrderButtonが押下された時の処理
    Private Sub OrderButton_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles OrderButton.Click
        ' Ordering area.
        Dim gate As New Controller
        gate.GoOrder()
    End Sub

    Private Sub ShipButton_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles ShipButton.Click
        ' Shipping area.
        Dim gate As New Controller
        gate.Shipping()
    End Sub

    Private Sub BillButton_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles BillButton.Click
        Dim gate As New Controller
        ' Billing area, which leads to the paged order list in BillingForm.
        gate.Billing()
    End Sub

    Private Sub StockButton_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles StockButton.Click
        Dim gate As New Controller
        ' Stock management area.
        gate.ManageStocks()
    End Sub
End Class
