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
    Dim orderSql As String = "SELECT OrderID, OrderDate, ShipDate, CustomerName, Address, Post, ContactName, Phone, Fax " +
      "FROM Orders INNER JOIN Customers ON Orders.CustomerID = Customers.CustomerID WHERE OrderID = @orderID"
    Dim detailSql As String = "SELECT [Order Details].ProductID, ProductName, Quantity " +
      "FROM [Order Details] INNER JOIN Products ON [Order Details].ProductID = Products.ProductID WHERE OrderID = @orderID"
    Dim orderCmd As SqlCommand = New SqlCommand(orderSql, cn)
    orderCmd.Parameters.Add("@orderID", OrderID)
    Dim detailCmd As SqlCommand = New SqlCommand(detailSql, cn)
    detailCmd.Parameters.Add("@orderID", OrderID)

    ' Both commands share this connection, so the first reader is closed before the second runs,
    ' because a SqlConnection here allows only one open data reader at a time.
    cn.Open()
    Try
      ' SingleRow reads at most one row. If no order matches, Read returns False, the strings stay
      ' Nothing and both dates stay at DateTime.MinValue.
      Dim orderReader As SqlDataReader = orderCmd.ExecuteReader(CommandBehavior.SingleRow)
      If orderReader.Read() Then
        ' The order key is read as a Guid and kept only in its string form.
        OrderID_ = orderReader.GetGuid(0).ToString()
        OrderDate_ = orderReader.GetDateTime(1)
        ShipDate_ = orderReader.GetDateTime(2)
        CustomerName_ = orderReader.GetString(3)
        Address_ = orderReader.GetString(4)
        Post_ = orderReader.GetString(5)
        ContactName_ = orderReader.GetString(6)
        Phone_ = orderReader.GetString(7)
        Fax_ = orderReader.GetString(8)
      End If
      orderReader.Close()

      ' With no order lines, OrderDetail is still an empty table with its three columns, never
      ' Nothing.
      Dim detailReader As SqlDataReader = detailCmd.ExecuteReader()
      OrderDetail_ = CreateDataTable()
      Dim datarow As DataRow
      Do While detailReader.Read
        datarow = OrderDetail_.NewRow
        ' Indexes 0, 1 and 2 are ProductID, ProductName and Quantity, both in the query and in
        ' CreateDataTable.
        datarow(0) = detailReader.GetInt32(0)
        datarow(1) = detailReader.GetString(1)
        datarow(2) = detailReader.GetInt32(2)
        OrderDetail_.Rows.Add(datarow)
      Loop
      detailReader.Close()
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
