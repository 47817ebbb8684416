' Drives CollapsibleDataGrid with a real Page and DataGrid, as a page's Page_Load would.
Public Class CollapsibleDataGridTests

    ' Keeps the start-up scripts that Bind registers, by key.
    Public Class ScriptPage
        Inherits Page
        ''' <summary>
        ''' Storing by key means a later registration under the same key replaces the earlier script
        ''' instead of throwing.
        ''' </summary>
        Public Scripts As New Dictionary(Of String, String)
        Public Overrides Sub RegisterStartupScript(key As String, script As String)
            Scripts(key) = script
        End Sub
    End Class

    ' Puts the controls made by its functions in each item's cell.
    Public Class Template
        Implements ITemplate
        ''' <summary>
        ''' InstantiateIn calls every function once per item, so each item gets its own new controls
        ''' rather than sharing instances between cells.
        ''' </summary>
        Private ReadOnly Makes As Func(Of Control)()
        Public Sub New(ParamArray makes As Func(Of Control)())
            Me.Makes = makes
        End Sub
        Public Sub InstantiateIn(container As Control) Implements ITemplate.InstantiateIn
            For Each make In Makes
                container.Controls.Add(make())
            Next
        End Sub
    End Class

    Private ReadOnly Page As New ScriptPage
    ''' <summary>
    ''' AutoGenerateColumns is off so only the columns Bind adds exist: cell 0 holds the "Click"
    ''' label, cell 1 the "Sort" label, cell 2 the four clickable controls.
    ''' </summary>
    Private ReadOnly Grid As New DataGrid With {.AutoGenerateColumns = False}

    ' Binds one row a value, sorted, with Qty its index; returns the table the grid was bound to.
    Private Function Bind(values As String(), Optional setUp As Action(Of CollapsibleDataGrid) = Nothing) As DataTable
        Dim ds As New DataSet
        Dim table = ds.Tables.Add()
        table.Columns.Add("Name")
        table.Columns.Add("Qty")
        For i = 0 To values.Length - 1
            ' Qty stores each value's source index, letting assertions trace where each original
            ' row lands after regrouping.
            table.Rows.Add(values(i), i)
        Next
        For Each id In {"Click", "Sort"}
            ' The template lambda runs later, once per item, so it closes over this per-iteration
            ' copy of the id.
            Dim labelID = id
            Grid.Columns.Add(New TemplateColumn With {.ItemTemplate = New Template(Function() New Label With {.ID = labelID})})
        Next
        Grid.Columns.Add(New TemplateColumn With {.ItemTemplate = New Template(
            Function() New Button, Function() New LinkButton, Function() New HyperLink, Function() New HtmlControls.HtmlAnchor)})
        ' The grid must sit under the ScriptPage so that startup scripts registered through it
        ' reach Page.Scripts.
        Page.Controls.Add(Grid)
        Dim collapsible As New CollapsibleDataGrid(Grid) With {.DataSource = ds, .SortByFieldName = "Name", .ClickableColumnID = "Click"}
        If setUp IsNot Nothing Then setUp(collapsible)
        collapsible.Bind()
        ' The grid's bound DataSet is read back because it holds the regrouped rows, including
        ' inserted header rows, not just the original values.
        Return CType(Grid.DataSource, DataSet).Tables(0)
    End Function

    Private Function Label(item As Integer, Optional id As String = "Click") As Label
        Return CType(Grid.Items(item).FindControl(id), Label)
    End Function

    <Fact>
    Public Sub RegroupsOnWholeValue()
        Dim table = Bind({"A", "A", "B"})
        Dim rows = table.Rows.Cast(Of DataRow).Select(Function(r) r("Name") & "|" & r(CollapsibleDataGrid.ClickableFieldName) & "|" & r("Qty").ToString)
        ' Worked: {"A","A","B"} becomes header A ("-", no Qty), A rows Qty 0 and 1, header B, then
        ' B with Qty 2; only headers carry "-".
        Assert.Equal({"A|-|", "A||0", "A||1", "B|-|", "B||2"}, rows)
        Assert.Equal({"-", "", "", "-", ""}, Grid.Items.Cast(Of DataGridItem).Select(Function(item) Label(item.ItemIndex).Text))
    End Sub

    <Fact>
    Public Sub RegroupsOnPrefixKeepingShorterValuesWhole()
        ' With SortOnLength 2, Apple and Apricot group under "Ap", Avocado under "Av", and "B",
        ' shorter than two characters, stays whole.
        Dim table = Bind({"Apple", "Apricot", "Avocado", "B"}, Sub(c) c.SortOnLength = 2)
        ' The filter keeps rows with a non-empty clickable field, which are the header rows.
        Dim headers = table.Select(CollapsibleDataGrid.ClickableFieldName & " <> ''").Select(Function(r) r("Name").ToString)
        Assert.Equal({"Ap", "Av", "B"}, headers)
    End Sub

    <Fact>
    Public Sub DressesHeaderRowsOnly()
        Bind({"A", "A"}, Sub(c)
                             c.ClickableCellBackColor = Drawing.Color.Red
                             c.ClickableCellForeColor = Drawing.Color.White
                             c.SortByColumnID = "Sort"
                             c.SortByCellBackColor = Drawing.Color.Blue
                             c.SortByCellForeColor = Drawing.Color.Yellow
                         End Sub)
        Assert.Equal({Drawing.Color.Red, Drawing.Color.White, Drawing.Color.Blue, Drawing.Color.Yellow},
                     {Label(0).BackColor, Label(0).ForeColor, Label(0, "Sort").BackColor, Label(0, "Sort").ForeColor})
        Assert.True(Label(1).BackColor.IsEmpty AndAlso Label(1, "Sort").ForeColor.IsEmpty)
        ' Header rows hide every clickable control in the third cell, while data rows keep them
        ' visible.
        Assert.All(Grid.Items(0).Cells(2).Controls.Cast(Of Control), Sub(ctl) Assert.False(ctl.Visible))
        Assert.All(Grid.Items(1).Cells(2).Controls.Cast(Of Control), Sub(ctl) Assert.True(ctl.Visible))
    End Sub

    <Fact>
    Public Sub LeavesSortByLabelAloneWithoutSortByColumnID()
        ' A SortBy colour alone is not applied; SortByColumnID must name the column to colour.
        Bind({"A"}, Sub(c) c.SortByCellBackColor = Drawing.Color.Blue)
        Assert.True(Label(0, "Sort").BackColor.IsEmpty)
    End Sub

    <Fact>
    Public Sub WiresEachHeaderToItsOwnRows()
        Bind({"A", "A", "B"}, Sub(c) c.ExpandableText = "open")
        Dim ids = Grid.Items.Cast(Of DataGridItem).Select(Function(item) item.ClientID).ToArray
        ' Items are 0 header A, 1 and 2 A rows, 3 header B, 4 B row; each header's onclick lists
        ' its own rows' ClientIDs, each followed by a comma, then "-" and ExpandableText.
        Assert.Equal("Javascript:ShowHideData(this,'" & ids(1) & "," & ids(2) & ",','-','open');", Label(0).Attributes("onclick"))
        Assert.Equal("Javascript:ShowHideData(this,'" & ids(4) & ",','-','open');", Label(3).Attributes("onclick"))
        ' Data rows get their ClientID as an id attribute so the script can find them.
        Assert.Equal({ids(1), ids(2), ids(4)}, {Grid.Items(1).Attributes("id"), Grid.Items(2).Attributes("id"), Grid.Items(4).Attributes("id")})
    End Sub

    <Theory>
    <InlineData(CollapsibleDataGridStyle.CollapseAll, New Integer() {0, 3})>
    <InlineData(CollapsibleDataGridStyle.ExpandAll, New Integer() {})>
    <InlineData(CollapsibleDataGridStyle.ExpandOnlyFirstRow, New Integer() {3})>
    Public Sub FoldsHeadersAtStartAsStyleSays(style As CollapsibleDataGridStyle, folded As Integer())
        Bind({"A", "A", "B"}, Sub(c) c.Style = style)
        Dim ids = String.Concat(folded.Select(Function(item) Label(item).ClientID & ","))
        Assert.Equal("<script>javascript:CollapseAllData('" & ids & "');</script>", Page.Scripts("onload"))
    End Sub

    <Fact>
    Public Sub DoesNothingWithoutDataSource()
        ' Without a DataSource, Bind binds no items and registers no startup script.
        Page.Controls.Add(Grid)
        Dim collapsible As New CollapsibleDataGrid(Grid)
        collapsible.Bind()
        Assert.Equal(0, Grid.Items.Count)
        Assert.Empty(Page.Scripts)
    End Sub

End Class
