Imports System.Web.UI.MobileControls

''' <summary>
''' Walks staff through Form1 to Form4 on one mobile page. The order under construction lives in
''' Session("Orders") as an Orders dataset: one header row plus detail rows. The selection lists and
''' the validators carry the choices between steps.
''' </summary>
Public Class MobileOrderForm
    Inherits System.Web.UI.MobileControls.MobilePage

#Region " Web Form Designer Generated Code "

    Protected WithEvents Quantity As System.Web.UI.MobileControls.TextBox
    Protected WithEvents OrderButton As System.Web.UI.MobileControls.Command
    Protected WithEvents OrderLines As System.Web.UI.MobileControls.ObjectList
    Protected WithEvents ValidateButton As System.Web.UI.MobileControls.Command
    Protected WithEvents Back2Button As System.Web.UI.MobileControls.Command
    Protected WithEvents OrderValidation As System.Web.UI.MobileControls.Form
    Protected WithEvents Back As System.Web.UI.MobileControls.Command
    Protected WithEvents Label3 As System.Web.UI.MobileControls.Label
    Protected WithEvents Form4 As System.Web.UI.MobileControls.Form
    Protected WithEvents ProductName As System.Web.UI.MobileControls.Label
    Protected WithEvents Next2Button As System.Web.UI.MobileControls.Command
    Protected WithEvents Form3 As System.Web.UI.MobileControls.Form
    Protected WithEvents Next1Button As System.Web.UI.MobileControls.Command
    Protected WithEvents AddOrderLineButton As System.Web.UI.MobileControls.Command
    Protected WithEvents ProductsList As System.Web.UI.MobileControls.SelectionList
    Protected WithEvents Form2 As System.Web.UI.MobileControls.Form
    Protected WithEvents InStock As System.Web.UI.MobileControls.Label
    Protected WithEvents EmployeesList As System.Web.UI.MobileControls.SelectionList
    Protected WithEvents RequiredFieldValidator1 As System.Web.UI.MobileControls.RequiredFieldValidator
    Protected WithEvents Form1 As System.Web.UI.MobileControls.Form
    Protected WithEvents CustomersList As System.Web.UI.MobileControls.SelectionList
    Protected WithEvents RangeValidator1 As System.Web.UI.MobileControls.RangeValidator

    'This call is required by the Web Form Designer.
    Private Sub InitializeComponent()

    End Sub
    Private Sub Page_Init(ByVal Sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    ''' <summary>
    ''' Binding happens only on the first request. On postbacks the lists keep their items and the
    ''' mobile page restores whichever form was active.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' When loading first fill the lists and activate the
        ' first form
        If Not IsPostBack Then
            ' Each source is a DataSet, so DataMember picks the table inside it that supplies the
            ' text and value columns.
            CustomersList.DataSource = Customers.GetCustomers
            CustomersList.DataMember = "Customers"
            CustomersList.DataTextField = "CustomerName"
            CustomersList.DataValueField = "CustomerId"

            EmployeesList.DataSource = Employees.GetEmployees
            EmployeesList.DataMember = "Employees"
            EmployeesList.DataTextField = "Name"
            EmployeesList.DataValueField = "EmployeeId"

            Dim sm As New StockManager
            ProductsList.DataSource = sm.GetProducts
            ProductsList.DataMember = "Products"
            ProductsList.DataTextField = "ProductName"
            ProductsList.DataValueField = "ProductID"

            CustomersList.DataBind()
            EmployeesList.DataBind()
            ProductsList.DataBind()

            ' Forces the wizard to start at step one on a fresh request.
            ActiveForm = Form1
        End If
    End Sub

#Region " Step one: Basic order information. "

    Private Sub Next1Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Next1Button.Click
       ' Customer and employee choices stay in their lists. They are read only when the first
       ' order line creates the order header.
       ActiveForm = Form2
    End Sub

#End Region

