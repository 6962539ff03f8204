' Stand-in for Excel's object model (Microsoft.Office.Interop.Excel): the members the add-in calls,
' over a workbook held in memory that Workbooks.Open loads from a text file (format: README).
Imports Stubs

Namespace Microsoft.Office.Interop.Excel

    Public Enum XlSheetVisibility
        xlSheetHidden
        xlSheetVisible
    End Enum

    Public Enum XlLineStyle
        xlContinuous
        xlLineStyleNone
    End Enum

    Public Class Application
        Public ReadOnly Workbooks As New Workbooks(Me)
        Public ActiveWorkbook As Workbook
        Public ActiveSheet As Worksheet
        Public ActiveChart As Chart
        Public Selection As Object
        Public StatusBar As String
        Public ScreenUpdating As Boolean = True
        Public Interactive As Boolean = True

        ''' <summary>Setting 0 leaves copy mode and empties the clipboard.</summary>
        Public Property CutCopyMode As Integer
            Get
                ' Returns 1 whenever the stub clipboard holds anything, and never 2. Excel reports
                ' 1 or 2 for copy or cut mode from its own copy state.
                Return If(Clipboard.Content Is Nothing, 0, 1)
            End Get
            Set(value As Integer)
                If value = 0 Then Clipboard.Content = Nothing
            End Set
        End Property

        Public ReadOnly Property ClipboardFormats(Index As Integer) As Integer
            Get
                Return If(Clipboard.Content Is Nothing, -1, 0)
            End Get
        End Property
    End Class

    Public Class Workbooks
        Private ReadOnly app As Application

        Friend Sub New(app As Application)
            Me.app = app
        End Sub

        ''' <summary>Loads a workbook from a text file: one entry a line, its fields split by "|".</summary>
        Public Function Open(Filename As String) As Workbook
            Dim book As New Workbook With {.Name = IO.Path.GetFileName(Filename), .Application = app}
            Dim sheet As Worksheet = Nothing
            app.ActiveWorkbook = book
            For Each line In IO.File.ReadAllLines(Filename)
                Dim f = line.Split("|"c)
                Dim field = Function(i As Integer) If(i < f.Length, f(i), "")
                Select Case f(0)
                    Case "sheet"
                        sheet = New Worksheet With {.Name = f(1), .Parent = book, .ProtectContents = f.Contains("protected"),
                            .Visible = If(f.Contains("hidden"), XlSheetVisibility.xlSheetHidden, XlSheetVisibility.xlSheetVisible)}
                        book.Worksheets.Add(sheet)
                        If app.ActiveSheet Is Nothing Then sheet.Select()
                    Case "row"
                        For c = 2 To f.Length - 1
                            sheet.Values(f(1) & "," & (c - 1)) = f(c)
                        Next
                    Case "name"
                        book.Names.Add(New Name With {.Name = f(1), .RefersTo = f(2), .Comment = field(3), .Parent = book})
                    Case "chart"
                        Dim chart As New ChartObject With {.Name = f(1), .Width = CSng(f(2)), .Height = CSng(f(3))}
                        chart.Chart = New Chart(chart, f(4), book.Range(f(4).TrimEnd(")"c).Split(","c)(2), sheet).Count, CInt(field(5)))
                        sheet.ChartObjects.Add(chart)
                    Case "pivot"
                        sheet.PivotTables.Add(New PivotTable With {.Name = f(1), .TableRange2 = book.Range(f(2), sheet), .AlternativeText = field(3)})
                    Case "select", "activechart"
                        Dim chart = sheet.ChartObjects.Find(Function(o) o.Name = f(1))
                        If chart IsNot Nothing Then app.ActiveChart = chart.Chart
                        If f(0) = "select" Then
                            sheet.Select()
                            app.Selection = If(chart Is Nothing, CObj(book.Range(f(1), sheet)), chart.Chart.ChartArea)
                        End If
                End Select
            Next
            book.Names.Sort(Function(x, y) String.Compare(x.Name, y.Name, StringComparison.OrdinalIgnoreCase)) ' as Excel lists them
            If app.Selection Is Nothing Then app.Selection = book.Range("A1", app.ActiveSheet)
            Return book
        End Function
    End Class

    Public Class Workbook
        Public Name As String
        Public ReadOnly Names As New Items(Of Name)
        Public ReadOnly Worksheets As New Items(Of Worksheet)
        Friend Application As Application

        ''' <summary>A range from an address such as "=Sheet1!$A$1:$B$3,Sheet1!$D$1"; without a sheet, on the one given.</summary>
        Friend Function Range(address As String, sheet As Worksheet) As Range
            Dim areas As New Items(Of Range)
            For Each part In address.TrimStart("="c).Replace("$", "").Split(","c)
                Dim cells = part
                If part.Contains("!") Then
                    sheet = Worksheets.Find(Function(w) w.Name = part.Split("!"c)(0).Trim("'"c))
                    cells = part.Split("!"c)(1)
                End If
                Dim corners = cells.Split(":"c).Select(AddressOf cell).ToArray()
                Dim first = corners(0), last = corners(corners.Length - 1)
                areas.Add(New Range(sheet, first(0), first(1), last(0) - first(0) + 1, last(1) - first(1) + 1))
            Next
            If areas.Count = 1 Then Return areas(1)
            Return New Range(areas(1).Worksheet, areas(1).Row, areas(1).Column, areas(1).Rows, areas(1).Columns, areas)
        End Function

        Private Shared Function cell(reference As String) As Integer()
            Dim letters = reference.TakeWhile(AddressOf Char.IsLetter).Count()
            Dim column = 0
            For Each c In reference.Substring(0, letters).ToUpper()
                column = column * 26 + Asc(c) - 64
            Next
            Return {CInt(reference.Substring(letters)), column}
        End Function
    End Class

    Public Class Worksheet
        Public Name As String
        Public Visible As XlSheetVisibility
        Public ProtectContents As Boolean
        Public ReadOnly ChartObjects As New Items(Of ChartObject)
        Public ReadOnly PivotTables As New Items(Of PivotTable)
        Friend Parent As Workbook
        ''' <summary>Cell texts by "row,column".</summary>
        Friend ReadOnly Values As New Dictionary(Of String, String)

        Public Sub [Select]()
            Parent.Application.ActiveSheet = Me
        End Sub
    End Class

    Public Class Range
        Public ReadOnly Worksheet As Worksheet
        Friend ReadOnly Row, Column, Rows, Columns As Integer
        Public ReadOnly Areas As Items(Of Range)

        Friend Sub New(sheet As Worksheet, row As Integer, column As Integer, rows As Integer, columns As Integer, Optional areas As Items(Of Range) = Nothing)
            Worksheet = sheet
            Me.Row = row
            Me.Column = column
            Me.Rows = rows
            Me.Columns = columns
            Me.Areas = If(areas, New Items(Of Range) From {Me})
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return Areas.Sum(Function(a) a.Rows * a.Columns)
            End Get
        End Property

        Public ReadOnly Property Cells As Range
            Get
                Return Me
            End Get
        End Property

        ''' <summary>One cell, counted from this range's top left cell.</summary>
        Default Public ReadOnly Property Item(RowIndex As Integer, ColumnIndex As Integer) As Range
            Get
                Return New Range(Worksheet, Row + RowIndex - 1, Column + ColumnIndex - 1, 1, 1)
            End Get
        End Property

        Public Function Offset(RowOffset As Integer, ColumnOffset As Integer) As Range
            Return New Range(Worksheet, Row + RowOffset, Column + ColumnOffset, Rows, Columns)
        End Function

        Public Function Range(Cell1 As String) As Range
            Return Worksheet.Parent.Range(Cell1, Worksheet)
        End Function

        ''' <summary>The top left cell's value; Nothing when it is empty.</summary>
        Public ReadOnly Property Value As Object
            Get
                ' Only the top left cell is read, even for a larger range. Excel gives a
                ' two-dimensional array of values for a range of more than one cell.
                Dim v As String = Nothing
                Worksheet.Values.TryGetValue(Row & "," & Column, v)
                Return v
            End Get
        End Property

        Public ReadOnly Property Text As String
            Get
                ' Gives the stored text as it is, whereas Excel's Text gives the cell's displayed,
                ' formatted text.
                Return CStr(Value)
            End Get
        End Property

        Public Sub Copy()
            ' The pasted size comes from fixed cell sizes, 48 points a column and 15 a row, so a
            ' range of 3 rows by 2 columns pastes as 96 by 45. Excel copies the real column widths
            ' and row heights.
            Clipboard.Content = New Pasted With {.Kind = "range", .Source = Address, .Width = Columns * 48, .Height = Rows * 15}
        End Sub

        Friend ReadOnly Property Address As String
            Get
                Return String.Join(",", Areas.Select(Function(a) a.Worksheet.Name & "!" & reference(a.Row, a.Column) &
                                                        If(a.Count > 1, ":" & reference(a.Row + a.Rows - 1, a.Column + a.Columns - 1), "")))
            End Get
        End Property

        Private Shared Function reference(row As Integer, column As Integer) As String
            Dim letters = ""
            Do While column > 0
                letters = Chr(65 + (column - 1) Mod 26) & letters
                column = (column - 1) \ 26
            Loop
            Return "$" & letters & "$" & row
        End Function
    End Class

    Public Class Name
        Public Name As String
        Public RefersTo As String
        Public Comment As String
        Friend Parent As Workbook

        Public ReadOnly Property RefersToRange As Range
            Get
                Return Parent.Range(RefersTo, Nothing)
            End Get
        End Property

        Public Sub Delete()
            Parent.Names.Remove(Me)
        End Sub
    End Class

    Public Class ChartObject
        Public Name As String
        Public Chart As Chart
        Friend Width, Height As Single

        Public Sub Copy()
            Clipboard.Content = New Pasted With {.Kind = "chart", .Source = Name, .Width = Width, .Height = Height}
        End Sub
    End Class

    ''' <summary>A chart with one series, whose points are its values' cells, and a legend.</summary>
    Public Class Chart
        Public ReadOnly ChartArea As ChartArea
        Public HasLegend As Boolean
        Public ReadOnly Legend As New Legend
        Private ReadOnly series As New Series

        Friend Sub New(owner As ChartObject, formula As String, points As Integer, legendEntries As Integer)
            ChartArea = New ChartArea With {.Owner = owner}
            series.Formula = formula
            For i = 1 To points
                series.Points.Add(New Point)
            Next
            For i = 1 To legendEntries
                Legend.LegendEntries.Add(New LegendEntry)
            Next
        End Sub

        ''' <summary>
        ''' Index is ignored and the one series always comes back, whereas Excel raises an error for
        ''' an index past its series count.
        ''' </summary>
        Public Function SeriesCollection(Index As Integer) As Series
            Return series
        End Function
    End Class

    Public Class ChartArea
        Friend Owner As ChartObject

        Public Sub Copy()
            Owner.Copy()
        End Sub
    End Class

    Public Class Series
        Public Formula As String
        Public ReadOnly Points As New Items(Of Point)
    End Class

    Public Class Point
        Public HasDataLabel As Boolean
        Public ReadOnly DataLabel As New DataLabel
    End Class

    Public Class DataLabel
        Public Text As String
    End Class

    Public Class Legend
        Public ReadOnly LegendEntries As New Items(Of LegendEntry)
    End Class

    Public Class LegendEntry
        Public ReadOnly LegendKey As New LegendKey
    End Class

    Public Class LegendKey
        Public ReadOnly Border As New Border
        Public ReadOnly Interior As New Interior
    End Class

    Public Class Border
        Public LineStyle As XlLineStyle
    End Class

    Public Class Interior
        Public Color As Integer
    End Class

    Public Class PivotTable
        Public Name As String
        Public AlternativeText As String
        Public TableRange2 As Range
    End Class
End Namespace
