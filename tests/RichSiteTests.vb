' Drives the rich site's menu image buttons, grids and __doPostBack links through Browser, with
' each helper returning the same Browser so that steps can be chained. Every test runs against one
' database, and each placed order becomes the newest row, which later reads take by position. For
' that reason the assembly attribute turns off parallel tests, and this also covers the mobile
' tests that read this list. SelectProduct, AddLine and PlaceOrder build orders, while Lines and
' Row read grids. Stock checks compare values read before and after within one test, so they rely
' on nothing else changing that product in between.
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

' The rich site (004), served by "bash run.sh test" on a fresh database.
Public Class RichSiteTests
    Public Const Site As String = "http://127.0.0.1:8084/"

    ''' <summary>
    ''' Each call uses a new Browser, and so a new cookie jar and session; the session tests use
    ''' this to show that earlier lines are not shared.
    ''' </summary>
    Friend Shared Function Menu() As Browser
        Return New Browser().Get(Site & "Default.aspx")
    End Function

    Private Shared Function SelectProduct(b As Browser, product As String) As Browser
        ' Posting __EVENTTARGET "Product" acts as the list's own postback and refreshes the stock
        ' and price labels without adding a line.
        Return b.Post("Product", product, "__EVENTTARGET", "Product")
    End Function

    Private Shared Function AddLine(b As Browser, product As String, quantity As String) As Browser
        ' The product is selected first so the form holds that product when the quantity and
        ' AddOrderLine are posted.
        Return SelectProduct(b, product).Post("Quantity", quantity, "AddOrderLine", "x")
    End Function

    ' The product and quantity of each line in the order page's grid.
    Private Shared Function Lines(b As Browser) As String()
        ' Cell 2 holds the product and cell 4 the quantity, so product 1 with quantity 3 reads
        ' "1x3".
        Return b.Grid("OrderGrid").Skip(1).Select(Function(row) row(2) & "x" & row(4)).ToArray()
    End Function

    ' Places an order of (product, quantity) pairs and returns its number, the newest in the list.
    Friend Shared Function PlaceOrder(ParamArray lines() As String) As String
        ' lines holds product and quantity pairs and must have an even count, because lines(i + 1)
        ' is read for each pair.
        Dim b = Menu().ClickImage("OrderButton")
        For i = 0 To lines.Length - 1 Step 2
            AddLine(b, lines(i), lines(i + 1))
        Next
        b.Click("OrderConfirm")
        ' Reads cell 0 of the first data row in a fresh session's ship list, which relies on the
        ' list showing the newest order first.
        Return Menu().ClickImage("ShipButton").Grid("OrderGrid")(1)(0)
    End Function

    Private Shared Function Row(b As Browser, grid As String, key As String) As String()
        ' The key is matched in cell 0 (an order id in OrderGrid) or in cell 1 (a product id in
        ' InventoryGrid); the length check skips one-cell rows such as the pager, and First throws
        ' when no row matches.
        Return b.Grid(grid).First(Function(r) r(0) = key OrElse r.Length > 1 AndAlso r(1) = key)
    End Function

    <Fact>
    Public Sub MenuOpensEachArea()
        Assert.Contains("id=""Customer""", Menu().ClickImage("OrderButton").Page)
        Assert.Equal("出荷日", Menu().ClickImage("ShipButton").Grid("OrderGrid")(0)(4))
        Assert.Equal("請求日", Menu().ClickImage("BillButton").Grid("OrderGrid")(0)(4))
        Assert.Equal("在庫", Menu().ClickImage("StockButton").Grid("InventoryGrid")(0)(3))
    End Sub

    <Fact>
    Public Sub HeaderAndBackEndTheSessionAndShowTheMenu()
        ' Places an order so that the ship list has a row to open further down.
        PlaceOrder("4", "1")
        Dim b = AddLine(Menu().ClickImage("OrderButton"), "1", "1")
        ' The header button's full name carries a container prefix, so it is looked up by its id
        ' suffix.
        b.ClickImage(b.Name("ImageButton1"))
        Assert.Contains("id=""OrderButton""", b.Page)
        ' Only the new line shows, so the line for product 1 was dropped together with the ended
        ' session.
        Assert.Equal({"2x1"}, Lines(AddLine(b.ClickImage("OrderButton"), "2", "1")))

        b.Get(Site & "Default.aspx").ClickImage("ShipButton").Link("出荷", 0)
        b.ClickImage(b.Name("ImageButton1"))
        Assert.Contains("id=""OrderButton""", b.Page)
        Assert.Equal({"3x1"}, Lines(AddLine(b.ClickImage("OrderButton"), "3", "1")))
    End Sub

    <Fact>
    Public Sub OrderingBuildsEditsAndConfirmsAnOrder()
        Dim b = Menu().ClickImage("OrderButton")
        Assert.Equal({"山田商店", "鈴木食品", "佐藤物産"}, b.Options("Customer"))
        Assert.Equal({"田中一郎", "高橋二郎", "伊藤三郎"}, b.Options("Employee"))
        Assert.Equal(12, b.Options("Product").Length)
        SelectProduct(b, "11")
        ' Product 11 has a stock of 0, so the quantity box and the add button are rendered
        ' disabled.
        Assert.Equal("0", b.Text("InStock"))
        Assert.Contains("disabled", b.Tag("Quantity"))
        Assert.Contains("disabled", b.Tag("AddOrderLine"))
        ' Both stocks are read before ordering, and product 1 is selected last, so the price label
        ' shows its price.
        Dim stock2 = CInt(SelectProduct(b, "2").Text("InStock"))
        Dim stock1 = CInt(SelectProduct(b, "1").Text("InStock"))
        Assert.Equal("1200.0000", b.Text("Price"))

        AddLine(b, "1", "3")
        AddLine(b, "2", "2")
        Assert.Equal({"1x3", "2x2"}, Lines(b))
        b.Link("編集", 0)
        b.Link("更新", 0, b.Name("QuantityBox"), "5")
        b.Link("編集", 1)
        b.Link("取消", 0, b.Name("QuantityBox"), "9")
        Assert.Equal({"1x5", "2x2"}, Lines(b))
        Assert.DoesNotContain("disabled", b.Tag("OrderConfirm"))

        b.Click("OrderConfirm")
        Assert.Empty(Lines(b))
        ' Confirming takes the line quantities from stock, so a stock of 20 for product 1 would
        ' become 15.
        Assert.Equal(stock1 - 5, CInt(b.Text("InStock")))
        Assert.Equal(stock2 - 2, CInt(SelectProduct(b, "2").Text("InStock")))
    End Sub

    <Fact>
    Public Sub AnEmptyOrTooLargeQuantityAddsNoLine()
        Dim b = Menu().ClickImage("OrderButton")
        Dim stock12 = CInt(SelectProduct(b, "12").Text("InStock"))
        b.Post("Quantity", "", "AddOrderLine", "x")
        Assert.Empty(Lines(b))
        b.Post("Quantity", CStr(stock12 + 1), "AddOrderLine", "x")
        Assert.Empty(Lines(b))
    End Sub

    <Fact>
    Public Sub AnEditedLineIsLimitedByTheStockOfItsOwnProduct()
        Dim b = Menu().ClickImage("OrderButton")
        Dim stock6 = CInt(SelectProduct(b, "6").Text("InStock"))
        AddLine(b, "6", "1")
        Dim stock12 = CInt(SelectProduct(b, "12").Text("InStock"))
        b.Link("編集", 0)
        ' The new value exceeds product 12's stock yet is accepted, which holds only while stock12
        ' + 1 does not exceed stock6.
        b.Link("更新", 0, b.Name("QuantityBox"), CStr(stock12 + 1))
        Assert.Equal({"6x" & (stock12 + 1)}, Lines(b))
        b.Link("編集", 0)
        b.Link("更新", 0, b.Name("QuantityBox"), CStr(stock6 + 1))
        ' stock6 + 1 is rejected, and after 取消 the line keeps the earlier value.
        Assert.Equal({"6x" & (stock12 + 1)}, Lines(b.Link("取消", 0)))
    End Sub

    <Fact>
    Public Sub AddingAProductTwiceShowsTheMessageAndKeepsTheLines()
        Dim b = Menu().ClickImage("OrderButton")
        AddLine(b, "3", "1")
        AddLine(b, "4", "2")
        ' Adding product 3 again is refused with a message, and the existing quantity of 1 is
        ' kept.
        AddLine(b, "3", "5")
        Assert.Equal("商品が重複しています。編集機能を使ってください。", b.Text("ErrorMsg"))
        Assert.Equal({"3x1", "4x2"}, Lines(b))
    End Sub

    <Fact>
    Public Sub DeletingTheLastLineDropsTheOrder()
        Dim b = Menu().ClickImage("OrderButton")
        AddLine(b, "5", "1")
        AddLine(b, "6", "1")
        b.Link("削除", 0)
        Assert.Equal({"6x1"}, Lines(b))
        Assert.DoesNotContain("disabled", b.Tag("OrderConfirm"))
        b.Link("削除", 0)
        Assert.Empty(Lines(b))
        ' With no lines left, OrderConfirm is disabled again.
        Assert.Contains("disabled", b.Tag("OrderConfirm"))
    End Sub

    <Fact>
    Public Sub ShippingSetsTheDateAndShowsTheSlip()
        Dim id = PlaceOrder("1", "2", "9", "3")
        Dim b = Menu().ClickImage("ShipButton")
        Assert.Equal({id, "山田商店", "田中一郎"}, b.Grid("OrderGrid")(1).Take(3))
        ' Cell 4 shows the 出荷 link text until the order is shipped, and then shows the date.
        Assert.Equal("出荷", b.Grid("OrderGrid")(1)(4))

        b.Link("出荷", 0)
        Assert.Equal(id, b.Text("OrderIDLabel"))
        Assert.Equal({"山田商店", "東京都千代田区丸の内1-1-1", "100-0005", "山田太郎", "03-1111-1111", "03-1111-1112"},
                     {b.Text("CustomerNameLabel"), b.Text("AddressLabel"), b.Text("PostLabel"), b.Text("ContactNameLabel"), b.Text("PhoneLabel"), b.Text("FaxLabel")})
        Assert.Equal({"1", "コーヒー豆", "2"}, b.Grid("Order_DetailGrid")(1))
        Assert.Equal({"9", "チョコレート", "3"}, b.Grid("Order_DetailGrid")(2))
        Dim shipDate = b.Text("ShipDateLabel")
        Assert.Matches("\d", shipDate)

        b.Link("一覧へ戻る", 0)
        Assert.Equal(shipDate, Row(b, "OrderGrid", id)(4))
    End Sub

    <Fact>
    Public Sub TheOrderListIsNewestFirstOverPages()
        ' Eleven orders are placed one page more than the ten rows a page shows, so the oldest of
        ' them, ids(0), leads page 2.
        Dim ids = Enumerable.Range(0, 11).Select(Function(i) PlaceOrder("6", "1")).ToList()
        Dim b = Menu().ClickImage("ShipButton")
        Dim rows = b.Grid("OrderGrid")
        Assert.Equal(Enumerable.Reverse(ids).Take(10), rows.Skip(1).Take(10).Select(Function(r) r(0)))
        ' The last row is the pager, whose text begins with the page links.
        Assert.StartsWith("< 1 ページ>", rows.Last()(0))
        b.Link("2", 0)
        Assert.Equal(ids(0), b.Grid("OrderGrid")(1)(0))
    End Sub

    ' Sets the newest order's date from the list, then posts that stale list again, as the
    ' browser's back button allows: the view and the list keep the first date.
    Private Shared Sub AssertKeepsFirstDate(id As String, menuButton As String, command As String, dateLabel As String)
        Dim b = Menu().ClickImage(menuButton)
        ' Keeps the list's HTML, including its view state, so that it can be posted again.
        Dim list = b.Page
        Dim first = b.Link(command, 0).Text(dateLabel)
        ' Waits over a second, so a second stamp would show a different time text.
        Threading.Thread.Sleep(1100)
        ' Restoring Page makes the next Link post the stale list again.
        b.Page = list
        Assert.Equal(first, b.Link(command, 0).Text(dateLabel))
        Assert.Equal(first, Row(b.Link("一覧へ戻る", 0), "OrderGrid", id)(4))
    End Sub

    <Fact>
    Public Sub AShippedOrderKeepsItsFirstShipDate()
        Dim id = PlaceOrder("7", "1")
        ' Bills the new order, the newest in the bill list, before the ship date is checked.
        Menu().ClickImage("BillButton").Link("請求", 0)
        AssertKeepsFirstDate(id, "ShipButton", "出荷", "ShipDateLabel")
    End Sub

    <Fact>
    Public Sub BillingSetsTheDateAndShowsTheInvoice()
        Dim id = PlaceOrder("2", "2", "9", "3")
        Menu().ClickImage("ShipButton").Link("出荷", 0)
        Dim b = Menu().ClickImage("BillButton")
        ' Cells 0 and 4 are the order id and the 請求 link text shown before billing.
        Assert.Equal({id, "請求"}, b.Grid("OrderGrid")(1).Where(Function(c, i) i = 0 OrElse i = 4))

        b.Link("請求", 0)
        Assert.Equal(id, b.Text("OrderIDLabel"))
        Assert.Equal({"2", "紅茶葉", "2", "800.0000", "1600.0000"}, b.Grid("Order_DetailGrid")(1))
        Assert.Equal({"9", "チョコレート", "3", "350.5000", "1051.5000"}, b.Grid("Order_DetailGrid")(2))
        ' Each amount is quantity times price: 2 × 800 = 1600 and 3 × 350.5 = 1051.5, for a total
        ' of 2651.5.
        Assert.Equal("2651.5000", b.Text("TotalPriceLabel"))
        Dim billDate = b.Text("BillDateLabel")

        b.Link("一覧へ戻る", 0)
        Assert.Equal(billDate, Row(b, "OrderGrid", id)(4))
    End Sub

    <Fact>
    Public Sub ABilledOrderKeepsItsFirstBillDate()
        AssertKeepsFirstDate(PlaceOrder("8", "1"), "BillButton", "請求", "BillDateLabel")
    End Sub

    <Fact>
    Public Sub StockUpdateStoresTheNewStock()
        Dim b = Menu().ClickImage("StockButton")
        Assert.Equal(Enumerable.Range(1, 10).Select(Function(i) CStr(i)), b.Grid("InventoryGrid").Skip(1).Take(10).Select(Function(r) r(1)))
        ' Index 4 is the fifth row, product 5, as the ids 1 to 10 checked above show.
        b.Link("編集", 4)
        Assert.Contains("QuantityOnGrid", b.Page)
        b.Link("更新", 0, b.Name("QuantityOnGrid"), "33")
        Assert.Equal("33", Row(b, "InventoryGrid", "5")(3))
        b.Link("編集", 4)
        b.Link("取消", 0, b.Name("QuantityOnGrid"), "99")
        Assert.Equal("33", Row(b, "InventoryGrid", "5")(3))
        ' The order page reads the same stock, so the stored 33 shows there too.
        Assert.Equal("33", SelectProduct(Menu().ClickImage("OrderButton"), "5").Text("InStock"))

        ' The link text is matched as it appears in the HTML, so the next-page link is written
        ' "&gt;".
        b.Link("&gt;", 0)
        Assert.Equal({"11", "12"}, b.Grid("InventoryGrid").Skip(1).Take(2).Select(Function(r) r(1)))
    End Sub

    <Fact>
    Public Sub StockUpdateChangesOnlyTheEditedProduct()
        Dim b = Menu().ClickImage("StockButton")
        Dim before = b.Grid("InventoryGrid").Skip(1).Take(10).ToList()
        b.Link("編集", 2)
        b.Link("更新", 0, b.Name("QuantityOnGrid"), "7")
        Dim after = b.Grid("InventoryGrid").Skip(1).Take(10).ToList()
        For i = 0 To 9
            ' Only the third row, index 2, takes the new value of 7; every other row keeps its
            ' earlier stock.
            Assert.Equal(If(i = 2, "7", before(i)(3)), after(i)(3))
        Next
    End Sub
End Class
