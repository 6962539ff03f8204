' Copies Excel content (the current selection, tagged named ranges, pivot tables or charts) onto
' PowerPoint slides. Each entry point puts something on the clipboard and calls open_powerpoint,
' which attaches to or starts PowerPoint and sets opres and ownd. It then calls add_slide, which
' decides whether a new slide is needed and pastes using a numeric paste code.
' position_pasted_shape then places the shape in a grid of onslide cells. The module fields
' firsttime, scount, neednewpage and misspaste carry state from one call to the next, so the two
' batch routines reset firsttime and scount before their loops.
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Excel
Imports Microsoft.Office.Interop.PowerPoint
Imports System.Windows.Forms

Module CopytoPowerPoint
    ''' <summary>
    ''' While True, the next add_slide creates a slide even if the current one has room; add_slide
    ''' clears it and the batch routines set it again.
    ''' </summary>
    Dim firsttime As Boolean = True
    ''' <summary>
    ''' scount counts shapes placed on the current slide: position_pasted_shape adds one, and
    ''' add_slide resets it to 0 when it starts a slide.
    ''' </summary>
    Dim sheetname, oname As String, copytype, scount As Integer, ochart
    Dim pwidth, pheight, swidth, sheight As Integer
    Dim newslide, neednewpage, opagebreak, olandscape, mainlandscape As Boolean
    Dim activeslide
    Dim pptversion As String

    Sub handle_Powerpoint()
        activebook = Globals.ThisAddIn.Application.ActiveWorkbook
        activesheet = Globals.ThisAddIn.Application.ActiveSheet
        sheetname = activesheet.Name
        oname = ""

        On Error Resume Next
        ' A chart selection has no Areas, so only a range is checked. Only a multi-area range is
        ' rejected.
        If TypeName(Globals.ThisAddIn.Application.Selection) = "Range" AndAlso Globals.ThisAddIn.Application.Selection.Areas.Count > 1 Then
            MsgBox("Select a contiguous range only", MsgBoxStyle.Critical)
            Exit Sub
        End If
        On Error GoTo 0
        ' A range is kept in rndata and copied; a chart area is copied directly from the
        ' selection.
        If TypeName(Globals.ThisAddIn.Application.Selection) = "Range" Then
            rndata = Globals.ThisAddIn.Application.Selection
            rndata.Copy()
        ElseIf TypeName(Globals.ThisAddIn.Application.Selection) = "ChartArea" Then
            Globals.ThisAddIn.Application.Selection.Copy()
            ' Charts use code 6 (plain Shapes.Paste) unless code 4 (enhanced metafile) was already
            ' chosen.
            If obutton <> 4 Then
                obutton = 6
                copytype = 6
            End If
        Else
            MsgBox("You can't copy that selection... please try again", MsgBoxStyle.Critical)
            Exit Sub
        End If

        open_powerpoint()
        newslide = True
        add_slide(obutton)
        rndata = Nothing

        ' add_slide switches to slide view for codes 4 and 5, so normal view is restored here;
        ' CutCopyMode 0 ends Excel's copy mode.
        newPowerpoint.ActiveWindow.ViewType = PpViewType.ppViewNormal
        Globals.ThisAddIn.Application.CutCopyMode = 0
    End Sub

    Public Sub open_powerpoint()
        newPowerpoint = Nothing
        activebook = Globals.ThisAddIn.Application.ActiveWorkbook
        activesheet = Globals.ThisAddIn.Application.ActiveSheet

        On Error Resume Next
        ' This attaches to a running PowerPoint. If none is running, the error is ignored and a
        ' new instance is created.
        newPowerpoint = GetObject(, "PowerPoint.Application")
        On Error GoTo 0

        If newPowerpoint Is Nothing Then
            newPowerpoint = New PowerPoint.Application
        End If
        ' msoTrue opens the new presentation in a window, so ActiveWindow exists for ownd.
        If newPowerpoint.Presentations.Count = 0 Then
            newPowerpoint.Presentations.Add(MsoTriState.msoTrue)
            opres = newPowerpoint.ActivePresentation
            ownd = newPowerpoint.ActiveWindow
        Else
            opres = newPowerpoint.ActivePresentation
            ownd = newPowerpoint.ActiveWindow
        End If
        newPowerpoint.Visible = MsoTriState.msoTrue
        newslide = True
    End Sub

    ''' <summary>
    ''' Picks the target slide, then pastes the clipboard with the method chosen by obutton (4, 5,
    ''' 6, 7 or 8; other values paste nothing). Example with onslide 2: the first call is forced
    ''' onto a new slide and the shape becomes item 1. The second call finds scount 1, not 2, so it
    ''' reuses the last slide. The third finds scount 2 and starts a slide.
    ''' </summary>
    Public Sub add_slide(obutton)
        pause(5)
        ownd.Activate()
        ' Forcing scount up to onslide makes the test below treat the current slide as full.
        If neednewpage Then
            scount = onslide
        End If

        newslide = False
        If (scount = onslide) Or (onslide = 1) Then
            newslide = True
            scount = 0
        End If

        If firsttime Then
            firsttime = False
            newslide = True
        End If

        If newslide Then
            opres.Slides.Add(opres.Slides.Count + 1, PpSlideLayout.ppLayoutTitleOnly)
            opres.Application.ActiveWindow.view.GotoSlide(opres.Slides.Count)
            ' The workbook name is recorded only while Justfilename is empty; copy_named_ranges
            ' clears it before each batch.
            If Justfilename = "" Then
                Justfilename = activebook.Name
            End If
            activeslide = opres.Slides(opres.Slides.Count)

            ' With one item per slide, the title placeholder of the Title Only layout takes
            ' sheetname; errors are ignored if the first shape has no text frame.
            If onslide = 1 Then
                On Error Resume Next
                activeslide.Shapes(1).TextFrame.TextRange.Text = sheetname
                On Error GoTo 0
            End If
        Else
            activeslide = opres.Slides(opres.Slides.Count)
        End If

        ' For a blank single-cell name, the slide is chosen but nothing is pasted or positioned,
        ' and scount does not advance.
        If misspaste Then Exit Sub

        pause(2)
        ' Code 4 pastes an enhanced metafile picture in slide view.
        If obutton = 4 Then
            opres.Application.ActiveWindow.ViewType = PpViewType.ppViewSlide
            activeslide.Shapes.PasteSpecial(PpPasteDataType.ppPasteEnhancedMetafile)
        End If

        If obutton = 5 Then
            opres.Application.ActiveWindow.ViewType = PpViewType.ppViewSlide
            ' Code 5 runs PowerPoint's PasteSourceFormatting command, which pastes into the active
            ' view, so slide view is set first.
            newPowerpoint.CommandBars.ExecuteMso("PasteSourceFormatting")
        End If

        If obutton = 6 Then
            activeslide.shapes.paste
            ' DoEvents lets PowerPoint process the paste before the shape count is read.
            System.Windows.Forms.Application.DoEvents()
        End If

        If obutton = 7 Then
            ' Code 7 pastes an OLE object linked to the source; code 8 embeds an unlinked copy.
            activeslide.Shapes.PasteSpecial(PpPasteDataType.ppPasteOLEObject, Link:=True)
        End If

        If obutton = 8 Then
            activeslide.Shapes.PasteSpecial(PpPasteDataType.ppPasteOLEObject, Link:=False)
        End If

        pause(1)

        ' The last shape on the slide is taken to be the one just pasted.
        If activeslide.Shapes.Count > 0 Then
            position_pasted_shape()
        End If
    End Sub

    ''' <summary>
    ''' Sizes and places the last shape inside a margin of 10 points at the sides and 90 at the top,
    ''' in a grid given by onslide. Example for a 960 x 540 slide: sheight 410 and swidth 940. For
    ''' onslide 1 the shape is 940 wide at left 10 and top 90. For onslide 2, items 1 and 2 are 470
    ''' wide at left 10 and 480.
    ''' </summary>
    Private Sub position_pasted_shape()
        pause(2)
        opres.Application.ActiveWindow.Activate()
        opres.Application.ActiveWindow.Panes(1).Activate()

        scount += 1
        pwidth = opres.PageSetup.SlideWidth
        pheight = opres.PageSetup.SlideHeight

        sheight = pheight - 130
        swidth = pwidth - 20

        ' For onslide values other than 1, 2 or 4, the shape stays where it was pasted, but scount
        ' still advances.
        Select Case onslide
            Case 1
                activeslide.Shapes(activeslide.Shapes.Count).LockAspectRatio = True
                activeslide.Shapes(activeslide.Shapes.Count).left = pwidth / 2 - (swidth / 2)
                activeslide.Shapes(activeslide.Shapes.Count).Top = 90
                activeslide.Shapes(activeslide.Shapes.Count).width = swidth

                ' When the width fit makes the shape too tall, its height is capped and it is
                ' centred again, because its width has shrunk.
                If activeslide.Shapes(activeslide.Shapes.Count).height > sheight Then
                    activeslide.Shapes(activeslide.Shapes.Count).lockaspectratio = True
                    activeslide.Shapes(activeslide.Shapes.Count).height = sheight
                    activeslide.Shapes(activeslide.Shapes.Count).left = _
                                opres.PageSetup.SlideWidth / 2 - (activeslide.Shapes(activeslide.Shapes.Count).width / 2)
                End If

            Case 2
                swidth = swidth / 2

                activeslide.Shapes(activeslide.Shapes.Count).lockaspectratio = True
                activeslide.Shapes(activeslide.Shapes.Count).left = 10 + ((scount - 1) * swidth)
                activeslide.Shapes(activeslide.Shapes.Count).Top = 90
                activeslide.Shapes(activeslide.Shapes.Count).width = swidth

                If activeslide.Shapes(activeslide.Shapes.Count).height > sheight Then
                    activeslide.Shapes(activeslide.Shapes.Count).lockaspectratio = True
                    activeslide.Shapes(activeslide.Shapes.Count).height = sheight
                End If

            Case 4
                swidth = swidth / 2
                sheight = sheight / 2

                activeslide.Shapes(activeslide.Shapes.Count).lockaspectratio = True
                ' With four per slide the shape is only shrunk, never enlarged, to fit a cell of
                ' half the width and half the height.
                If activeslide.Shapes(activeslide.Shapes.Count).width > swidth Then
                    activeslide.Shapes(activeslide.Shapes.Count).lockaspectratio = True
                    activeslide.Shapes(activeslide.Shapes.Count).width = swidth
                End If
                If activeslide.Shapes(activeslide.Shapes.Count).height > sheight Then
                    activeslide.Shapes(activeslide.Shapes.Count).lockaspectratio = True
                    activeslide.Shapes(activeslide.Shapes.Count).height = sheight
                End If

                ' Cells run left to right, then top to bottom. On a 960 x 540 slide the cells are
                ' 470 x 205: item 3 sits at left 10, top 295, and item 4 at left 480, top 295.
                If scount = 1 Or scount = 3 Then activeslide.Shapes(activeslide.Shapes.Count).left = 10
                If scount < 3 Then activeslide.Shapes(activeslide.Shapes.Count).top = 90
                If scount = 2 Or scount = 4 Then activeslide.Shapes(activeslide.Shapes.Count).left = 10 + swidth
                If scount > 2 Then activeslide.Shapes(activeslide.Shapes.Count).Top = 90 + sheight
        End Select
        pause(1)
    End Sub

    ''' <summary>
    ''' Copies every workbook name that passes the tag filter to PowerPoint, one add_slide per name.
    ''' The name's comment is the tag: "Pub" or "Pic" first, "W" sixth to skip pasting, and "S"
    ''' seventh to start a new slide.
    ''' </summary>
    Public Sub copy_named_ranges()
        Globals.ThisAddIn.Application.StatusBar = " "
        firsttime = True
        scount = 0
        Justfilename = ""

        ' Maps the pressed button to a paste code, e.g. 30 to 7 (linked OLE); unknown buttons fall
        ' back to 4 (picture).
        Select Case obutton
            Case 27
                copytype = 4
            Case 28
                copytype = 6
            Case 29
                copytype = 6
            Case 30
                copytype = 7
            Case 31
                copytype = 8
            Case Else
                copytype = 4
        End Select

        ' currenttype keeps the batch's code so a "Pic" tag can switch one name to code 4 and be
        ' undone afterwards.
        Dim currenttype = copytype
        open_powerpoint()
        ' Before version 15, code 6 is replaced by 5, so PasteSourceFormatting is used instead of
        ' Shapes.Paste.
        If newPowerpoint.Version < 15 Then
            If copytype = 6 Then copytype = 5
            If currenttype = 6 Then currenttype = 5
        End If

        For Each oname As Object In Globals.ThisAddIn.Application.ActiveWorkbook.Names
            Globals.ThisAddIn.Application.CutCopyMode = 0
            ' And binds tighter than Or, so sheet-level names (containing "!") pass only when
            ' showautonames is True. Untagged names pass only when incblanks is True, and names
            ' referring to #REF! or #NAME? are always skipped.
            If InStr(1, oname.RefersTo, "#REF!") = 0 And InStr(1, oname.RefersTo, "#NAME?") = 0 AndAlso (showautonames = False And InStr(1, oname.name, "!") = 0 Or showautonames = True) _
                AndAlso (Left(oname.Comment, 3) = "Pub" Or Left(oname.Comment, 3) = "Pic" Or Left(oname.Comment, 3) = "" And incblanks = True) Then
                If Mid(oname.Comment, 7, 1) = "S" Then
                    neednewpage = True
                Else
                    neednewpage = False
                End If

                oname.RefersToRange.Copy()
                ' A name covering one empty cell sets misspaste, so add_slide moves to its slide
                ' without pasting.
                If oname.referstorange.cells.count = 1 And oname.referstorange.cells(1, 1).text = "" Then
                    misspaste = True
                Else
                    misspaste = False
                End If

                ' The slide title comes from the name: text before the first underscore is dropped
                ' and the remaining underscores become spaces.
                sheetname = oname.Name
                trim_text(sheetname)
                sheetname = strval

                Globals.ThisAddIn.Application.StatusBar = "Processing:  " & oname.name

                If Left(oname.Comment, 3) = "Pic" Then
                    copytype = 4
                End If

                ' A "W" in position 6 leaves the range copied but calls no add_slide; copytype is
                ' restored either way.
                If Mid(oname.comment, 6, 1) <> "W" Then add_slide(copytype)
                copytype = currenttype
            End If
        Next oname
        misspaste = False
        neednewpage = False

        Globals.ThisAddIn.Application.StatusBar = "Processing Complete"
        newPowerpoint.ActiveWindow.ViewType = PpViewType.ppViewNormal
        activeslide = Nothing
        Globals.ThisAddIn.Application.CutCopyMode = 0
    End Sub

    ''' <summary>
    ''' Writes its result to strval, not to str, which is passed ByVal. Example: "Pub_Sales_Q1" has
    ''' its first underscore at 4, so Right keeps 8 characters, "Sales_Q1", which becomes "Sales
    ''' Q1". With no underscore, pos is 0 and the whole trimmed string is kept.
    ''' </summary>
    Public Sub trim_text(ByVal str As String)
        Dim pos As Integer
        Dim j As Integer
        pos = InStr(1, str, "_", vbTextCompare)
        strval = Trim(Right(str, Len(str) - pos))

        For j = 1 To Len(strval)
            If Mid(strval, j, 1) = "_" Then
                strval = Left(strval, j - 1) & " " & Right(strval, Len(strval) - j)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Deletes each workbook name whose definition contains #REF!, showing each name on the status
    ''' bar.
    ''' </summary>
    Public Sub DeleteBadRefs_new()
        For Each NamedRangeRef As Object In Globals.ThisAddIn.Application.ActiveWorkbook.Names
            If InStr(1, NamedRangeRef.RefersTo, "#REF!") > 0 Then
                Globals.ThisAddIn.Application.StatusBar = "Deleting bad name reference (Range definition no longer exists) - " & NamedRangeRef.Name
                NamedRangeRef.Delete()
                Dim i As Integer
                For i = 1 To 50
                Next
            End If
        Next NamedRangeRef
        Globals.ThisAddIn.Application.StatusBar = "Processing Complete"
    End Sub

    ''' <summary>
    ''' buttonpressed 1 copies tagged pivot tables from each sheet that has any; 2 copies every
    ''' chart object on each visible sheet. The paste code comes from obutton, not from
    ''' buttonpressed.
    ''' </summary>
    Public Sub CreatePowerPoint_pivots(ByVal buttonpressed)
        firsttime = True
        newslide = True
        scount = 0

        activebook = Globals.ThisAddIn.Application.ActiveWorkbook
        activesheet = Globals.ThisAddIn.Application.ActiveSheet

        Select Case obutton
            Case 33
                copytype = 4
            Case 34
                copytype = 5
            Case 35
                copytype = 6
            Case 36
                copytype = 7
            Case 37
                copytype = 8
            Case 38
                copytype = 4
            Case 40
                copytype = 6
            Case 42
                copytype = 7
            Case Else
                copytype = 4
        End Select

        Dim currenttype = copytype
        open_powerpoint()

        Dim sheet As Excel.Worksheet
        Dim i As Integer

        For Each sheet In activebook.Worksheets
            If sheet.PivotTables.count > 0 Then
                Globals.ThisAddIn.Application.CutCopyMode = 0
                ' The sheet is selected before its pivot tables are copied.
                sheet.Select()
                If buttonpressed = 1 Then 'do pivot tables
                    For Each pivot As Object In sheet.PivotTables
                        If sheet.PivotTables.count > 0 Then
                            ' Pivots on sheets with protected contents are reported and skipped.
                            If sheet.ProtectContents Then
                                MsgBox(pivot.name & " is on a protected sheet... cannot copy", MsgBoxStyle.Information)
                            ElseIf Left(pivot.AlternativeText, 3) = "Pub" Or Left(pivot.AlternativeText, 3) = "Pic" Or _
                                     (Left(pivot.AlternativeText, 3) = "" And incblanks = True) Then
                                Globals.ThisAddIn.Application.StatusBar = "Processing:  " & pivot.name
                                If Left(pivot.AlternativeText, 3) = "Pic" Then
                                    copytype = 4
                                End If
                                ' Alternative-text tags: character 4 "Y" sets opagebreak (never
                                ' cleared here), 5 "L" sets olandscape, 6 "W" skips the slide, and
                                ' 7 "S" forces a new slide.
                                If Mid(pivot.AlternativeText, 7, 1) = "S" Then
                                    neednewpage = True
                                Else
                                    neednewpage = False
                                End If

                                If Len(pivot.AlternativeText) > 4 Then
                                    If Mid(pivot.AlternativeText, 5, 1) = "L" Then
                                        olandscape = True
                                    Else
                                        olandscape = False
                                    End If
                                Else
                                    olandscape = False
                                End If

                                If Len(pivot.AlternativeText) > 3 Then
                                    If Mid(pivot.AlternativeText, 4, 1) = "Y" Then
                                        opagebreak = True
                                    End If
                                End If

                                ' TableRange2 covers the whole pivot, including its page-field
                                ' area.
                                pivot.TableRange2.Copy()
                                sheetname = sheet.Name & " (" & pivot.Name & ")"
                                If Mid(pivot.AlternativeText, 6, 1) <> "W" Then add_slide(copytype)
                                copytype = currenttype
                            End If
                        End If
                    Next pivot
                End If
            End If

            ' This runs for every sheet, with or without pivot tables, and charts get no tag
            ' check, so every chart on a visible sheet is pasted.
            If buttonpressed = 2 Then
                If sheet.Visible = Excel.XlSheetVisibility.xlSheetVisible Then
                    For i = 1 To sheet.ChartObjects.count
                        If sheet.ChartObjects.count > 0 Then
                            Globals.ThisAddIn.Application.CutCopyMode = 0
                            sheet.ChartObjects(i).copy()
                            sheetname = sheet.Name & sheet.ChartObjects(i).name
                            Globals.ThisAddIn.Application.StatusBar = "Processing:  " & sheet.Name
                            add_slide(copytype)
                        End If
                    Next
                End If
            End If

        Next sheet
        neednewpage = False

        Globals.ThisAddIn.Application.StatusBar = "Processing Complete"
        newPowerpoint.ActiveWindow.ViewType = PpViewType.ppViewNormal
        Globals.ThisAddIn.Application.CutCopyMode = 0
    End Sub

    ''' <summary>
    ''' Treats a first clipboard format of -1 as an empty clipboard.
    ''' </summary>
    Public Function ClipboardEmpty()
        Return Globals.ThisAddIn.Application.ClipboardFormats(1) = -1
    End Function

    ''' <summary>
    ''' Busy-waits by counting to 100 million per unit, so the delay depends on CPU speed and
    ''' Windows messages are not processed meanwhile.
    ''' </summary>
    Public Sub pause(ByVal number_of_times As Integer)
        Dim i, counter As Integer
        For counter = 1 To number_of_times
            For i = 1 To 100000000
            Next
        Next
    End Sub

End Module
