Imports System.Web

''' <summary>
''' OrderManager keeps no state between calls; each method opens its own connection from the
''' application-level CONNECTION_STRING and closes it before returning.
''' </summary>
Public Class OrderManager
	''' <summary>
	''' Returns a single "Orders" table that pairs each order with its customer name and employee
	''' name. The inner joins leave out any order that has no matching employee or customer row.
	''' </summary>
	Function GetOrderList() As DataSet
		
		Dim conn As New SqlClient.SqlConnection(HttpContext.Current.Application("CONNECTION_STRING"))
		Dim comm As New SqlClient.SqlCommand("SELECT OrderID, CustomerName, Name, OrderDate, ShipDate, BillDate FROM Employees INNER JOIN Orders ON Employees.EmployeeID = Orders.EmployeeID INNER JOIN Customers ON Orders.CustomerID = Customers.CustomerID", conn)
		Dim da As New SqlClient.SqlDataAdapter(comm)
		Dim ds As New DataSet

		conn.Open()
		Try
			da.Fill(ds, "Orders")
		Finally
			conn.Close()
		End Try

		Return ds

	End Function


    	''' <summary>
    	''' Sets the ship date to the database server's current time. Because of the IS NULL test, a
    	''' repeat call for an already shipped order changes no rows, so the first ship date stays.
    	''' An unknown OrderID also changes nothing.
    	''' </summary>
    	Sub Ship(ByVal OrderID As Guid)
    		
    		Dim conn As New SqlClient.SqlConnection(HttpContext.Current.Application("CONNECTION_STRING"))
    		Dim comm As New SqlClient.SqlCommand("UPDATE Orders SET ShipDate = GETDATE() WHERE (ShipDate IS NULL) and (OrderID = @orderID)", conn)
    		comm.Parameters.Add("@orderID", OrderID)

    		conn.Open()
    		Try
    			comm.ExecuteNonQuery()
    		Finally
    			conn.Close()
    		End Try

    	End Sub 

    	''' <summary>
    	''' Works like Ship but sets BillDate, so billing and shipping are independent. Each date
    	''' can be set at most once.
    	''' </summary>
    	Sub Bill(ByVal OrderID As Guid)

    		Dim conn As New SqlClient.SqlConnection(HttpContext.Current.Application("CONNECTION_STRING"))
    		Dim comm As New SqlClient.SqlCommand("UPDATE Orders SET BillDate = GETDATE() WHERE (BillDate IS NULL) and (OrderID = @orderID)", conn)
    		comm.Parameters.Add("@orderID", OrderID)

    		conn.Open()
    		Try
    			comm.ExecuteNonQuery()
    		Finally
    			conn.Close()
    		End Try

    	End Sub 

    	''' <summary>
    	''' Inserts the new order rows and their detail lines from the typed dataset in one
    	''' transaction. Only rows in the Added state are sent, so modified or deleted rows in
    	''' Orders_ are ignored. The command builders generate the INSERT statements from the SELECT
    	''' column lists, so only those columns are written.
    	''' </summary>
    	Sub OrderConfirm(ByVal Orders_ As Orders)

    		Dim conn As New SqlClient.SqlConnection(HttpContext.Current.Application("CONNECTION_STRING"))

			Dim OrdersComm As New SqlClient.SqlCommand("SELECT OrderID, CustomerID, EmployeeID, OrderDate FROM Orders", conn)
			Dim OrdersDataAdapter As New SqlClient.SqlDataAdapter(OrdersComm)
			Dim OrdersBuilder As New SqlClient.SqlCommandBuilder(OrdersDataAdapter)

			Dim OrderDetailComm As New SqlClient.SqlCommand("SELECT OrderID, ProductID, Quantity, Price FROM [Order Details]", conn)
			Dim OrderDetailDataAdapter As New SqlClient.SqlDataAdapter(OrderDetailComm)
			Dim OrderDetailBuilder = New SqlClient.SqlCommandBuilder(OrderDetailDataAdapter)

			' The [Order Details] table name contains a space, so the generated statements must
			' bracket identifiers.
			OrderDetailBuilder.QuotePrefix = "["
			OrderDetailBuilder.QuoteSuffix = "]"

			' The rows are accepted only once both updates are committed, so after a failure a
			' repeat call sends the headers again as well.
			OrdersDataAdapter.AcceptChangesDuringUpdate = False
			OrderDetailDataAdapter.AcceptChangesDuringUpdate = False

			conn.Open()
			Dim OrderTransaction = conn.BeginTransaction()
			OrdersComm.Transaction = OrderTransaction
			OrderDetailComm.Transaction = OrderTransaction

			' Order headers are inserted before their detail lines, so each detail row's OrderID
			' refers to an order that already exists. If either update fails, Close rolls the
			' transaction back, so no header stays without its lines. After the commit the rows
			' are accepted, so they are no longer Added and a repeat call will not insert them
			' again.
			Try
				OrdersDataAdapter.Update(Orders_.Orders.Select(Nothing, Nothing, DataViewRowState.Added))
				OrderDetailDataAdapter.Update(Orders_.Order_Details.Select(Nothing, Nothing, DataViewRowState.Added))
				OrderTransaction.Commit()
				Orders_.AcceptChanges()
			Finally
				conn.Close()
			End Try

    	End Sub 

End Class

''' <summary>
''' Caches the employee list in a Shared field. It is loaded once per application domain, so later
''' changes to the table are not seen while the application runs.
''' </summary>
Public Class Employees

	Private Shared EmployeesSet As DataSet

	Shared Function GetEmployees() As DataSet
		' Only calls made before a fill has succeeded query the database. The field is set only
		' after the fill, so later calls return the same filled DataSet instance to every caller.
		If EmployeesSet Is Nothing Then
			Dim conn As New SqlClient.SqlConnection(HttpContext.Current.Application("CONNECTION_STRING"))
			Dim comm As New SqlClient.SqlCommand("SELECT EmployeeId, Name FROM Employees", conn)
			Dim da As New SqlClient.SqlDataAdapter(comm)

			Dim ds = New DataSet()

			conn.Open()
			Try
				da.Fill(ds, "Employees")
			Finally
				conn.Close()
			End Try
			EmployeesSet = ds
		End If
		Return EmployeesSet
	End Function

End Class

''' <summary>
''' Caches the customer list in the same way as Employees: it is loaded once and then shared by all
''' callers.
''' </summary>
Public Class Customers

	Private Shared CustomersSet As DataSet

	Shared Function GetCustomers() As DataSet
		If CustomersSet Is Nothing Then
			Dim conn As New SqlClient.SqlConnection(HttpContext.Current.Application("CONNECTION_STRING"))
			Dim comm As New SqlClient.SqlCommand("SELECT CustomerId, CustomerName FROM Customers", conn)
			Dim da As New SqlClient.SqlDataAdapter(comm)

			Dim ds = New DataSet()

			conn.Open()
			Try
				da.Fill(ds, "Customers")
			Finally
				conn.Close()
			End Try
			CustomersSet = ds
		End If
		Return CustomersSet
	End Function

End Class

''' <summary>
''' Reads the invoice for one order once, in the constructor. The properties only return the stored
''' values.
''' </summary>
Public Class Bill
	Private OrderID_ As String
	Private OrderDate_ As DateTime
	Private BillDate_ As DateTime
	Private CustomerName_ As String
	Private Address_ As String
	Private Post_ As String
	Private ContactName_ As String
	Private Phone_ As String
	Private Fax_ As String
	Private OrderDetail_ As DataTable
	Private TotalPrice_ As Decimal

	''' <summary>
	''' The column order must match the detail query's column order, because the constructor's loop
	''' fills each row by index.
	''' </summary>
	Private Function CreateDataTable() As DataTable
		'creates a datatable with a structure similar to the ProductCart object 

		Dim dt = New DataTable("OrderDetails")
		dt.Columns.Add(New DataColumn("ProductID", GetType(Integer)))
		dt.Columns.Add(New DataColumn("ProductName", GetType(String)))
		dt.Columns.Add(New DataColumn("Quantity", GetType(Integer)))
		dt.Columns.Add(New DataColumn("Price", GetType(Decimal)))
		dt.Columns.Add(New DataColumn("SubTotal", GetType(Decimal)))
		Return dt
	End Function

	Sub New( ByVal OrderID As Guid)
		Dim conn As New SqlClient.SqlConnection(HttpContext.Current.Application("CONNECTION_STRING"))

		Dim commOrder = New SqlClient.SqlCommand("SELECT OrderID, OrderDate, BillDate, CustomerName, Address, Post, ContactName, Phone, Fax FROM Orders INNER JOIN Customers ON Orders.CustomerID = Customers.CustomerID WHERE OrderID = @orderID", conn)
		' The same OrderID is bound to both the header query and the detail query.
		commOrder.Parameters.Add("@orderID", OrderID)

		Dim commDetail = New SqlClient.SqlCommand("SELECT [Order Details].ProductID, ProductName, Quantity, [Order Details].Price, Quantity * [Order Details].Price AS SubTotal FROM [Order Details] INNER JOIN Products ON [Order Details].ProductID = Products.ProductID WHERE OrderID = @orderID", conn)
		commDetail.Parameters.Add("@orderID", OrderID)

		conn.Open()

		Try
			Dim dr As SqlClient.SqlDataReader

			'populate variables with invoice header 
			dr = commOrder.ExecuteReader(CommandBehavior.SingleRow)
			' If no order matches, the header fields keep their defaults: Nothing for strings and
			' DateTime.MinValue for dates.
			If dr.Read() Then
				OrderID_ = dr.GetGuid(0).ToString
				OrderDate_ = dr.GetDateTime(1)
				' GetDateTime cannot read a database null, so the order must already have a BillDate.
				BillDate_ = dr.GetDateTime(2)

				CustomerName_ = dr.GetString(3)
				Address_ = dr.GetString(4)
				Post_ = dr.GetString(5)
				ContactName_ = dr.GetString(6)
				Phone_ = dr.GetString(7)
				Fax_ = dr.GetString(8)
			End If
			' The header reader is closed before the detail reader runs, because one connection holds
			' only one open reader at a time.
			dr.Close()

			'populate Data Table with invoice detail 
			dr = commDetail.ExecuteReader
			Dim dRow As DataRow
			OrderDetail_ = CreateDataTable()
			' The query computes SubTotal as Quantity × Price. For example, 3 units at 2.50 give 7.50,
			' and that amount is added to the total.
			Do While dr.Read()
				dRow = OrderDetail_.NewRow
				dRow(0) = dr.GetInt32(0)
				dRow(1) = dr.GetString(1)
				dRow(2) = dr.GetInt32(2)
				dRow(3) = dr.GetDecimal(3)
				dRow(4) = dr.GetDecimal(4)
				' TotalPrice_ starts at zero, so an order with no detail lines totals 0.
				TotalPrice_ += dr.GetDecimal(4)
				OrderDetail_.Rows.Add(dRow)
			Loop
			dr.Close()
		Finally
			conn.Close()
		End Try
	End Sub

    ''' <summary>
    ''' Returns the order's GUID as a string.
    ''' </summary>
    Public ReadOnly Property OrderID() As String
        Get
            Return OrderID_
        End Get
    End Property

    Public ReadOnly Property OrderDate() As DateTime
        Get
            Return OrderDate_
        End Get
    End Property

    Public ReadOnly Property Address() As String
        Get
            Return Address_
        End Get
    End Property

    Public ReadOnly Property CustomerName() As String
        Get
            Return CustomerName_
        End Get
    End Property

    Public ReadOnly Property Post() As String
        Get
            Return Post_
        End Get
    End Property

	Public ReadOnly Property ContactName() As String
		Get
			Return ContactName_
		End Get
	End Property

    Public ReadOnly Property Phone() As String
        Get
            Return Phone_
        End Get
    End Property

    Public ReadOnly Property Fax() As String
        Get
            Return Fax_
        End Get
    End Property

    ''' <summary>
    ''' Returns the same DataTable instance that the constructor filled, not a copy.
    ''' </summary>
    Public ReadOnly Property OrderDetail() As DataTable
        Get
            Return OrderDetail_
        End Get
    End Property

    Public ReadOnly Property BillDate() As DateTime
        Get
            Return BillDate_
        End Get
    End Property

	Public ReadOnly Property TotalPrice() As Decimal
		Get
			Return TotalPrice_
		End Get
	End Property
End Class
