''' <summary>
''' Drives the ribbon's PowerPoint exports and compares each slide of the newest presentation, as
''' Host.Slides lists it, shape by shape with kind, source, position and size. Slides reads only the
''' last PowerPoint instance, so a second click in one test is checked on its own slides alone. The
''' expected sizes show each pasted item keeping its aspect ratio while it is fitted into a whole
''' slide, a half or a quarter. SelectionTests checks the selections that Button4 and Button1
''' refuse.
''' </summary>
Public Class PowerPointTests
    ''' <summary>
    ''' The chart pasted at full height keeps the ratio of 360 to 216: 683.3 x 410 is 360 x 216
    ''' scaled by 410 / 216.
    ''' </summary>
    Private Const ChartA = "chart|Chart A|360|216|=SERIES(Data!$C$1,Data!$B$2:$B$3,Data!$C$2:$C$3,1)|0"

    <Fact>
    Public Sub Selection_goes_to_a_titled_slide_as_a_range_or_a_chart()
        Dim ribbon = Start(ChartA, "select|A1:C3")
        ribbon.Button4.PerformClick()
        ' A range selection gives one slide titled with its sheet name, with a picture 700 wide at
        ' left 10.
        Assert.Equal({"title Data | picture Data!$A$1:$C$3 at 10,90 size 700 x 218.8"}, Slides())

        Example.App.Selection = Example.App.ActiveSheet.ChartObjects(1).Chart.ChartArea
        ribbon.Button5.PerformClick()
        Assert.Equal({"title Data | shape Chart A at 18.3,90 size 683.3 x 410"}, Slides())
    End Sub

    <Fact>
    Public Sub Published_names_go_one_a_slide_and_a_blank_cell_gets_only_its_title()
        Dim ribbon = Start("name|Pub_Table|=Data!$A$1:$C$3|Pub", "name|Pub_Empty|=Data!$E$1|Pub")
        ribbon.Button27.PerformClick()
        ' The title is the text after the underscore, and a name on a blank cell still gets a
        ' slide, with nothing pasted on it.
        Assert.Equal({"title Empty", "title Table | picture Data!$A$1:$C$3 at 10,90 size 700 x 218.8"}, Slides())
        Assert.Equal("Processing Complete", Example.App.StatusBar)
    End Sub

    <Fact>
    Public Sub Names_qualify_by_reference_scope_and_comment()
        Dim ribbon = Start("name|A_Pub|=Data!$A$1|Pub", "name|B_Pic|=Data!$A$2|Pic", "name|C_Blank|=Data!$A$3|",
                           "name|D_Other|=Data!$B$1|Other", "name|E_Ref|=#REF!|Pub", "name|F_Name|=#NAME?|Pub",
                           "name|Data!G_Local|=Data!$B$2|Pub")
        ribbon.Button27.PerformClick()
        Assert.Equal({"title Pub", "title Pic"}, Slides().Select(Function(s) s.Split("|"c)(0).Trim()))

        ribbon.CheckBox1.PerformClick()
        ribbon.CheckBox2.PerformClick()
        ribbon.Button27.PerformClick()
        ' With both check boxes on, the name with an empty comment and the sheet-scoped name are
        ' added, while the Other comment and the broken references still stay out.
        Assert.Equal({"title Pub", "title Pic", "title Blank", "title Local"}, Slides().Select(Function(s) s.Split("|"c)(0).Trim()))
    End Sub

    <Fact>
    Public Sub Comment_flags_force_a_picture_skip_an_item_or_start_a_slide_two_a_slide()
        Dim ribbon = Start("name|A|=Data!$A$1:$C$3|Pub", "name|B|=Data!$A$1:$A$3|Pic", "name|C|=Data!$B$1:$C$3|Pub",
                           "name|D|=Data!$A$1|PubNNW", "name|E|=Data!$A$2:$C$2|PubNNNS")
        ribbon.Button15.PerformClick()
        ribbon.Button28.PerformClick()
        ' Two a slide puts items 350 wide at left 10 and 360, so the range's height halves from
        ' 218.8 to 109.4; Pic makes B a picture, NNW drops D, and NNNS puts E on a third slide
        ' instead of beside C.
        Assert.Equal({"title  | table Data!$A$1:$C$3 at 10,90 size 350 x 109.4 | picture Data!$A$1:$A$3 at 360,90 size 350 x 328.1",
                      "title  | table Data!$B$1:$C$3 at 10,90 size 350 x 164.1",
                      "title  | table Data!$A$2:$C$2 at 10,90 size 350 x 36.5"}, Slides())
    End Sub

    <Fact>
    Public Sub Four_a_slide_fill_the_quarters_in_order_shrunk_to_fit()
        Dim ribbon = Start("name|A|=Data!$A$1:$H$30|Pub", "name|B|=Data!$A$1:$H$30|Pub", "name|C|=Data!$A$1:$H$30|Pub",
                           "name|D|=Data!$A$1:$H$30|Pub", "name|E|=Data!$A$1:$H$30|Pub")
        ribbon.Button16.PerformClick()
        ribbon.Button27.PerformClick()
        ' The quarter tops 90 and 295 leave 205 of height, which the tall A1:H30 picture fills, so
        ' its width shrinks to 174.9; the fifth name starts a second slide.
        Dim quarter = "picture Data!$A$1:$H$30 at {0},{1} size 174.9 x 205"
        Assert.Equal({String.Join(" | ", "title ", String.Format(quarter, 10, 90), String.Format(quarter, 360, 90), String.Format(quarter, 10, 295), String.Format(quarter, 360, 295)),
                      "title  | " & String.Format(quarter, 10, 90)}, Slides())
    End Sub

    <Fact>
    Public Sub Published_pivots_go_to_slides_and_one_on_a_protected_sheet_is_reported_and_skipped()
        Dim ribbon = Start("pivot|Pivot A|A1:B3|Pub", "pivot|Pivot B|A1:B3|Other", "sheet|Locked|protected", "pivot|Pivot L|A1:B2|Pub")
        ribbon.Button33.PerformClick()
        ' Only the Pub pivot goes; Pivot L, on a protected sheet, gives one message and no slide.
        Assert.Equal({"title Data (Pivot A) | picture Data!$A$1:$B$3 at 10,90 size 700 x 328.1"}, Slides())
        Assert.Equal("Pivot L is on a protected sheet... cannot copy", Example.Messages.Single())
    End Sub

    <Fact>
    Public Sub All_charts_of_visible_sheets_go_to_slides_whatever_flag_the_run_before_ended_on()
        Dim ribbon = Start("name|Last|=Data!$A$1:$C$3|PubNNNS", "pivot|Pivot S|A1:B3|PubNNNS", ChartA, ChartA.Replace("Chart A", "Chart B"),
                           "sheet|Hidden|hidden", ChartA.Replace("Chart A", "Chart H"))
        ribbon.Button40.PerformClick()
        ' Chart H is on a hidden sheet and is left out; each title is the sheet name joined to the
        ' chart name.
        Assert.Equal({"title DataChart A | shape Chart A at 18.3,90 size 683.3 x 410", "title DataChart B | shape Chart B at 18.3,90 size 683.3 x 410"}, Slides())

        Dim twoCharts = {"title  | shape Chart A at 10,90 size 350 x 210 | shape Chart B at 360,90 size 350 x 210"}
        ribbon.Button15.PerformClick()
        ribbon.Button27.PerformClick()
        ribbon.Button40.PerformClick()
        ' Runs whose last item carries NNNS, Button27's here and Button33's below, do not make
        ' Button40 split the two charts over two slides.
        Assert.Equal(twoCharts, Slides())
        ribbon.Button33.PerformClick()
        ribbon.Button40.PerformClick()
        Assert.Equal(twoCharts, Slides())
    End Sub
End Class

Public Class SelectionTests
    <Fact>
    Public Sub A_selection_of_several_areas_or_of_neither_range_nor_chart_is_refused()
        Dim ribbon = Start("select|A1:A2,C1:C2")
        ribbon.Button4.PerformClick()
        ribbon.Button1.PerformClick()
        Example.App.Selection = Example.App.ActiveSheet
        ribbon.Button4.PerformClick()
        ribbon.Button1.PerformClick()
        Dim refused = "You can't copy that selection... please try again"
        ' Messages arrive in click order, one per click for each refused case, and no Word is
        ' started.
        Assert.Equal({"Select a contiguous range only", "Select a contiguous range only", refused, refused}, Example.Messages)
        Assert.Null(newword)
    End Sub
End Class
