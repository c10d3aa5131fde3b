Imports System.Web
Imports System.Data
Imports System.Data.SqlClient

''' <summary>
''' Each method opens its own connection from the connection string held in ASP.NET application
''' state, so it must run inside a web request where HttpContext.Current is set.
''' </summary>
Public Class StockManager

  Public Function GetProducts() As DataSet
    Dim cn As SqlConnection = New SqlConnection(CStr(HttpContext.Current.Application("CONNECTION_STRING")))
    Dim cmd As SqlCommand = New SqlCommand("SELECT ProductId, ProductName, Price, Stock FROM Products", cn)
    Dim da As SqlDataAdapter = New SqlDataAdapter(cmd)
    Dim ds As DataSet = New DataSet()

    cn.Open()
    ' The rows go into a DataSet table named "Products", and callers must look the table up by
    ' that name.
    da.Fill(ds, "Products")
    cn.Close()

    Return ds
  End Function

  Public Sub AddStock(ProductID As Integer, Count As Integer)
    Dim cn As SqlConnection = New SqlConnection(CStr(HttpContext.Current.Application("CONNECTION_STRING")))
    ' The addition happens inside one UPDATE, so a negative Count lowers stock: with stock 10 and
    ' Count -3 the row ends at 7. If no product has the ID, no row changes and no error is raised.
    Dim cmd As SqlCommand = New SqlCommand("UPDATE Products SET Stock = Stock + @count WHERE ProductID = @productID", cn)
    cmd.Parameters.Add("@count", Count)
    cmd.Parameters.Add("@productID", ProductID)
    cn.Open()
    cmd.ExecuteNonQuery()
    cn.Close()
  End Sub

  Public Sub SetStock(ProductID As Integer, count As Integer)
    Dim cn As SqlConnection = New SqlConnection(CStr(HttpContext.Current.Application("CONNECTION_STRING")))
    ' Unlike AddStock, this overwrites the stored value whatever it was; an unknown ID changes
    ' nothing.
    Dim cmd As SqlCommand = New SqlCommand("UPDATE Products SET Stock = @count WHERE ProductID = @productID", cn)
    cmd.Parameters.Add("@count", count)
    cmd.Parameters.Add("@productID", ProductID)
    cn.Open()
    cmd.ExecuteNonQuery()
    cn.Close()
  End Sub

End Class
