' Runs the mobile order wizard through Browser, whose cookie keeps one server session, so each
' Post continues the same order. A step is taken by posting a button's name together with the
' field values to change. Which form is showing is read from the first form id on the page. Start
' and ChooseProduct cover the first two steps, and Lines reads the review grid. The first test
' then opens the rich site's shipping list, which reads the same database, to find the new order
' as its newest row.
Imports Xunit

' The mobile site (001), served by "bash run.sh test" on the same database as the rich site.
Public Class MobileSiteTests
    Public Const Site As String = "http://127.0.0.1:8081/"

    ' Starts the wizard for the given customer and employee and shows Form2.
    Private Shared Function Start(customer As String, employee As String) As Browser
        ' Get opens Form1 and starts the session; the Post sends both choices with Next1Button
        ' under a placeholder value, as Browser.Click does.
        Return New Browser().Get(Site & "MobileOrderForm.aspx").Post("CustomersList", customer, "EmployeesList", employee, "Next1Button", "x")
    End Function

    Private Shared Function ChooseProduct(b As Browser, product As String) As Browser
        ' Posting a product with Next2Button leads to the quantity form, Form3, as the
        ' empty-quantity test shows.
        Return b.Post("ProductsList", product, "Next2Button", "x")
    End Function

    ' The product and quantity of each line on the review form.
    Private Shared Function Lines(b As Browser) As String()
        ' Skip(1) drops the header row, and cells 1 and 2 are joined, so product 12 with quantity
        ' 2 reads "12x2".
        Return b.Grid("OrderLines").Skip(1).Select(Function(row) row(1) & "x" & row(2)).ToArray()
    End Function

    <Fact>
    Public Sub TheWizardTakesAnOrder()
        Dim b = New Browser().Get(Site & "MobileOrderForm.aspx")
        Assert.Equal("Form1", b.ActiveForm())
        Assert.Equal({"山田商店", "鈴木食品", "佐藤物産"}, b.Options("CustomersList"))
        Assert.Equal({"田中一郎", "高橋二郎", "伊藤三郎"}, b.Options("EmployeesList"))

        b.Post("CustomersList", "3", "EmployeesList", "2", "Next1Button", "x")
        Assert.Equal("Form2", b.ActiveForm())
        Assert.Equal(12, b.Options("ProductsList").Length)
        Assert.DoesNotContain("ValidateButton", b.Page)
        Assert.DoesNotContain("OrderButton", b.Page)

        ChooseProduct(b, "12")
        Assert.Equal("コーヒーミル", b.Text("ProductName"))
        ' Strips the label and the unit around the number, so "在庫数：15 個" gives 15.
        Dim stock12 = CInt(b.Text("InStock").Replace("在庫数：", "").Replace(" 個", ""))
        b.Post("Quantity", "2", "AddOrderLineButton", "x")
        Assert.Equal("Form2", b.ActiveForm())
        Assert.Contains("ValidateButton", b.Page)
        ChooseProduct(b, "10").Post("Quantity", "1", "AddOrderLineButton", "x")

        b.Click("ValidateButton")
        Assert.Equal("OrderValidation", b.ActiveForm())
        ' Sorted because only the set of lines is checked, not the order the grid shows them in.
        Assert.Equal({"10x1", "12x2"}, Lines(b).OrderBy(Function(l) l))
        b.Click("Back2Button").Click("OrderButton")
        Assert.Equal("Form4", b.ActiveForm())

        b.Click("Back")
        Assert.Equal("Form1", b.ActiveForm())
        ' After Back, the same session starts a new wizard run, whose stock label shows the two
        ' units this order took.
        Assert.Equal("在庫数：" & (stock12 - 2) & " 個", ChooseProduct(b.Click("Next1Button"), "12").Text("InStock"))
        ' The confirmed order is the newest row, row 1, and cells 1 and 2 hold the customer and
        ' employee picked as 3 and 2.
        Dim list = RichSiteTests.Menu().ClickImage("ShipButton")
        Assert.Equal({"佐藤物産", "高橋二郎"}, list.Grid("OrderGrid")(1).Skip(1).Take(2))
        ' The first 出荷 link opens the newest order's slip, and cell 0 of each detail row is a
        ' product id.
        Assert.Equal({"10", "12"}, list.Link("出荷", 0).Grid("Order_DetailGrid").Skip(1).Select(Function(r) r(0)))
    End Sub

    <Fact>
    Public Sub AnEmptyOrTooLargeQuantityKeepsTheQuantityForm()
        Dim b = ChooseProduct(Start("1", "1"), "12")
        ' Kept as a string so the exact stock can be posted back unchanged further down.
        Dim stock12 = b.Text("InStock").Replace("在庫数：", "").Replace(" 個", "")
        b.Post("Quantity", "", "AddOrderLineButton", "x")
        Assert.Equal("Form3", b.ActiveForm())
        Assert.Contains("数量を入力してください。", b.Page)
        b.Post("Quantity", CStr(CInt(stock12) + 1), "AddOrderLineButton", "x")
        Assert.Equal("Form3", b.ActiveForm())
        Assert.Contains("数量が在庫数を超えています。", b.Page)
        ' A quantity equal to the stock is accepted and returns to Form2.
        b.Post("Quantity", stock12, "AddOrderLineButton", "x")
        Assert.Equal("Form2", b.ActiveForm())
    End Sub

    <Fact>
    Public Sub DeletingOneOfTwoLinesKeepsTheOther()
        Dim b = Start("2", "1")
        ChooseProduct(b, "6").Post("Quantity", "1", "AddOrderLineButton", "x")
        ChooseProduct(b, "7").Post("Quantity", "2", "AddOrderLineButton", "x")
        b.Click("ValidateButton")
        ' The expected remaining line is found by removing whichever line the grid shows first, so
        ' the test does not depend on the row order.
        Dim first = Lines(b)(0)
        b.Link("削除", 0)
        Assert.Equal("OrderValidation", b.ActiveForm())
        Assert.Equal({"6x1", "7x2"}.Where(Function(l) l <> first), Lines(b))
        b.Link("削除", 0)
        ' Deleting the last line goes back to Form2, and with no lines there is no ValidateButton.
        Assert.Equal("Form2", b.ActiveForm())
        Assert.DoesNotContain("ValidateButton", b.Page)
    End Sub
End Class
