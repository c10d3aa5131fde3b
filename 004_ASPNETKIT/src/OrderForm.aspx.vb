Imports System.Web.UI
Imports System.Web.UI.WebControls

''' <summary>
''' Keeps one order in progress in Session("Orders"): AddOrderLine_Click creates or extends it, the
''' grid's Edit, Update, Cancel and Delete handlers change its detail rows, BindGrid redraws it
''' after every change, and OrderConfirm_Click hands it to Controller.OrderIE.
''' </summary>
Public Class OrderForm
    Inherits System.Web.UI.Page

#Region " Web フォーム デザイナによって生成されたコード "

    '注意: 次のプレースホルダの宣言は、Web フォーム デザイナで
    '      必要です。
    '      コード エディタを使って変更しないでください。
    Protected WithEvents AddOrderLine As System.Web.UI.WebControls.Button
    Protected WithEvents Quantity As System.Web.UI.WebControls.TextBox
    Protected WithEvents Customer As System.Web.UI.WebControls.DropDownList
    Protected WithEvents Employee As System.Web.UI.WebControls.DropDownList
    Protected WithEvents Price As System.Web.UI.WebControls.Label
    Protected WithEvents Product As System.Web.UI.WebControls.DropDownList
    Protected WithEvents OrderGrid As System.Web.UI.WebControls.DataGrid
    Protected WithEvents InStock As System.Web.UI.WebControls.Label
    Protected WithEvents RequiredFieldValidator1 As System.Web.UI.WebControls.RequiredFieldValidator
    Protected WithEvents OrderConfirm As System.Web.UI.WebControls.Button
    Protected WithEvents ErrorMsg As System.Web.UI.WebControls.Label
    Protected WithEvents RangeValidator1 As System.Web.UI.WebControls.RangeValidator

    'メモ: 次のプロシージャは Web フォーム デザイナで必要です。
    '      コード エディタを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        '          CODEGEN: Web フォーム デザイナで必要なメソッド呼び出しです。
        InitializeComponent()
    End Sub

#End Region

    ''' <summary>
    ''' Page_Load runs before the click and command handlers on a postback, so clearing ErrorMsg
    ''' here means a message set by AddOrderLine_Click shows only in that one response.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Quantity.Attributes.Add("Style", "text-align:right;")

        If Not IsPostBack Then
            ' Populate the DropDownList Controls with Customer,Employee and Product Data
            BindData(sender, e)
        End If
        Me.ErrorMsg.Text = ""

    End Sub

    ''' <summary>
    ''' The sender and e arguments are passed through only so that Product_SelectedIndexChanged can
    ''' be called at the end.
    ''' </summary>
    Private Sub BindData(ByVal sender As Object, ByVal e As EventArgs)

        Me.Product.DataSource = CType(Session("Products"), DataSet)
        Me.Product.DataMember = "Products"
        Me.Product.DataTextField = "ProductName"
        Me.Product.DataValueField = "ProductId"

        Me.Customer.DataSource = CType(Session("Customers"), DataSet)
        Me.Customer.DataMember = "Customers"
        Me.Customer.DataTextField = "CustomerName"
        Me.Customer.DataValueField = "CustomerId"

        Me.Employee.DataSource = CType(Session("Employees"), DataSet)
        Me.Employee.DataMember = "Employees"
        Me.Employee.DataTextField = "Name"
        Me.Employee.DataValueField = "EmployeeId"

        ' Page-level DataBind binds every control on the page, so the three lists hold their items
        ' before Product_SelectedIndexChanged reads Product.SelectedItem.
        DataBind()

        ' Make sure that the current Selected Product is Display
        Product_SelectedIndexChanged(sender, e)

    End Sub

    ''' <summary>
    ''' While a row is in edit mode, adding lines and RequiredFieldValidator1 are switched off;
    ''' Update, Cancel and Delete each switch them back on.
    ''' </summary>
    Protected Sub Edit(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs)

        ' Put the selected DataGridItem into Edit mode
        OrderGrid.EditItemIndex = e.Item.ItemIndex

        ' Explicitely de-select the Selected DataGridItem
        OrderGrid.SelectedIndex = -1

        ' Rebind the Data to the Order DataGrid
        BindGrid()

        ' Disable Control to prevent conflicting state
        Me.AddOrderLine.Enabled = False
        Me.RequiredFieldValidator1.Enabled = False

    End Sub


    ''' <summary>
    ''' Finds the detail row through the grid's DataKeys entry, which BindGrid sets to ProductId,
    ''' and writes the text of the second control in cell 4 into its Quantity column. For a key of
    ''' 11 the filter is ProductId=11. Edit mode ends and the controls come back only when exactly
    ''' one row matches.
    ''' </summary>
    Protected Sub Update(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs)
        ' With no order in Session there are no detail rows to change, and a quantity that fails
        ' the RangeValidator beside it in cell 4 changes nothing.
        If Session("Orders") Is Nothing OrElse Not CType(e.Item.Cells(4).Controls(2), RangeValidator).IsValid Then
            Return
        End If

        ' Access the current Quantity Value
        Dim QuantityValue As WebControls.TextBox = CType(e.Item.Cells(4).Controls(1), TextBox)

        ' Create and populate and array of Current Orders
        Dim CurrentOrders As Orders = CType(Session("Orders"), Orders)

        ' Create an array of DataRows and seed it with the Row Object that matches
        ' the currently selected ProductId
        Dim details_rows As DataRow() = _
         CurrentOrders.Order_Details.Select("ProductId=" & _
         OrderGrid.DataKeys(e.Item.ItemIndex).ToString())

        ' If one Detail row is found
        If details_rows.Length = 1 Then
            ' Begin the Edit(Update) of the DataRow
            details_rows(0).BeginEdit()

            ' Set the Quantity column to the current value
            details_rows(0)("Quantity") = QuantityValue.Text

            ' End the edit
            details_rows(0).EndEdit()

            ' De-select the EditItem
            OrderGrid.EditItemIndex = -1

            ' Rebind the data to reflect the changes
            BindGrid()

            ' Reset the controls state
            Me.AddOrderLine.Enabled = True
            Me.RequiredFieldValidator1.Enabled = True
        End If

    End Sub

    Protected Sub Cancel(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs)

        ' De-select the EditItem
        OrderGrid.EditItemIndex = -1

        ' Rebind the data to reflect the changes
        BindGrid()

        ' Reset the controls state
        Me.AddOrderLine.Enabled = True
        Me.RequiredFieldValidator1.Enabled = True

    End Sub

    ''' <summary>
    ''' Uses the same ProductId lookup as Update and deletes the single matching detail row. A row
    ''' added in this session and never accepted is removed from the table outright by
    ''' DataRow.Delete, which is what lets the row count below reach zero.
    ''' </summary>
    Protected Sub Delete(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs)

        If Session("Orders") Is Nothing Then
            Return
        End If

        ' Create and populate and array of Current Orders
        Dim CurrentOrders As Orders = CType(Session("Orders"), Orders)

        ' Create an array of DataRows and seed it with the Row Object that matches
        ' the currently selected ProductId
        Dim details_rows As DataRow() = _
         CurrentOrders.Order_Details.Select("ProductId=" & _
         OrderGrid.DataKeys(e.Item.ItemIndex).ToString())

        ' If one Detail row is found
        If details_rows.Length = 1 Then
            ' Mark the row for deletion
            details_rows(0).Delete()

            ' If there is only one row of data left in the Orders_Details table
            ' all the orders will be deleted as per the Customer business rules
            ' Remove the Order from the Session
            If CurrentOrders.Order_Details.Rows.Count = 0 Then
                ' Once the last line is gone, the whole order is dropped. The next
                ' AddOrderLine_Click then starts a new order with a new Guid and the currently
                ' selected customer and employee, and BindGrid disables OrderConfirm.
                Session.Remove("Orders")
            End If

            ' De-select the EditItem
            OrderGrid.EditItemIndex = -1

            ' Rebind the data to reflect the changes
            BindGrid()

            ' Reset the controls state
            Me.AddOrderLine.Enabled = True
            Me.RequiredFieldValidator1.Enabled = True
        End If

    End Sub

    ''' <summary>
    ''' Serves as the shared redraw for every handler that changes the order. The grid shows the
    ''' Order Details table, and DataKeyField puts each line's ProductId into DataKeys for Update
    ''' and Delete.
    ''' </summary>
    Private Sub BindGrid()

        OrderGrid.DataSource = CType(Session("Orders"), Orders)
        OrderGrid.DataMember = "Order Details"
        OrderGrid.DataKeyField = "ProductId"
        OrderGrid.DataBind()
        ' OrderConfirm is enabled only while an order exists in Session.
        Me.OrderConfirm.Enabled = (Not Session("Orders") Is Nothing)
    End Sub

    ''' <summary>
    ''' Cell 4 of the item in edit mode is expected to hold the quantity TextBox and then a
    ''' RangeValidator. This is the same cell that Update reads the new quantity from.
    ''' </summary>
    Private Sub OrderGrid_ItemCreated(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles OrderGrid.ItemCreated

        ' For the purposes of this sample we'll only be formatting rows in the header and body of the
        ' DataGrid. It's just not practical to do anything with a Footer if there is no Summary information
        ' to be Displayed.
        If e.Item.ItemType = WebControls.ListItemType.EditItem Then
            ' Need to find validator control dynamically created at runtime.
            ' Retrieve a collection of objects in the Controls[] object collection
            ' which belong to the QuantityColumn table cell
            Dim QuantityColCell As WebControls.TableCell = e.Item.Cells(4)
            Dim ctrl As WebControls.WebControl

            ' Create an enumerator obect that will iterate through all the Controls
            ' in the Cell
            Dim te As System.Collections.IEnumerator = QuantityColCell.Controls.GetEnumerator()
            ' After the loop, obj holds the RangeValidator, because the loop exits as soon as it
            ' meets one.
            Dim obj As System.Object

            ' Move to the first control in the collection
            While te.MoveNext
                ' Assign the control to the obj variable
                obj = te.Current
                ' If the control is an instance of the RangeValidator
                If TypeOf obj Is WebControls.RangeValidator Then
                    ' Exit the loop
                    Exit While
                End If
                ' Perform the style mods it its a TextBox
                If TypeOf obj Is WebControls.TextBox Then
                    ' Align numeric entries to the right of the box
                    ctrl = CType(obj, WebControls.WebControl)
                    ctrl.Attributes.Add("Style", "text-align:right;")
                End If
            End While


            ' Configure the Range Validator for the Quantity Column
            ' to Validate only the right number of items are ordered, from the stock of the
            ' edited line's own product
            Dim ProductsData As DataSet = CType(Session("Products"), DataSet)
            CType(obj, WebControls.RangeValidator).MaximumValue = _
                ProductsData.Tables("Products").Select("ProductId = " & OrderGrid.DataKeys(e.Item.ItemIndex).ToString())(0)("Stock")

        End If

    End Sub

    ''' <summary>
    ''' Fills Price and InStock from the Products row whose ProductId equals the selected value.
    ''' This runs both on a selection change and from BindData on first load. The filter quotes the
    ''' value, so a selected value of 7 gives ProductId = '7', and dv(0) is the first matching row.
    ''' </summary>
    Private Sub Product_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Product.SelectedIndexChanged
        'If both InStock is 0 disable the Quantity TexBox and AddOrderLine CommandButton
        Dim ProductsData As DataSet = CType(Session("Products"), DataSet)
        ' DefaultView belongs to the table kept in Session, so the RowFilter set below stays on it
        ' between requests and is replaced on each call.
        Dim dv As DataView = ProductsData.Tables("Products").DefaultView

        dv.RowFilter = "ProductId = '" & Product.SelectedItem.Value & "'"
        Price.Text = dv(0).Row("Price").ToString()
        InStock.Text = dv(0).Row("Stock").ToString()

        ' Stock is compared as text, so only a Stock value that prints exactly as 0 disables
        ' entry.
        If InStock.Text = "0" Then
            Quantity.Enabled = False
            AddOrderLine.Enabled = False

        Else
            ' When stock is on hand, the range validator's maximum becomes that stock; for
            ' example, Stock 25 caps Quantity at 25.
            Quantity.Enabled = True
            AddOrderLine.Enabled = True


            'Set Range Validator Max to InStock value (ensure no over order for same product)
            Me.RangeValidator1.MaximumValue = dv(0).Row("Stock")
        End If
    End Sub

    ''' <summary>
    ''' The first line of an order creates the header row from a new Guid, the selected customer and
    ''' employee and the current time, with the last two fields left as Nothing. Later lines reuse
    ''' that header, so changing Customer or Employee after the first line does not change the
    ''' order.
    ''' </summary>
    Private Sub AddOrderLine_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AddOrderLine.Click

        Dim MyOrders As Orders
        Dim MyOrdersRow As Orders.OrdersRow

        ' An empty, non-numeric or over-stock quantity adds no line.
        If Not IsValid Then
            Return
        End If

        If Session("Orders") Is Nothing Then

            MyOrders = New Orders()

            MyOrdersRow = MyOrders.Orders.AddOrdersRow( _
                            Guid.NewGuid(), _
                            CType(Customer.SelectedItem.Value, Integer), _
                            CType(Employee.SelectedItem.Value, Integer), _
                            Date.Now, _
                            Nothing, _
                            Nothing)
        Else

            MyOrders = CType(Session("Orders"), Orders)
            ' Rows(0) is the only header row, because a header is created only when no order is in
            ' Session.
            MyOrdersRow = MyOrders.Orders.Rows(0)
        End If

        ' A ConstraintException from Order_Details is treated as the product already being on the
        ' order and shown as a message in ErrorMsg. The order is still stored and the grid
        ' rebound, so the earlier lines stay on screen.
        Try
            ' Line is necessary for exception handling
            MyOrders.Order_Details.AddOrder_DetailsRow( _
                            MyOrdersRow, _
                            CType(Product.SelectedItem.Value, Integer), _
                            CType(Quantity.Text, Integer), _
                            CType(Price.Text, Decimal))
        Catch ex As System.Data.ConstraintException
            ' Message
            ErrorMsg.Text = "商品が重複しています。編集機能を使ってください。"
        End Try

        ' Store the MyOrders 
        Session("Orders") = MyOrders

        ' Bind the DataGrid to reflect the changes
        BindGrid()

    End Sub

    ''' <summary>
    ''' The button is enabled only after BindGrid has seen an order in Session. The whole Orders
    ''' object is passed to Controller.OrderIE, and the order stays in Session afterward.
    ''' </summary>
    Private Sub OrderConfirm_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OrderConfirm.Click
        If Not Session("Orders") Is Nothing Then

            ' Create a new instance of the Controller
            Dim orderController As New Controller

            ' Add the Orders object to the database
            orderController.OrderIE(CType(Session("Orders"), Orders))

        End If
    End Sub

End Class
