Imports System.Web.UI
Imports System.Web.UI.WebControls

''' <summary>
''' Lists orders from the DataSet stored in Session("Orders"), newest first and across pages, and
''' sends a clicked order's Ship command to Controller.Ship.
''' </summary>
Public Class ShippingForm
    Inherits System.Web.UI.Page

#Region " Web フォーム デザイナによって生成されたコード "

    '注意: 次のプレースホルダの宣言は、Web フォーム デザイナで
    '      必要です。
    '      コード エディタを使って変更しないでください。
    Protected WithEvents OrderGrid As System.Web.UI.WebControls.DataGrid

    'メモ: 次のプロシージャは Web フォーム デザイナで必要です。
    '      コード エディタを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        '          CODEGEN: Web フォーム デザイナで必要なメソッド呼び出しです。
        InitializeComponent()
    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' The grid is bound only on the first request; page changes rebind it through
        ' OrderGrid_PageIndexChanged.
        If Not IsPostBack Then
            BindGrid()
            DataBind()
        End If

    End Sub

    ''' <summary>
    ''' Builds a new view over the first table of that DataSet, sorted by OrderDate descending so
    ''' the newest order is on page one. DataKeyField puts each row's OrderID into DataKeys for
    ''' Ship.
    ''' </summary>
    Private Sub BindGrid()

        Dim ds As DataSet = CType(Session("Orders"), DataSet)
        Dim dv As DataView = New DataView(ds.Tables(0))

        dv.Sort = "OrderDate DESC"

        OrderGrid.DataSource = dv
        OrderGrid.DataMember = "Orders"
        OrderGrid.DataKeyField = "OrderID"
        OrderGrid.PagerStyle.HorizontalAlign = WebControls.HorizontalAlign.Right

        ' Bind the data to the grid
        OrderGrid.DataBind()

    End Sub
    Private Sub OrderGrid_PageIndexChanged(ByVal source As Object, ByVal e As DataGridPageChangedEventArgs) Handles OrderGrid.PageIndexChanged

        ' Set the CurrentPageIndex to the page the user clicked.
        OrderGrid.CurrentPageIndex = e.NewPageIndex

        ' Rebind the data.
        BindGrid()
    End Sub

    Protected Sub ItemCreated(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles OrderGrid.ItemCreated
        Dim pagerRow As WebControls.TableCell
        Dim index As Integer
        Dim lbl As WebControls.Label

        ' Determine the row being bound.
        Select Case e.Item.ItemType
            ' The numeric pager alternates page entries with separator literals, so stepping by 2
            ' visits only the page entries. The current page is rendered as a Label rather than a
            ' link, so only it is restyled; page 3, for example, shows as "< 3 ページ>" on an
            ' aquamarine background.
            Case WebControls.ListItemType.Pager
            ' Retrieve the TableCell control which contains the pager.
                pagerRow = CType(e.Item.Controls(0), WebControls.TableCell)

                ' Loop through the pager objects in pagerRow, formatting
                ' the look of each.
                For index = 0 To pagerRow.Controls.Count - 1 Step 2
                    If TypeOf (pagerRow.Controls(index)) Is WebControls.Label Then

                        ' Get a Label object to format.
                        lbl = CType(pagerRow.Controls(index), WebControls.Label)

                        lbl.Text = "< " & lbl.Text & " ページ>"
                        lbl.BackColor = System.Drawing.Color.Aquamarine
                        lbl.ForeColor = System.Drawing.Color.Navy
                    End If
                Next index


            ' DataItem is set only while the grid is being data-bound, so this runs during
            ' binding. For an order that has a ShipDate, cell 4 shows the date as text and its
            ' controls are cleared, which removes the ship button from shipped orders.
            Case Else
                ' Confirm the DataItem property isn't Nothing.
                If Not (e.Item.DataItem Is Nothing) Then
                    ' Only bind the ShipDate if it's not DBNull.
                    If Not e.Item.DataItem("ShipDate") Is DBNull.Value Then
                        ' Have to manually bind ShipDate here and remove its button. Otherwise it shows up as disabled.
                        e.Item.Cells(4).Text = e.Item.DataItem("ShipDate").ToString()

                        ' Only supports Textbox and Button.
                        e.Item.Cells(4).Controls.Clear()
                    End If
                End If
        End Select


    End Sub

    ''' <summary>
    ''' ItemCommand fires for every command raised in the grid, so only the Ship command is acted
    ''' on. The DataKeys entry is turned into a Guid through its string form and passed to
    ''' Controller.Ship.
    ''' </summary>
    Protected Sub Ship(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) _
                            Handles OrderGrid.ItemCommand

        Dim oId As Guid

        If e.CommandName = "Ship" Then

            oId = New Guid(OrderGrid.DataKeys(e.Item.ItemIndex).ToString())

            Dim shipController As Controller
            shipController = New Controller()

            ' Confirm the Ship Date
            shipController.Ship(oId)

        End If

    End Sub


End Class