#Region " Step two: Building the order. "
    Private Sub Form2_Activate(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Form2.Activate
        ' We must be sure that there's an order to work on
        OrderButton.Visible = (Session("Orders") IsNot Nothing)
        ValidateButton.Visible = (Session("Orders") IsNot Nothing)
    End Sub

    ''' <summary>
    ''' Fetches the whole products DataSet again on every call and narrows its default view to one
    ''' product, returning the first matching row.
    ''' </summary>
    Private Function GetProductsRow(ProductID As String) As DataRow
        Dim sm As New StockManager
        Dim ds As DataSet, dv As DataView
        ' Obtain the ProductsDataSet and take the Products table
        ' defaultview to search new order's product
        ds = sm.GetProducts
        dv = ds.Tables("Products").DefaultView
        ' Filter the view to the selected product ID
        dv.RowFilter = "ProductId = '" & ProductID & "'"
        Return dv(0).Row
    End Function

    ''' <summary>
    ''' Prepares step three for the product chosen in ProductsList. It shows the product's name and
    ''' stock, then caps the allowed quantity before switching forms.
    ''' </summary>
    Private Sub Next2Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Next2Button.Click
        Dim dr As DataRow = GetProductsRow(ProductsList.Selection.Value)
        ProductName.Text = CType(dr("ProductName"), String)
        InStock.Text = "在庫数：" & dr("Stock").ToString & " 個"
        ' The stock value becomes the validator's upper bound. For example, with Stock 12, a
        ' quantity of 13 fails RangeValidator1 when AddOrderLineButton_Click validates.
        RangeValidator1.MaximumValue = CType(dr("Stock"), String)
        ActiveForm = Form3
    End Sub
#End Region

#Region " Step three, Selecting the product, entering the ammount. "
    ''' <summary>
    ''' Adds one line for the selected product and quantity, creating the order header first if the
    ''' session has none. It then returns to Form2 so more lines can be added.
    ''' </summary>
    Private Sub AddOrderLineButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AddOrderLineButton.Click
        Dim ds As Orders
        Dim dr As Orders.OrdersRow

        ' Validators are run explicitly so both results are known here before any row is added. If
        ' either fails, the user stays on Form3.
        RequiredFieldValidator1.Validate()
        RangeValidator1.Validate()
        If RangeValidator1.IsValid And RequiredFieldValidator1.IsValid Then

            If Session("Orders") Is Nothing Then
                ds = New Orders
                ' The header takes a new GUID, the customer and employee chosen on Form1, and the
                ' current time. The first line added fixes these for the whole order.
                dr = ds.Orders.AddOrdersRow(Guid.NewGuid(), CInt(CustomersList.Selection.Value), CInt(EmployeesList.Selection.Value), DateTime.Now(), Nothing, Nothing)
            Else
                ds = CType(Session("Orders"), Orders)
                ' Later lines always attach to the single header row created above. Changing the
                ' Form1 selections afterwards does not alter it.
                dr = ds.Orders.Rows(0)
            End If

            Try
                ' The price is looked up fresh from the products data for the line being added.
                Dim productRow As DataRow = Me.GetProductsRow(CInt(ProductsList.Selection.Value).ToString)
                ds.Order_Details.AddOrder_DetailsRow(dr, CInt(ProductsList.Selection.Value), CInt(Quantity.Text), CDec(productRow("Price")))
                ' The session is updated only when the line was accepted. A rejected duplicate
                ' leaves the stored order unchanged, and control still returns to Form2.
                Session("Orders") = ds
            Catch ex As ConstraintException
                ' We already have an order detail with the selected product
            End Try
            ActiveForm = Form2
        End If
    End Sub

    ''' <summary>
    ''' Binds the review list to the detail lines of the session order and shows the confirmation
    ''' form.
    ''' </summary>
    Private Sub Validate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ValidateButton.Click
        ' Validating order, show the OrderValidation form for final commit decision
        Dim ds As DataSet
        ds = CType(Session("Orders"), DataSet)
        OrderLines.DataSource = ds
        OrderLines.DataMember = "Order Details"
        OrderLines.DataBind()
        ActiveForm = OrderValidation
    End Sub
#End Region

#Region " Step four: Validate and order "
    Private Sub Back2Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Back2Button.Click
        ' Came back to insert new order lines
        ActiveForm = Form2
    End Sub

    ''' <summary>
    ''' Handles item commands from the review list. Only the "Delete" command is acted on, removing
    ''' the detail row whose ProductID matches the clicked item.
    ''' </summary>
    Private Sub OrderLines_ItemCommand(ByVal source As Object, ByVal e As System.Web.UI.MobileControls.ObjectListCommandEventArgs) Handles OrderLines.ItemCommand
        ' Deleting an item from the orderLines object list, remove that
        ' detail from the dataset as well
        If e.CommandName.Equals("Delete") Then
            Dim ds As Orders = CType(Session("Orders"), Orders)
            Dim dv As DataView = ds.Order_Details.DefaultView
            dv.RowFilter = "ProductID='" & e.ListItem("ProductID") & "'"
            ds.Order_Details.RemoveOrder_DetailsRow(CType(dv(0).Row, Orders.Order_DetailsRow))
            If ds.Order_Details.Rows.Count > 0 Then
                Validate_Click(source, e)
            Else
                Session.Remove("Orders")
                Back2Button_Click(source, e)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Hands the finished order to Controller.OrderMobile, then clears the whole session. The next
    ''' Form2 activation therefore starts with no order and hidden buttons.
    ''' </summary>
    Private Sub OrderButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OrderButton.Click
        ' Order accepted, open it
        Dim ctrl As New Controller
        ctrl.OrderMobile(CType(Session("Orders"), Orders))
        Session.RemoveAll()
        ActiveForm = Form4
    End Sub

    ''' <summary>
    ''' Redirecting issues a fresh, non-postback request, so Page_Load binds the lists again and
    ''' shows Form1.
    ''' </summary>
    Private Sub Back_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Back.Click
        ' Start over
        RedirectToMobilePage("MobileOrderForm.aspx")
    End Sub
#End Region

End Class
