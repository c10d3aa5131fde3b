Imports System.Web.UI.WebControls
Imports System

''' <summary>
''' BillingForm の概要の説明です。
''' </summary>
Public Class BillingForm
	Inherits System.Web.UI.Page
	Protected WithEvents OrderGrid As System.Web.UI.WebControls.DataGrid

#Region " Web フォーム デザイナで生成されたコード "

	'この呼び出しは、Web フォーム デザイナで必要です。
	<System.Diagnostics.DebuggerStepThrough()> _
	Private Sub InitializeComponent()

	End Sub

	'CODEGEN: この関数の呼び出しは、Web フォーム デザイナで必要です。
	'コードを使って変更しないでください。
	Private Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
		'この位置にユーザー コードを配置して、ページを初期化してください。
		InitializeComponent()
	End Sub

#End Region

	Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
		If IsPostBack = False Then
			BindGrid()
		End If
	End Sub

	'''------------------------------------------------------------------------------
	'' <summary>
	''     グリッドに注文情報を表示します。
	'' </summary>
	'' <remarks>
	'' </remarks>
	'''------------------------------------------------------------------------------
	Private Sub BindGrid()
		' Expects a DataSet already stored in session under "Orders", with the orders in its
		' first table; this page only reads it and never reloads it from the database.
		Dim dset As System.Data.DataSet = CType(Session("Orders"), System.Data.DataSet)

		Dim dView As New System.Data.DataView(dset.Tables(0))
		' The view is rebuilt and sorted newest first on every bind, so each page of the grid
		' follows the same order.
		dView.Sort = "OrderDate DESC"

		With OrderGrid
			.DataSource = dView
			.DataMember = "Orders"
			' DataKeyField makes DataKeys hold each row's OrderID by row index; Bill reads it
			' to find which order's button was pressed.
			.DataKeyField = "OrderID"
               .PagerStyle.HorizontalAlign = HorizontalAlign.Right
			.DataBind()
		End With
	End Sub

	Private Sub OrderGrid_PageIndexChanged(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridPageChangedEventArgs) Handles OrderGrid.PageIndexChanged
		' The grid holds only the rows of the page it shows, so after setting the new index
		' the data must be bound again.
		OrderGrid.CurrentPageIndex = e.NewPageIndex
		BindGrid()
	End Sub

       Protected Sub ItemCreated(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles OrderGrid.ItemCreated
           Dim cell As TableCell

           ' ページングのコントロールを変更する
           If e.Item.ItemType = ListItemType.Pager Then
               ' The pager row has a single cell that holds all the page controls.
               cell = CType(e.Item.Controls(0), TableCell)

               Dim i As Integer
               ' Step 2 visits only the controls at even indexes; of these, only Labels, which
               ' stand for the current page, are restyled, so page 3 reads "< 3 ページ>".
               For i = 0 To cell.Controls.Count - 1 Step 2
                   Dim pageNo As Label
                   If TypeOf cell.Controls(i) Is Label Then
                       pageNo = CType(cell.Controls(i), Label)
                       ' 現在のページ番号の表示を設定
                       pageNo.Text = "< " + pageNo.Text + " ページ>"

                       pageNo.BackColor = Drawing.Color.Aquamarine
                       pageNo.ForeColor = Drawing.Color.Navy
                   End If
               Next
               ' 注文情報の行の領域の場合
           ElseIf Not (e.Item.DataItem Is Nothing) Then
               ' 請求日がある場合は、販売制御ボタンの代わりに請求日を表示
               If e.Item.DataItem("BillDate") IsNot DBNull.Value Then
                   ' DataItem is set only while rows are bound, so this runs during BindGrid; the
                   ' fifth column gets the billing date as text.
                   e.Item.Cells(4).Text = e.Item.DataItem("BillDate").ToString()
                   ' Removing the cell's controls takes away the bill button, so the date text
                   ' set above is what the cell shows.
                   e.Item.Cells(4).Controls.Clear()
               End If
           End If

       End Sub

	'''------------------------------------------------------------------------------
	'' <summary>
	''     売り上げ完了ボタンが押されたときの処理 
	'' </summary>
	'' <remarks>
	''   Controllerの処理を呼び出す。
	'' </remarks>
	'''------------------------------------------------------------------------------
	Protected Sub Bill(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles OrderGrid.ItemCommand
		' 販売制御処理の場合
		If (e.CommandName = "Bill") Then
			' ItemIndex counts rows within the current page, which matches DataKeys after
			' paging; the key goes through its string form, so OrderID must be in Guid format.
			Dim BillID As Guid = New Guid(OrderGrid.DataKeys(e.Item.ItemIndex).ToString())

			' The grid is not bound again after this call, so a billed row keeps its button
			' until the page binds its data again.
			Dim gate As New Controller()
			gate.Bill(BillID)
		End If
	End Sub
End Class
