''' <summary>
''' Tests that ribbon buttons send a workbook's selection, published names, pivots and charts into a
''' Word document. Each test passes pipe-separated setup strings to Start, clicks buttons, then
''' compares Document(), a slash-joined record of what was inserted. Results append in click order,
''' and each inserted item is followed by a paragraph mark.
''' </summary>
Public Class WordTests
    Private Const ChartA = "chart|Chart A|360|216|=SERIES(Data!$C$1,Data!$B$2:$B$3,Data!$C$2:$C$3,1)|0"

    <Fact>
    Public Sub Selection_goes_to_Word_as_a_range_or_a_chart()
        Dim ribbon = Start(ChartA, "select|A1:C3")
        ribbon.Button2.PerformClick()
        Example.App.Selection = Example.App.ActiveSheet.ChartObjects(1).Chart.ChartArea
        ribbon.Button2.PerformClick()
        ' The range measures 144 x 45: three columns of 48 and three rows of 15, matching the
        ' one-column A1:A3 picture of 48 x 45 further down.
        Assert.Equal("table Data!$A$1:$C$3 at 0,0 size 144 x 45 / ¶ / shape Chart A at 0,0 size 360 x 216 / ¶", Document())
    End Sub

    <Fact>
    Public Sub Each_selection_button_gives_its_paste_kind()
        Dim ribbon = Start("select|A1:C3")
        ' The picture, shape, linked and embedded results appear in click order, and the linked
        ' and embedded pastes come out at 400 x 125 rather than 144 x 45.
        For Each button In {ribbon.Button1, ribbon.Button3, ribbon.Button22, ribbon.Button23}
            button.PerformClick()
        Next
        Assert.Equal("picture Data!$A$1:$C$3 at 0,0 size 144 x 45 / ¶ / shape Data!$A$1:$C$3 at 0,0 size 144 x 45 / ¶ / " &
                     "linked Data!$A$1:$C$3 at 0,0 size 400 x 125 / ¶ / embedded Data!$A$1:$C$3 at 0,0 size 400 x 125 / ¶", Document())
    End Sub

    <Fact>
    Public Sub Published_names_go_to_Word_and_a_blank_cell_gets_no_paste_nor_stops_the_next_paste()
        ' The name on blank E1 leaves only a paragraph mark, and the #REF! name leaves nothing,
        ' yet the later table paste still appears.
        Dim ribbon = Start("name|Pub_Table|=Data!$A$1:$C$3|Pub", "name|Pub_Zz_Empty|=Data!$E$1|Pub", "name|Lost|=#REF!|Pub", "select|A1:C3")
        ribbon.Button39.PerformClick()
        ribbon.Button2.PerformClick()
        Assert.Equal("picture Data!$A$1:$C$3 at 0,0 size 144 x 45 / ¶ / ¶ / table Data!$A$1:$C$3 at 0,0 size 144 x 45 / ¶", Document())
    End Sub

    <Fact>
    Public Sub Comment_flags_break_pages_turn_sections_skip_items_and_captions_name_them_and_the_next_paste_by_its_sheet()
        Dim ribbon = Start("name|A_One|=Data!$A$1:$C$3|Pub", "name|B_Two|=Data!$A$1:$A$3|PicY", "name|C_Three|=Data!$A$1:$C$3|PubNL",
                           "name|D_Four|=Data!$A$1:$C$3|PubNL", "name|E_Five|=Data!$A$1:$C$3|PubNNP", "name|F_Six|=Data!$E$1|Pub",
                           "name|G_Seven|=Data!$A$1:$C$3|PubYLP", "select|A1:C3")
        ' With CheckBox3 on, items get captions taken from the text after the name's underscore,
        ' and the selection paste gets its sheet name, Data.
        ribbon.CheckBox3.PerformClick()
        ribbon.Button41.PerformClick()
        ribbon.Button2.PerformClick()
        Dim table = "table Data!$A$1:$C$3 at 0,0 size 144 x 45"
        ' E_Five and G_Seven leave no output, and F_Six on blank E1 keeps its caption with an
        ' empty paragraph.
        Assert.Equal(String.Join(" / ", "One¶", table, "¶", "break wdPageBreak", "Two¶", "picture Data!$A$1:$A$3 at 0,0 size 48 x 45", "¶",
                                 "break wdSectionBreakNextPage", "orientation wdOrientLandscape", "Three¶", table, "¶", "Four¶", table, "¶",
                                 "break wdSectionBreakNextPage", "orientation wdOrientPortrait", "Six¶", "¶", "Data¶", table, "¶"), Document())
    End Sub

    <Fact>
    Public Sub Published_pivots_go_to_Word_and_one_on_a_protected_sheet_is_reported_and_skipped()
        ' Pivot Z leaves no output, and Pivot L on the protected sheet gives a message instead of
        ' a paste.
        Dim ribbon = Start("pivot|Pivot A|A1:B3|Pub", "pivot|Pivot Z|A1:B3|PubYLP", "select|A1:C3", "sheet|Locked|protected", "pivot|Pivot L|A1:B2|Pub")
        ribbon.CheckBox3.PerformClick()
        ribbon.Button46.PerformClick()
        ribbon.Button1.PerformClick()
        Assert.Equal("Data (Pivot A)¶ / picture Data!$A$1:$B$3 at 0,0 size 96 x 45 / ¶ / Data¶ / picture Data!$A$1:$C$3 at 0,0 size 144 x 45 / ¶", Document())
        Assert.Equal("Pivot L is on a protected sheet... cannot copy", Example.Messages.Single())
    End Sub

    <Fact>
    Public Sub All_charts_of_visible_sheets_go_to_Word_linked()
        ' Chart H sits on a hidden sheet, so only Chart A is pasted, at 400 x 240 rather than its
        ' 360 x 216.
        Dim ribbon = Start(ChartA, "sheet|Hidden|hidden", ChartA.Replace("Chart A", "Chart H"))
        ribbon.Button53.PerformClick()
        Assert.Equal("linked Chart A at 0,0 size 400 x 240 / ¶", Document())
    End Sub
End Class
