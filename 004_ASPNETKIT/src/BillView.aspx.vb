Imports System.Web.UI.WebControls
Imports System

''' <summary>
''' BillView の概要の説明です。
''' </summary>
Public Class BillView
    Inherits System.Web.UI.Page

#Region " Web フォーム デザイナで生成されたコード "

    'この呼び出しは、Web フォーム デザイナで必要です。
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    'CODEGEN: この関数の呼び出しは、Web フォーム デザイナで必要です。
    'コードを使って変更しないでください。
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'この位置にユーザー コードを配置して初期化してください。
        InitializeComponent()
    End Sub

#End Region

    Protected WithEvents OrderDateLabel As System.Web.UI.WebControls.Label
    Protected WithEvents OrderIDLabel As System.Web.UI.WebControls.Label
    Protected WithEvents AddressLabel As System.Web.UI.WebControls.Label
    Protected WithEvents CustomerNameLabel As System.Web.UI.WebControls.Label
    Protected WithEvents PostLabel As System.Web.UI.WebControls.Label
    Protected WithEvents ContactNameLabel As System.Web.UI.WebControls.Label
    Protected WithEvents PhoneLabel As System.Web.UI.WebControls.Label
    Protected WithEvents FaxLabel As System.Web.UI.WebControls.Label
    Protected WithEvents Order_DetailGrid As System.Web.UI.WebControls.DataGrid
    Protected WithEvents BillDateLabel As System.Web.UI.WebControls.Label
    Protected WithEvents TotalPriceLabel As System.Web.UI.WebControls.Label
    Protected WithEvents LinkButton1 As System.Web.UI.WebControls.LinkButton
    Protected WithEvents DeliveryInstructionPanel As System.Web.UI.WebControls.Panel

#Region "変数定義"
    ''' <summary>
    ''' Shared per thread, not per page instance; Page_Load sets it on the first request and
    ''' BindData reads it later in that same request.
    ''' </summary>
    <ThreadStatic()> Private Shared TargetOrderID As Guid
#End Region 'End OF 変数定義

#Region "メソッド定義"
#Region "ロード処理関連"
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Loading runs only on the first request; postbacks, such as the back link, keep the
        ' labels and grid from view state.
        If IsPostBack = False Then
            ' セッションより受領した親IDを取得
            TargetOrderID = New Guid(Session("OrderID").ToString())

            ' 詳細情報を取得
            Call BindData(sender, e)

        End If
    End Sub
#End Region 'End OF ロード処理関連

#Region "各種イベントハンドラ"
    ''' <summary>
    ''' バインド処理
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub BindData(ByVal sender As Object, ByVal e As EventArgs)
        ' Bill is built from the order ID set in Page_Load, so Page_Load must set
        ' TargetOrderID before this runs.
        Dim currentBill As Bill = New Bill(TargetOrderID)

        ' Dates, the ID and the total use their default string form, so the format follows the
        ' server's culture settings.
        With currentBill
            OrderIDLabel.Text = .OrderID.ToString
            OrderDateLabel.Text = .OrderDate.ToString
            BillDateLabel.Text = .BillDate.ToString
            TotalPriceLabel.Text = .TotalPrice.ToString

            AddressLabel.Text = .Address

            CustomerNameLabel.Text = .CustomerName
            ContactNameLabel.Text = .ContactName
            PostLabel.Text = .Post
            PhoneLabel.Text = .Phone
            FaxLabel.Text = .Fax
        End With

        ' The order lines come from the same Bill object as the header labels, so both show
        ' one order.
        With Order_DetailGrid
            .DataSource = currentBill.OrderDetail
            .DataMember = "OrderDetails"
            .DataBind()
        End With

    End Sub

    ''' <summary>
    ''' 戻るボタン押下
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub LinkButton1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LinkButton1.Click
        ' Makes the same Controller call as the billing button on the main menu.
        Dim gate As New Controller
        gate.Billing()
    End Sub

#End Region 'End OF 各種イベントハンドラ
#End Region 'End OF メソッド定義

End Class
