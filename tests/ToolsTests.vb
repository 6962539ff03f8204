''' <summary>
''' Runs the ribbon's workbook tools: Button9 deletes broken names, Button10 labels chart points,
''' and Button11 asks before clearing legend-key borders and colouring the keys. Each answer that a
''' prompt needs is queued in Example.Answers before the click.
''' </summary>
Public Class ToolsTests
    ''' <summary>
    ''' The last field is the legend-entry count, which the colour tests replace to try 3, 1 and 0
    ''' entries.
    ''' </summary>
    Private Const Surface = "chart|Surface|480|320|=SERIES(Data!$C$1,Data!$B$2:$B$3,Data!$C$2:$C$3,1)|8"

    <Fact>
    Public Sub Names_whose_reference_is_REF_are_deleted_and_others_kept()
        ' Only #REF! counts as broken, whether alone or after a sheet name; #NAME? stays.
        Dim ribbon = Start("name|Good|=Data!$A$1|Pub", "name|Gone|=#REF!|", "name|Gone_Too|=Data!#REF!|Pub", "name|Unknown|=#NAME?|")
        ribbon.Button9.PerformClick()
        Assert.Equal({"Good", "Unknown"}, Example.App.ActiveWorkbook.Names.Select(Function(n) n.Name))
    End Sub

    <Fact>
    Public Sub Points_are_labelled_from_the_cells_left_of_their_X_values()
        Dim ribbon = Start(Surface, "activechart|Surface")
        ' The series' X values are B2:B3, so the labels are taken from A2 and A3.
        ribbon.Button10.PerformClick()
        Dim points = Example.App.ActiveChart.SeriesCollection(1).Points
        Assert.Equal({"North", "South"}, points.Select(Function(p) p.DataLabel.Text))
        Assert.True(points.All(Function(p) p.HasDataLabel))
    End Sub

    <Fact>
    Public Sub Surface_legend_keys_lose_their_lines_and_step_through_the_colours()
        Dim ribbon = Start(Surface, "activechart|Surface")
        Example.Answers.Enqueue("Yes")
        ribbon.Button11.PerformClick()
        Dim keys = Example.App.ActiveChart.Legend.LegendEntries.Select(Function(l) l.LegendKey)
        Assert.Equal({&HFF0000, &HFF7F00, &HFFFE00, &H80FE00, &H1FE00, &H1FE7F, &H1FEFE, &H17FFE}, keys.Select(Function(k) k.Interior.Color))
        Assert.True(keys.All(Function(k) k.Border.LineStyle = Excel.XlLineStyle.xlLineStyleNone))
        Assert.True(Example.App.ScreenUpdating)
    End Sub

    <Fact>
    Public Sub Surface_colours_reach_every_legend_entry_when_there_are_three_one_or_none()
        For Each entries In {3, 1, 0}
            Dim ribbon = Start(Surface.Replace("|8", "|" & entries), "activechart|Surface")
            Example.Answers.Enqueue("Yes")
            ribbon.Button11.PerformClick()
            Dim keys = Example.App.ActiveChart.Legend.LegendEntries.Select(Function(l) l.LegendKey)
            ' Three entries take the first three colours of this list, one takes only the first,
            ' and none leaves nothing to colour.
            Assert.Equal({&HFF0000, &HFFFF00, &HFF00}.Take(entries), keys.Select(Function(k) k.Interior.Color))
            Assert.True(keys.All(Function(k) k.Border.LineStyle = Excel.XlLineStyle.xlLineStyleNone))
        Next
    End Sub

    <Fact>
    Public Sub Surface_colours_change_nothing_when_answered_No_or_with_no_active_chart()
        Dim ribbon = Start(Surface, "activechart|Surface")
        Example.Answers.Enqueue("No")
        ribbon.Button11.PerformClick()
        Assert.True(Example.App.ActiveChart.Legend.LegendEntries.All(Function(l) l.LegendKey.Interior.Color = 0 AndAlso l.LegendKey.Border.LineStyle = Excel.XlLineStyle.xlContinuous))

        Example.App.ActiveChart = Nothing
        ' With no active chart the click shows nothing, so the only message is the question asked
        ' by the first click.
        ribbon.Button11.PerformClick()
        Assert.Equal({"Remove lines from surface chart and set colors?"}, Example.Messages)
    End Sub
End Class
