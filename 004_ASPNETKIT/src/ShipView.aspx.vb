Public Class ShipView
    Inherits System.Web.UI.Page

#Region " Web フォーム デザイナで生成されたコード "

    'この呼び出しは、Web フォーム デザイナで必要です。
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: この呼び出しは ASP.NET Web フォーム デザイナで必要です。
        InitializeComponent()
    End Sub

#End Region

    Protected WithEvents OrderIDLabel As System.Web.UI.WebControls.Label
    Protected WithEvents OrderDateLabel As System.Web.UI.WebControls.Label
    Protected WithEvents AddressLabel As System.Web.UI.WebControls.Label
    Protected WithEvents CustomerNameLabel As System.Web.UI.WebControls.Label
    Protected WithEvents PostLabel As System.Web.UI.WebControls.Label
    Protected WithEvents ContactNameLabel As System.Web.UI.WebControls.Label
    Protected WithEvents DeliveryInstructionPanel As System.Web.UI.WebControls.Panel
    Protected WithEvents PhoneLabel As System.Web.UI.WebControls.Label
    Protected WithEvents FaxLabel As System.Web.UI.WebControls.Label
    Protected WithEvents ShipDateLabel As System.Web.UI.WebControls.Label
    Protected WithEvents Order_DetailGrid As System.Web.UI.WebControls.DataGrid

    Private TargetOrderID As Guid
    Protected WithEvents LinkButton1 As System.Web.UI.WebControls.LinkButton
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'ページの表示時に呼び出されます
        If Not IsPostBack Then
            ' Converting the session value to text and then to a Guid throws
            ' NullReferenceException when the session holds no OrderID, and FormatException when
            ' the text is not in Guid format. Binding runs only on the first request; postbacks
            ' keep the label and grid values from view state.
            TargetOrderID = New Guid(Session("OrderID").ToString)

            BindData(sender, e)
            ' Page.DataBind binds every control on the page recursively, so the detail grid is
            ' bound a second time from the same source.
            DataBind()
        End If
    End Sub

    Private Sub BindData(ByVal sender As Object, ByVal e As EventArgs)
        ' All header fields and the detail lines come from one Ship instance built for the order
        ' key.
        Dim currentShip As Ship = New Ship(TargetOrderID)
        With currentShip

            OrderIDLabel.Text = .OrderID.ToString
            ' ToString turns the dates into text laid out by the request thread's current culture.
            OrderDateLabel.Text = .OrderDate.ToString
            ShipDateLabel.Text = .ShipDate.ToString
            AddressLabel.Text = .Address
            CustomerNameLabel.Text = .CustomerName
            ContactNameLabel.Text = .ContactName
            PostLabel.Text = .Post
            PhoneLabel.Text = .Phone
            FaxLabel.Text = .Fax
        End With

        With Order_DetailGrid
            .DataSource = currentShip.OrderDetail
            ' The detail source must contain a table named OrderDetails, whose rows the grid
            ' shows.
            .DataMember = "OrderDetails"
            .DataBind()
        End With
    End Sub

    Private Sub BackButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Response.Redirect("ShippingForm.aspx")
    End Sub

    Private Sub LinkButton1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LinkButton1.Click
        Dim Cntrl As New Controller

        ' Nothing on this page is rebound after this call.
        Cntrl.Shipping()
    End Sub
End Class
