' Sends Excel content to Word through Office interop: the current selection, each qualifying
' workbook name, each chart on visible sheets, or each pivot table. Each entry routine puts its
' source on the clipboard, calls openword to attach to or start Word with a document, and hands a
' numeric paste mode to pasteword, which appends breaks, an optional caption and the item at the
' end of the Word selection. The module fields carry per-item settings from the callers into
' pasteword, while mainlandscape keeps the orientation of the section last created so a section
' break is added only when it changes. Option Strict Off allows the late-bound calls on Selection,
' names and the object-typed paste mode.
Option Strict Off
Imports Excel = Microsoft.Office.Interop.Excel
Imports Microsoft.Office.Core
Imports word = Microsoft.Office.Interop.Word

Module CopytoWord


    ''' <summary>
    ''' Paste mode passed to pasteword: 1 bitmap picture, 2 Word table, 3 shape paste, 22 linked OLE
    ''' object, 23 embedded OLE object; the batch routines map the obutton value to it.
    ''' </summary>
    Dim copytype As Integer
    ''' <summary>
    ''' Set per item; when True pasteword starts the item on a new page.
    ''' </summary>
    Dim opagebreak As Boolean
    ''' <summary>
    ''' Requested orientation of the current item, compared in pasteword with mainlandscape.
    ''' </summary>
    Dim olandscape As Boolean
    ''' <summary>
    ''' Orientation of the section pasteword last created; a section break is inserted only when
    ''' olandscape differs from it.
    ''' </summary>
    Dim mainlandscape As Boolean
    ''' <summary>
    ''' Caption typed above the pasted item when word_captions is True.
    ''' </summary>
    Dim header_text As String

    ''' <summary>
    ''' Copies the active selection to the clipboard and pastes it into Word, using the shared
    ''' obutton value as the paste mode.
    ''' </summary>
    Sub handleword()
        activebook = Globals.ThisAddIn.Application.ActiveWorkbook
        activesheet = Globals.ThisAddIn.Application.ActiveSheet
        sheetname = activesheet.Name
        header_text = sheetname
        'check for multiple selection.  Values are collapsed into 1-column range which may not be expected
        If TypeName(Globals.ThisAddIn.Application.Selection) = "Range" AndAlso Globals.ThisAddIn.Application.Selection.Areas.Count > 1 Then
            MsgBox("Select a contiguous range only", vbCritical)
            Exit Sub
        End If

        If TypeName(Globals.ThisAddIn.Application.Selection) = "Range" Then
            rndata = Globals.ThisAddIn.Application.Selection

            rndata.Copy()
        ElseIf TypeName(Globals.ThisAddIn.Application.Selection) = "ChartArea" Then
            Globals.ThisAddIn.Application.Selection.Copy()
            ' For a chart area any mode other than picture becomes shape paste (3); this changes
            ' the shared obutton value, not a local copy.
            If obutton <> 1 Then
                obutton = 3
            End If
        Else
            MsgBox("You can't copy that selection... please try again", vbCritical)
            Exit Sub
        End If


        ' Word is opened after the copy, so the clipboard already holds the item when pasteword
        ' runs.
        openword()

        pasteword(obutton)

        rndata = Nothing
    End Sub

    ''' <summary>
    ''' Appends one item: optional page break, a section break when orientation changes, optional
    ''' caption, the paste unless misspaste is True, then an empty paragraph. The parameter shadows
    ''' the module-level obutton and is compared late-bound with the mode numbers; a value matching
    ''' none of them pastes nothing but still adds breaks and caption.
    ''' </summary>
    Sub pasteword(ByVal obutton As Object)


        ' Collapsing to the end keeps each paste after earlier content instead of replacing a
        ' selected span.
        newword.Selection.Collapse(Direction:=word.WdCollapseDirection.wdCollapseEnd)

        If opagebreak = True Then
            ' With no argument InsertBreak inserts a page break.
            newword.Selection.InsertBreak()
            newword.Selection.Collapse(Direction:=word.WdCollapseDirection.wdCollapseEnd)
            newword.Selection.MoveStart(Unit:=word.WdUnits.wdCharacter, Count:=1)
        End If

        If olandscape <> mainlandscape Then
            ' Orientation is a section property in Word, so a next-page section break is needed
            ' before changing it, or earlier pages would be reoriented too.
            newword.Selection.InsertBreak(Type:=word.WdBreakType.wdSectionBreakNextPage)

            newword.Selection.Collapse(Direction:=word.WdCollapseDirection.wdCollapseEnd)

            newword.Selection.MoveStart(Unit:=word.WdUnits.wdCharacter, Count:=1)
            If olandscape = True Then
                newword.Selection.PageSetup.Orientation = word.WdOrientation.wdOrientLandscape
                ' Recording the new orientation lets a run of landscape items share one section.
                mainlandscape = True
            Else
                newword.Selection.PageSetup.Orientation = word.WdOrientation.wdOrientPortrait
                mainlandscape = False
            End If
        End If
        ' KeepWithNext holds the caption paragraph on the same page as the item after it.
        newword.Selection.Paragraphs.KeepWithNext = True
        'end orientation

        If word_captions = True Then
            newword.Selection.TypeText(header_text & vbCr)
            newword.Selection.Collapse(Direction:=word.WdCollapseDirection.wdCollapseEnd)
            newword.Selection.MoveStart(Unit:=word.WdUnits.wdCharacter, Count:=1)
        End If

        If misspaste = True Then
            'missing data/table, don't paste 
        Else

            If obutton = 1 Then 'paste picture
                newword.Selection.PasteSpecial(Link:=False, _
                     Placement:=word.WdInlineShapeType.wdInlineShapePicture, DisplayAsIcon:=False, _
                     DataType:=word.WdPasteDataType.wdPasteBitmap)
                ' Centers the picture and locks its proportions.
                With newword.Selection.ShapeRange
                    .Align(MsoAlignCmd.msoAlignCenters, True)
                    .LockAspectRatio = MsoTriState.msoTrue
                End With
            End If

            If obutton = 2 Then 'paste table
                newword.Selection.Paste()
                ' Fits the table to the window width, stops rows splitting across pages and marks
                ' the first row as a repeating heading; Resume Next keeps a failure on the heading
                ' step from stopping the run.
                newword.Selection.Tables(1).AutoFitBehavior(word.WdAutoFitBehavior.wdAutoFitWindow)
                With newword.Selection.Tables(1)
                    .Rows.AllowBreakAcrossPages = 0
                    On Error Resume Next
                    .Rows(1).HeadingFormat = True
                    On Error GoTo 0
                End With
            End If

            If obutton = 3 Then 'paste keep source formatting
                newword.Selection.PasteSpecial(DataType:=word.WdPasteDataType.wdPasteShape)
            End If

            If obutton = 22 Then 'paste linked object
                newword.Selection.PasteSpecial(Link:=True, _
                    Placement:=word.WdInlineShapeType.wdInlineShapeLinkedOLEObject, _
                    DataType:=word.WdPasteDataType.wdPasteOLEObject)

                With newword.Selection.ShapeRange
                    .WrapFormat.Type = word.WdWrapType.wdWrapTopBottom
                    .LockAspectRatio = MsoTriState.msoTrue

                    ' With the aspect ratio locked, setting the width to 400 points scales the
                    ' height to match before the object is made inline and centered.
                    .Width = 400
                    .ConvertToInlineShape()
                    .Align(MsoAlignCmd.msoAlignCenters, True)
                End With
            End If

            If obutton = 23 Then 'embedded object push to excel
                newword.Selection.PasteSpecial(Link:=False, _
                Placement:=word.WdInlineShapeType.wdInlineShapeEmbeddedOLEObject, DisplayAsIcon:=False, _
                DataType:=word.WdPasteDataType.wdPasteOLEObject)

                With newword.Selection.ShapeRange
                    .WrapFormat.Type = word.WdWrapType.wdWrapTopBottom
                    .LockAspectRatio = MsoTriState.msoTrue

                    .Width = 400
                    .ConvertToInlineShape()
                    .Align(MsoAlignCmd.msoAlignCenters, True)
                End With
            End If


        End If 'no paste data

        ' Moves past the pasted item and types a paragraph mark so the next call starts on a fresh
        ' line.
        newword.Selection.MoveStart(Unit:=word.WdUnits.wdCharacter, Count:=1)
        newword.Selection.TypeText(vbCr)
        newword.Selection.Collapse(Direction:=word.WdCollapseDirection.wdCollapseEnd)
        Globals.ThisAddIn.Application.Interactive = True


    End Sub


    ''' <summary>
    ''' Points newword at a running Word instance, or a new one, and makes sure a visible document
    ''' exists.
    ''' </summary>
    Sub openword()

        activebook = Globals.ThisAddIn.Application.ActiveWorkbook
        activesheet = Globals.ThisAddIn.Application.ActiveSheet

        On Error Resume Next
        ' GetObject fails when no Word is running; Resume Next swallows that and leaves newword as
        ' it was, so the Nothing test decides whether to start Word.
        newword = GetObject(, "Word.Application")
        On Error GoTo 0

        If newword Is Nothing Then
            newword = New word.Application
        End If

        ' If the held reference does not answer, the Documents call fails and error1 starts a
        ' fresh instance.
        On Error GoTo error1

        If newword.Documents.Count = 0 Then
            newword.Documents.Add()
        End If

        newword.Visible = True
        Exit Sub

error1:
        newword = New word.Application
        If newword.Documents.Count = 0 Then
            newword.Documents.Add()
        End If

        newword.Visible = True
        On Error GoTo 0

    End Sub


    'copy all named range to word
    Sub copy_named_ranges_toword()

        Globals.ThisAddIn.Application.StatusBar = " "

        ' Maps the button code to a paste mode; an unmatched code leaves copytype at its previous
        ' value.
        Select Case obutton
            Case 39
                copytype = 1
            Case 41
                copytype = 2
            Case 42
                copytype = 3
            Case 43 'copy to word linked chart
                copytype = 22
            Case 44 'copy to word embedded
                copytype = 23
        End Select

        ' Saved so a per-name Pic override falls back to the button's mode after each paste.
        Dim currenttype As Integer = copytype

        ' Orientation tracking starts as portrait for this run.
        mainlandscape = False
        openword()
        Dim myname

        For Each myname In Globals.ThisAddIn.Application.ActiveWorkbook.Names

            ' A name qualifies when its reference holds no #REF! or #NAME?, its name has no "!"
            ' unless showautonames is True, and its comment starts with Pub or Pic, or is empty
            ' while incblanks is True; And binds tighter than Or, so only the empty-comment case
            ' depends on incblanks.
            If InStr(1, myname.RefersTo, "#REF!") = 0 And InStr(1, myname.RefersTo, "#NAME?") = 0 AndAlso (showautonames = False And InStr(1, myname.name, "!") = 0 Or showautonames = True) AndAlso (Left(myname.Comment, 3) = "Pub" Or Left(myname.Comment, 3) = "Pic" Or Left(myname.Comment, 3) = "" And incblanks = True) Then

                myname.RefersToRange.Copy

                opagebreak = False
                olandscape = False
                ' A single empty cell counts as missing data: pasteword then writes caption and
                ' breaks but skips the paste.
                If (myname.referstorange.cells.count = 1) And (myname.referstorange.cells(1, 1).text = "") Then
                    misspaste = True
                Else
                    misspaste = False
                End If
                Globals.ThisAddIn.Application.StatusBar = "Processing:  " & myname.name
                sheetname = myname.Name
                ' The caption is read from strval after trim_text is called with the name.
                CopytoPowerPoint.trim_text(sheetname)
                header_text = strval
                ' The comment works as a flag string: characters 1 to 3 Pub or Pic, character 4 Y
                ' for a page break, 5 L for landscape, 6 P to skip pasting. For example "PicYL"
                ' pastes a picture on a new landscape page.
                If Left(myname.Comment, 3) = "Pic" Then
                    copytype = 1 'paste specia picture
                End If

                If Len(myname.comment) > 4 Then
                    If Mid(myname.comment, 5, 1) = "L" Then
                        olandscape = True
                    Else
                        olandscape = False
                    End If
                Else
                    olandscape = False
                End If

                If Len(myname.comment) > 3 Then
                    If Mid(myname.comment, 4, 1) = "Y" Then
                        opagebreak = True
                    End If
                End If
                ' Mid returns an empty string for comments shorter than six characters, so those
                ' are pasted.
                If Mid(myname.comment, 6, 1) <> "P" Then
                    pasteword(copytype)
                End If
                copytype = currenttype
            End If

        Next
        ' Clears the per-item flags; olandscape takes the orientation Word was left in, so a later
        ' single paste adds no section break.
        misspaste = False
        opagebreak = False
        olandscape = mainlandscape

        newPowerpoint = Nothing
        Globals.ThisAddIn.Application.StatusBar = "Processing Complete"
    End Sub


    ''' <summary>
    ''' does not differntiate between chart object and ole charts
    ''' </summary>
    Sub copy_charts_toword()
        activebook = Globals.ThisAddIn.Application.ActiveWorkbook
        activesheet = Globals.ThisAddIn.Application.ActiveSheet
        Dim i As Object

        ' Codes 51, 52 and 3 map to picture, shape and linked modes; any other code keeps copytype
        ' from before.
        Select Case obutton
            Case 51
                copytype = 1
            Case 52
                copytype = 3
            Case 3 'copy to word linked chart
                copytype = 22
        End Select

        openword()

        For Each ActiveWorksheet As Excel.Worksheet In activebook.Worksheets

            If ActiveWorksheet.Visible = Excel.XlSheetVisibility.xlSheetVisible Then
                ActiveWorksheet.Select()
                For i = 1 To ActiveWorksheet.ChartObjects.count

                    If ActiveWorksheet.ChartObjects.count > 0 Then

                        ' Linked mode copies the whole chart object so Word can paste an OLE link;
                        ' other modes copy only the chart area.
                        If copytype = 22 Then
                            ActiveWorksheet.ChartObjects(i).copy()
                        Else
                            ActiveWorksheet.ChartObjects(i).Chart.ChartArea.Copy()
                        End If

                        ' Each chart is captioned with its chart object name.
                        header_text = ActiveWorksheet.ChartObjects(i).name
                        Globals.ThisAddIn.Application.StatusBar = "Processing:  " & ActiveWorksheet.ChartObjects(i).name
                        pasteword(copytype)
                    End If

                Next
            End If
        Next

        Globals.ThisAddIn.Application.StatusBar = "Processing Complete"
    End Sub


    Sub copy_pivots_toword()
        activebook = Globals.ThisAddIn.Application.ActiveWorkbook
        activesheet = Globals.ThisAddIn.Application.ActiveSheet

        ' Codes 46 to 50 map to the five paste modes; any other code keeps copytype from before.
        Select Case obutton
            Case 46
                copytype = 1
            Case 47
                copytype = 2
            Case 48
                copytype = 3
            Case 49 'copy to word linked chart
                copytype = 22
            Case 50
                copytype = 23
        End Select

        Dim currenttype As Integer = copytype

        openword()

        For Each ActiveWorksheet As Excel.Worksheet In activebook.Worksheets
            For Each ActivePivottable As Excel.PivotTable In ActiveWorksheet.PivotTables
                If ActiveWorksheet.PivotTables.count > 0 Then
                    ' Pivot tables on protected sheets are reported and skipped, one message per
                    ' table.
                    If ActiveWorksheet.ProtectContents = True Then
                        MsgBox(ActivePivottable.Name & " is on a protected sheet... cannot copy", vbInformation)

                    ElseIf Left(ActivePivottable.AlternativeText, 3) = "Pub" Or Left(ActivePivottable.AlternativeText, 3) = "Pic" Or Left(ActivePivottable.AlternativeText, 3) = "" And (incblanks = True) Then
                        Globals.ThisAddIn.Application.StatusBar = "Processing:  " & ActivePivottable.Name
                        opagebreak = False
                        If Left(ActivePivottable.AlternativeText, 3) = "Pic" Then
                            copytype = 1 'paste specia picture
                        End If

                        If Len(ActivePivottable.AlternativeText) > 4 Then
                            If Mid(ActivePivottable.AlternativeText, 5, 1) = "L" Then
                                olandscape = True
                            Else
                                olandscape = False
                            End If
                        Else
                            olandscape = False
                        End If

                        If Len(ActivePivottable.AlternativeText) > 3 Then
                            If Mid(ActivePivottable.AlternativeText, 4, 1) = "Y" Then
                                opagebreak = True
                            End If
                        End If
                        ' TableRange2 copies the whole pivot including its page fields.
                        ActivePivottable.TableRange2.Copy()

                        ' For PivotTable1 on sheet Sales the caption is "Sales (PivotTable1)".
                        header_text = ActiveWorksheet.Name & " (" & ActivePivottable.Name & ")"
                        If Mid(ActivePivottable.AlternativeText, 6, 1) <> "P" Then
                            pasteword(copytype)
                        End If
                        copytype = currenttype

                    End If
                End If
            Next
        Next
        opagebreak = False
        ' Leaves olandscape at the orientation Word was left in, so a later single paste adds no
        ' section break.
        olandscape = mainlandscape

        Globals.ThisAddIn.Application.StatusBar = "Processing Complete"
    End Sub

End Module
