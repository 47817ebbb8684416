' Default.aspx's code: a small DataSet, sorted on Name, regrouped under one header per first letter.
Public Class ExamplePage
    Inherits Page

    ''' <summary>
    ''' Declared with no initialiser, this field is assumed to be already wired to the page's grid
    ''' before Page_Load hands it to CollapsibleDataGrid.
    ''' </summary>
    Protected Fruits As DataGrid

    Protected Sub Page_Load(sender As Object, e As EventArgs)
        Dim ds As New DataSet
        Dim table = ds.Tables.Add("Fruits")
        table.Columns.Add("Name")
        table.Columns.Add("Colour")
        ' Each string splits on its comma into a two-item array, so Rows.Add fills Name and Colour
        ' in column order.
        For Each fruit In {"Apple,green", "Apricot,orange", "Banana,yellow", "Blueberry,blue", "Cherry,red"}
            table.Rows.Add(fruit.Split(","c))
        Next
        ' With SortOnLength 1, Apple and Apricot share header "A", Banana and Blueberry share "B",
        ' and Cherry gets "C".
        Dim collapsible As New CustomWebControl.CollapsibleDataGrid(Fruits) With {
            .DataSource = ds, .SortByFieldName = "Name", .SortOnLength = 1, .Style = CustomWebControl.CollapsibleDataGridStyle.ExpandOnlyFirstRow,
            .ClickableColumnID = "Toggle", .ClickableCellBackColor = Drawing.Color.Navy, .ClickableCellForeColor = Drawing.Color.White,
            .SortByColumnID = "Name", .SortByCellBackColor = Drawing.Color.LightSteelBlue, .SortByCellForeColor = Drawing.Color.Navy}
        collapsible.Bind()
    End Sub

End Class
