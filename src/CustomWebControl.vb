Imports System.Web.UI.WebControls
Imports System.Web.UI

Public Enum CollapsibleDataGridStyle
    CollapseAll
    ExpandAll
    ExpandOnlyFirstRow
End Enum

''' <summary>
''' Regroups a grid's rows under header rows, one per distinct sort value or prefix. Headers toggle
''' their rows on click in the browser.
''' </summary>
Public Class CollapsibleDataGrid

    Public Property DataSource() As DataSet
    Public Property Style() As CollapsibleDataGridStyle = CollapsibleDataGridStyle.ExpandAll
    Public Property SortByFieldName() As String = ""
    Public Property SortOnLength() As Integer = 0
    Public Property SortByColumnID() As String = ""
    Public Property SortByCellBackColor() As Drawing.Color
    Public Property SortByCellForeColor() As Drawing.Color

    ''' <summary>
    ''' Bind adds a column with this name, so the source table must not already have one.
    ''' </summary>
    Private Shared _ClickableFieldName As String = "ClickField"
    Public Shared ReadOnly Property ClickableFieldName() As String
        Get
            Return _ClickableFieldName
        End Get
    End Property

    Public Property ClickableColumnID() As String = ""
    Public Property ClickableCellBackColor() As Drawing.Color
    Public Property ClickableCellForeColor() As Drawing.Color
    Public Property ExpandableText() As String = "+"
    Public Property CollapsibleText() As String = "-"

    Private ClickableCellIDs As String = ""

    Private dgCollapsible As DataGrid
    Public Sub New(ByRef originalgrid As DataGrid)
        dgCollapsible = originalgrid
    End Sub

    ''' <summary>
    ''' The steps must run in this order. The later steps read the rebound grid, and AddScriptToGrid
    ''' fills ClickableCellIDs before the style trims it.
    ''' </summary>
    Public Sub Bind()
        If DataSource IsNot Nothing Then
            BindCollapsibleDataGrid(Me.DataSource)

            ModifyClickableRows()
            AddScriptToGrid()

            Dim st As String = ""
            If Me.Style = CollapsibleDataGridStyle.CollapseAll Then
                ClickableCellIDs = ClickableCellIDs
            ElseIf Me.Style = CollapsibleDataGridStyle.ExpandAll Then
                ClickableCellIDs = ""
            ElseIf Me.Style = CollapsibleDataGridStyle.ExpandOnlyFirstRow Then
                ' This drops the first header ID up to its comma. On an empty list IndexOf gives
                ' -1, so Remove(0, 0) leaves it as is.
                ClickableCellIDs = ClickableCellIDs.Remove(0, ClickableCellIDs.IndexOf(",") + 1)
            End If

            ' ClickableCellIDs ends with a comma, e.g. "a,b,".
            st = st & "<script>javascript:CollapseAllData('" & ClickableCellIDs & "');</script>"

            ' The key is fixed, so a page registers only one such script.
            dgCollapsible.Page.RegisterStartupScript("onload", st)
        End If
    End Sub

    Private Sub BindCollapsibleDataGrid(ByVal SortedDs As DataSet)
        Dim dsDataSource As DataSet = SortedDs.Clone
        dsDataSource.Tables(0).Columns.Add(Me.ClickableFieldName)
        Dim NewDataRow As DataRow
        ' This starts empty, so leading rows whose value is empty get no header above them.
        Dim CompareTo As String = ""
        Dim CurrentValue As String = ""
        Dim i, j, k As Integer
        i = 0
        j = 0
        k = 0
        ' Rows must already be sorted by SortByFieldName. A value that comes back later starts a
        ' second header.
        While i < SortedDs.Tables(0).Rows.Count
            CurrentValue = SortedDs.Tables(0).Rows(i).Item(Me.SortByFieldName).ToString
            ' Zero groups on the whole value. Values shorter than SortOnLength stay whole. With 1,
            ' "Apple", "Avocado" and "Banana" give headers "A" and "B".
            If Not SortOnLength = Nothing Then
                If SortOnLength <= CurrentValue.Length Then
                    CurrentValue = CurrentValue.Substring(0, SortOnLength)
                End If
            End If
            If Not CompareTo = CurrentValue Then
                NewDataRow = dsDataSource.Tables(0).NewRow
                ' A non-empty ClickField marks a header row, so CollapsibleText must not be empty.
                NewDataRow(Me.ClickableFieldName) = CollapsibleText
                j = 0
                While j < SortedDs.Tables(0).Columns.Count
                    NewDataRow(SortedDs.Tables(0).Columns(j).ColumnName) = DBNull.Value
                    j = j + 1
                End While
                NewDataRow(Me.SortByFieldName) = CurrentValue
                dsDataSource.Tables(0).Rows.Add(NewDataRow)
                CompareTo = CurrentValue
            End If
            NewDataRow = dsDataSource.Tables(0).NewRow
            NewDataRow(Me.ClickableFieldName) = ""
            k = 0
            While k < SortedDs.Tables(0).Columns.Count
                NewDataRow(SortedDs.Tables(0).Columns(k).ColumnName) = SortedDs.Tables(0).Rows(i).Item(k)
                k = k + 1
            End While
            NewDataRow(Me.SortByFieldName) = SortedDs.Tables(0).Rows(i).Item(Me.SortByFieldName)
            dsDataSource.Tables(0).Rows.Add(NewDataRow)
            i = i + 1
        End While

        ' Later steps take table row i to be Items(i).
        dgCollapsible.DataSource = dsDataSource
        dgCollapsible.DataBind()
    End Sub

    Private Sub ModifyClickableRows()

        Dim dsBoundDataSource As DataSet
        Dim i, j As Integer
        i = 0
        dsBoundDataSource = dgCollapsible.DataSource
        While i < dsBoundDataSource.Tables(0).Rows.Count
            'If i is on a clickable row then modify the cells & controls in the row
            If Not dsBoundDataSource.Tables(0).Rows(i).Item(Me.ClickableFieldName).ToString = "" Then
                ' Every item must hold a Label with this ID, or the next line throws.
                Dim ClickableCell As Label = dgCollapsible.Items(i).FindControl(Me.ClickableColumnID)
                ClickableCell.Text = CollapsibleText
                ClickableCell.BackColor = Me.ClickableCellBackColor
                ClickableCell.ForeColor = Me.ClickableCellForeColor

                If Not Me.SortByColumnID = "" Then
                    Dim SortByCell As Label = dgCollapsible.Items(i).FindControl(Me.SortByColumnID)
                    SortByCell.BackColor = Me.SortByCellBackColor
                    SortByCell.ForeColor = Me.SortByCellForeColor
                End If

                j = 0
                ' Header rows carry no data, so their buttons and links are hidden.
                For j = 0 To dgCollapsible.Items(i).Cells.Count - 1
                    For Each ctl As Control In dgCollapsible.Items(i).Cells(j).Controls
                        If TypeOf ctl Is WebControls.Button Then
                            ctl.Visible = False
                        ElseIf TypeOf ctl Is WebControls.LinkButton Then
                            ctl.Visible = False
                        ElseIf TypeOf ctl Is WebControls.HyperLink Then
                            ctl.Visible = False
                        ElseIf TypeOf ctl Is HtmlControls.HtmlControl Then
                            ctl.Visible = False
                        End If
                    Next
                Next
            End If
            i = i + 1
        End While
    End Sub

    Private Sub AddScriptToGrid()
        '-----------------------------------------
        'Create all possible clickable rows
        '
        'We must do this after the grid 
        'is bound since we are adding a control 
        'to the actually grid html (AKA asp:table)

        'This strategy has a lot of server controls that
        'initially set invisible once the page is rendered. This is just to
        'prevent wiring up an onclick event for each ClickableRow
        '(because events in .net are server side since it is event driven)
        '-----------------------------------------

        Dim TemplateRowIDs As String = ""
        Dim i, j As Integer
        i = 0
        j = 0
        While i < dgCollapsible.Items.Count
            'If i is on a clickable row then add the JavaScript 
            'to show & hide the non clickable rows to the clickable row
            Dim ClickableCell As Label = dgCollapsible.Items(i).FindControl(Me.ClickableColumnID)
            ' Headers are found by non-empty label text, so detail rows must render this label
            ' empty.
            If Not ClickableCell.Text = "" Then
                'In clickable row ... they started row at i add non clickable rows to it                
                j = i + 1
                While j < dgCollapsible.Items.Count
                    'Once we find a clickable row or pass the end of the row control, write the script tags from i to j-1
                    Dim newClickable As Label = dgCollapsible.Items(j).FindControl(Me.ClickableColumnID)
                    If newClickable.Text = "" Then
                        TemplateRowIDs = TemplateRowIDs & dgCollapsible.Items(j).ClientID & ","
                        ' The id attribute lets the onclick script find each detail row by
                        ' ClientID.
                        dgCollapsible.Items(j).Attributes.Add("id", dgCollapsible.Items(j).ClientID)
                    Else 'Found next clickable row so add stop and add clickable script
                        ' Both texts go inside quoted script strings, so they must not contain an
                        ' apostrophe.
                        ClickableCell.Attributes.Add("onclick", "Javascript:ShowHideData(this,'" & TemplateRowIDs & "','" & Me.CollapsibleText & "','" & Me.ExpandableText & "');")
                        TemplateRowIDs = "" 'Reset for the next found clickable row
                        Exit While
                    End If

                    ' This covers the last header's group, which has no header after it. A header
                    ' in the last item gets no onclick.
                    If j = dgCollapsible.Items.Count - 1 Then 'Just incase this is the last clickable row & there aren't any other clickables after this
                        ClickableCell.Attributes.Add("onclick", "Javascript:ShowHideData(this,'" & TemplateRowIDs & "','" & Me.CollapsibleText & "','" & Me.ExpandableText & "');")
                        TemplateRowIDs = ""
                    End If

                    j = j + 1
                End While
                'Add the cell to a comma delim. list of all clickable cell IDs so they can collapsed on startup
                ClickableCellIDs = ClickableCellIDs & ClickableCell.ClientID & ","
            End If
            i = i + 1
        End While
    End Sub

End Class
