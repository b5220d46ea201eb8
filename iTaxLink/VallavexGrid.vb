''' <summary>
''' Works one DataGridView for the forms: a new VallavexGrid over a grid either leaves it as it is,
''' gives it blank rows, or sets it up afresh with a number of columns. Rows and columns count from 0;
''' row -1 is the column header.
''' </summary>
Public Class VallavexGrid
    Private Grd As DataGridView
    Public Sub New(ByVal Grid As DataGridView)
        Grd = Grid
    End Sub
    ''' <summary>Empties the grid and gives it RowCount blank rows.</summary>
    Public Sub New(ByVal Grid As DataGridView, ByVal RowCount As Integer)
        Grd = Grid
        Grd.AllowUserToAddRows = False
        Grd.Rows.Clear()
        Grd.RowCount = RowCount
    End Sub
    ''' <summary>Sets the grid up afresh: Cols columns under one header row, no rows, whole rows
    ''' selected one at a time, no row headers. RowHeight is left to the grid: Mono's grid
    ''' draws no text in rows once RowTemplate has been touched.</summary>
    Public Sub New(ByVal Grid As DataGridView, ByVal Cols As Integer, ByVal HeaderRows As Integer, ByVal FullRowSelect As Boolean, ByVal SingleSelect As Boolean, ByVal HideRowHeaders As Boolean, Optional ByVal RowHeight As Integer = 0)
        Grd = Grid
        Grd.AllowUserToAddRows = False
        Grd.Rows.Clear()
        Grd.Columns.Clear()
        Grd.ColumnCount = Cols
        If FullRowSelect Then Grd.SelectionMode = DataGridViewSelectionMode.FullRowSelect
        Grd.MultiSelect = Not SingleSelect
        Grd.RowHeadersVisible = Not HideRowHeaders
    End Sub
    ''' <summary>Row -1 sets the column's header. Width 0 hides the column, a width above 0 sets it.</summary>
    Public Sub SetText(ByVal Text As Object, ByVal Col As Integer, Optional ByVal Row As Integer = -1, Optional ByVal Width As Integer = -1)
        If Row = -1 Then
            Grd.Columns(Col).HeaderText = Text & ""
        Else
            Grd.Item(Col, Row).Value = Text
        End If
        If Width = 0 Then
            Grd.Columns(Col).Visible = False
        ElseIf Width > 0 Then
            Grd.Columns(Col).Width = Width
        End If
    End Sub
    ''' <summary>The cell's text; "" for an empty cell or a row the grid doesn't have.</summary>
    Public Function GetText(ByVal Col As Integer, ByVal Row As Integer) As String
        If Row < 0 Or Row >= Grd.Rows.Count Then Return ""
        Return Grd.Item(Col, Row).Value & ""
    End Function
    Public Function Rows() As Integer
        Return Grd.Rows.Count
    End Function
    ''' <summary>The selected row (the forms select whole rows, one at a time), or -1.</summary>
    Public Function RowIndex() As Integer
        If Grd.SelectedRows.Count = 0 Then Return -1
        Return Grd.SelectedRows(0).Index
    End Function
    Public Sub RowAdd()
        Grd.Rows.Add()
    End Sub
    Public Sub RowFont(ByVal Row As Integer, ByVal Style As FontStyle, ByVal Col As Integer)
        Grd.Rows(Row).DefaultCellStyle.Font = New Font(Grd.Font, Style)
    End Sub
    Public Sub RowBackColor(ByVal Row As Integer, ByVal Color As Color)
        Grd.Rows(Row).DefaultCellStyle.BackColor = Color
    End Sub
    Public Sub RowForeColor(ByVal Row As Integer, ByVal Color As Color)
        Grd.Rows(Row).DefaultCellStyle.ForeColor = Color
    End Sub
    Public Sub ColAlignment(ByVal Col As Integer, ByVal Alignment As DataGridViewContentAlignment)
        Grd.Columns(Col).DefaultCellStyle.Alignment = Alignment
    End Sub
    Public Sub ColEditAllow(ByVal Col As Integer, ByVal Allow As Boolean)
        Grd.Columns(Col).ReadOnly = Not Allow
    End Sub
End Class
