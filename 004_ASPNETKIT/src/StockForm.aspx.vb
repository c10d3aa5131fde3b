Imports System.Web.UI
Imports System.Web.UI.WebControls

Public Class StockForm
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


    Protected WithEvents RangeValidatorInst As System.Web.UI.WebControls.RangeValidator

    Protected WithEvents ControlQuantity As System.Web.UI.WebControls.TextBox
    Protected WithEvents Price As System.Web.UI.WebControls.Label
    Protected WithEvents SetOperation As System.Web.UI.WebControls.Button

    Protected WithEvents Product As System.Web.UI.WebControls.DropDownList
    Protected WithEvents DecreaseOperation As System.Web.UI.WebControls.Button
    Protected WithEvents IncreaseOperation As System.Web.UI.WebControls.Button
    Protected WithEvents InventoryGrid As System.Web.UI.WebControls.DataGrid
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'ページの表示時に呼び出されます
        If Not IsPostBack Then
            ' The grid is bound here only on the first request; each grid event below rebinds it
            ' after changing edit, selection or page state.
            BindGrid()
        End If
    End Sub

#Region "基本処理"

    Private Sub BindGrid()

        With InventoryGrid
            ' The grid reads the DataSet from the session on every bind, and the cast throws if
            ' the session holds another type.
            .DataSource = CType(Session("Stocks"), System.Data.DataSet)
            .DataMember = "Products"
            ' DataKeyField fills InventoryGrid.DataKeys with each row's ProductID while binding.
            .DataKeyField = "ProductID"
            .DataBind()

            .PagerStyle.Mode = Web.UI.WebControls.PagerMode.NextPrev
            .PagerStyle.HorizontalAlign = Web.UI.WebControls.HorizontalAlign.Right
        End With
    End Sub

#End Region

#Region "DataGrid内イベント"

    Protected Sub Edit(ByVal sender As Object, ByVal e As DataGridCommandEventArgs)
        ' ItemIndex is the row's position within the current page, which is the index
        ' EditItemIndex expects.
        InventoryGrid.EditItemIndex = e.Item.ItemIndex
        InventoryGrid.SelectedIndex = -1
        BindGrid()
    End Sub


    Protected Sub Update(ByVal sender As Object, ByVal e As DataGridCommandEventArgs)

        ' Only the direct children of the fourth cell are searched for QuantityOnGrid; if the box
        ' is absent, QuantityBox is Nothing and reading QuantityBox.Text throws.
        Dim QuantityBox = CType(GetControlByID(e.Item.Cells(3).Controls, "QuantityOnGrid"), TextBox)

        Dim stockController As New Controller

        ' The second cell's text and the box's raw text are passed as they are; nothing here
        ' converts them to numbers.
        stockController.StockSet(e.Item.Cells.Item(1).Text, QuantityBox.Text)

        InventoryGrid.EditItemIndex = -1
        BindGrid()
    End Sub


    Protected Sub Cancel(ByVal sender As Object, ByVal e As DataGridCommandEventArgs)
        '編集モードを解除する
        InventoryGrid.EditItemIndex = -1
        BindGrid()
    End Sub

    ''' <summary>
    ''' Row indices restart on each page, so an edit or selection index carried over would land on a
    ''' different product; both are cleared before rebinding.
    ''' </summary>
    Private Sub InventoryGrid_PageIndexChanged(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridPageChangedEventArgs) Handles InventoryGrid.PageIndexChanged
        InventoryGrid.CurrentPageIndex = e.NewPageIndex
        InventoryGrid.EditItemIndex = -1
        InventoryGrid.SelectedIndex = -1
        BindGrid()
    End Sub

#End Region

    Private Function GetControlByID(ByVal controls As ControlCollection, ByVal name As String) As Control
        Dim ReturnCon As Control

        ' The scan covers only this collection, not nested controls, and stops at the first
        ' matching ID; Nothing is returned when none matches.
        For Each C As Control In controls
            If C.ID = name Then
                ReturnCon = C
                Exit For
            End If
        Next

        Return ReturnCon
    End Function

End Class
