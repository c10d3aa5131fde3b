Imports System.Web
Imports System.Data
Imports System.Data.SqlClient

''' <summary>
''' The constructor reads one order and its lines in a single pass, and every property then returns
''' what was read at that moment.
''' </summary>
Public Class Ship
  Private OrderID_ As String
  Private OrderDate_ As DateTime
  Private ShipDate_ As DateTime
  Private CustomerName_ As String
  Private Address_ As String
  Private Post_ As String
  Private ContactName_ As String
  Private Phone_ As String
  Private Fax_ As String
  Private OrderDetail_ As DataTable
  Private TotalPrice_ As Decimal

  ''' <summary>
  ''' Column order here must match the positional indexes the constructor uses when it fills each
  ''' row.
  ''' </summary>
  Private Function CreateDataTable() As DataTable
    Dim dt As DataTable = New DataTable("OrderDetails")
    dt.Columns.Add(New DataColumn("ProductID", GetType(Integer)))
    dt.Columns.Add(New DataColumn("ProductName", GetType(String)))
    dt.Columns.Add(New DataColumn("Quantity", GetType(Integer)))
    Return dt
  End Function

  Public Sub New(OrderID As Guid)
    Dim cn As SqlConnection = New SqlConnection(CStr(HttpContext.Current.Application("CONNECTION_STRING")))
    ' Joining Customers brings the customer's address and contact details in with the order
    ' header, so one query fills every header field.
    Dim sql1 As String = "SELECT OrderID, OrderDate, ShipDate, CustomerName, Address, Post, ContactName, Phone, Fax " +
      "FROM Orders INNER JOIN Customers ON Orders.CustomerID = Customers.CustomerID WHERE OrderID = @orderID"
    Dim sql2 As String = "SELECT [Order Details].ProductID, ProductName, Quantity " +
      "FROM [Order Details] INNER JOIN Products ON [Order Details].ProductID = Products.ProductID WHERE OrderID = @orderID"
    Dim cmd1 As SqlCommand = New SqlCommand(sql1, cn)
    cmd1.Parameters.Add("@orderID", OrderID)
    Dim cmd2 As SqlCommand = New SqlCommand(sql2, cn)
    cmd2.Parameters.Add("@orderID", OrderID)

    ' Both commands share this connection, so the first reader is closed before the second runs,
    ' because a SqlConnection here allows only one open data reader at a time.
    cn.Open()
    Try
      ' SingleRow reads at most one row. If no order matches, Read returns False, the strings stay
      ' Nothing and both dates stay at DateTime.MinValue.
      Dim dr1 As SqlDataReader = cmd1.ExecuteReader(CommandBehavior.SingleRow)
      If dr1.Read() Then
        ' The order key is read as a Guid and kept only in its string form.
        OrderID_ = dr1.GetGuid(0).ToString()
        OrderDate_ = dr1.GetDateTime(1)
        ShipDate_ = dr1.GetDateTime(2)
        CustomerName_ = dr1.GetString(3)
        Address_ = dr1.GetString(4)
        Post_ = dr1.GetString(5)
        ContactName_ = dr1.GetString(6)
        Phone_ = dr1.GetString(7)
        Fax_ = dr1.GetString(8)
      End If
      dr1.Close()

      ' With no order lines, OrderDetail is still an empty table with its three columns, never
      ' Nothing.
      Dim dr2 As SqlDataReader = cmd2.ExecuteReader()
      OrderDetail_ = CreateDataTable()
      Dim datarow As DataRow
      Do While dr2.Read
        datarow = OrderDetail_.NewRow
        ' Indexes 0, 1 and 2 are ProductID, ProductName and Quantity, both in the query and in
        ' CreateDataTable.
        datarow(0) = dr2.GetInt32(0)
        datarow(1) = dr2.GetString(1)
        datarow(2) = dr2.GetInt32(2)
        OrderDetail_.Rows.Add(datarow)
      Loop
      dr2.Close()
    Finally
      cn.Close()
    End Try
  End Sub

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
  ''' This returns the table the object holds, not a copy, so a caller's changes show in later
  ''' reads.
  ''' </summary>
  Public ReadOnly Property OrderDetail() As DataTable
    Get
      Return OrderDetail_
    End Get
  End Property

  Public ReadOnly Property ShipDate() As DateTime
    Get
      Return ShipDate_
    End Get
  End Property

  Public ReadOnly Property TotalPrice() As Decimal
    Get
      Return TotalPrice_
    End Get
  End Property

End Class
