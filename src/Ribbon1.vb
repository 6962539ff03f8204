''' <summary>
''' The add-in's ribbon tab. Each click first checks the licence level for its control
''' (checkversion) and goes on only when buttonyn is True.
''' </summary>
Public Class Ribbon1
    Inherits RibbonBase

    Friend WithEvents Group5 As New RibbonGroup With {.Name = "Group5"}
    ''' <summary>
    ''' Each button's Name must stay "Button" followed by its number: permitted reads the number
    ''' from the seventh character on and stores it in obutton, which is how buttons that share one
    ''' handler pass different values to the routine they call.
    ''' </summary>
    Friend WithEvents Button1 As New RibbonButton With {.Name = "Button1"}
    Friend WithEvents Button2 As New RibbonButton With {.Name = "Button2"}
    Friend WithEvents Button3 As New RibbonButton With {.Name = "Button3"}
    Friend WithEvents Button4 As New RibbonButton With {.Name = "Button4"}
    Friend WithEvents Button5 As New RibbonButton With {.Name = "Button5"}
    Friend WithEvents Button6 As New RibbonButton With {.Name = "Button6"}
    Friend WithEvents Button7 As New RibbonButton With {.Name = "Button7"}
    Friend WithEvents Button8 As New RibbonButton With {.Name = "Button8"}
    Friend WithEvents Button9 As New RibbonButton With {.Name = "Button9"}
    Friend WithEvents Button10 As New RibbonButton With {.Name = "Button10"}
    Friend WithEvents Button11 As New RibbonButton With {.Name = "Button11"}
    Friend WithEvents Button12 As New RibbonButton With {.Name = "Button12"}
    Friend WithEvents Button13 As New RibbonButton With {.Name = "Button13"}
    Friend WithEvents Button14 As New RibbonButton With {.Name = "Button14"}
    Friend WithEvents Button15 As New RibbonButton With {.Name = "Button15"}
    Friend WithEvents Button16 As New RibbonButton With {.Name = "Button16"}
    Friend WithEvents Button17 As New RibbonButton With {.Name = "Button17"}
    Friend WithEvents Button18 As New RibbonButton With {.Name = "Button18"}
    Friend WithEvents Button19 As New RibbonButton With {.Name = "Button19"}
    Friend WithEvents Button20 As New RibbonButton With {.Name = "Button20"}
    Friend WithEvents Button21 As New RibbonButton With {.Name = "Button21"}
    Friend WithEvents Button22 As New RibbonButton With {.Name = "Button22"}
    Friend WithEvents Button23 As New RibbonButton With {.Name = "Button23"}
    Friend WithEvents Button24 As New RibbonButton With {.Name = "Button24"}
    Friend WithEvents Button27 As New RibbonButton With {.Name = "Button27"}
    Friend WithEvents Button28 As New RibbonButton With {.Name = "Button28"}
    Friend WithEvents Button29 As New RibbonButton With {.Name = "Button29"}
    Friend WithEvents Button30 As New RibbonButton With {.Name = "Button30"}
    Friend WithEvents Button31 As New RibbonButton With {.Name = "Button31"}
    Friend WithEvents Button32 As New RibbonButton With {.Name = "Button32"}
    Friend WithEvents Button33 As New RibbonButton With {.Name = "Button33"}
    Friend WithEvents Button34 As New RibbonButton With {.Name = "Button34"}
    Friend WithEvents Button35 As New RibbonButton With {.Name = "Button35"}
    Friend WithEvents Button36 As New RibbonButton With {.Name = "Button36"}
    Friend WithEvents Button37 As New RibbonButton With {.Name = "Button37"}
    Friend WithEvents Button38 As New RibbonButton With {.Name = "Button38"}
    Friend WithEvents Button39 As New RibbonButton With {.Name = "Button39"}
    Friend WithEvents Button40 As New RibbonButton With {.Name = "Button40"}
    Friend WithEvents Button41 As New RibbonButton With {.Name = "Button41"}
    Friend WithEvents Button42 As New RibbonButton With {.Name = "Button42"}
    Friend WithEvents Button43 As New RibbonButton With {.Name = "Button43"}
    Friend WithEvents Button44 As New RibbonButton With {.Name = "Button44"}
    Friend WithEvents Button45 As New RibbonButton With {.Name = "Button45"}
    Friend WithEvents Button46 As New RibbonButton With {.Name = "Button46"}
    Friend WithEvents Button47 As New RibbonButton With {.Name = "Button47"}
    Friend WithEvents Button48 As New RibbonButton With {.Name = "Button48"}
    Friend WithEvents Button49 As New RibbonButton With {.Name = "Button49"}
    Friend WithEvents Button50 As New RibbonButton With {.Name = "Button50"}
    Friend WithEvents Button51 As New RibbonButton With {.Name = "Button51"}
    Friend WithEvents Button52 As New RibbonButton With {.Name = "Button52"}
    Friend WithEvents Button53 As New RibbonButton With {.Name = "Button53"}
    ''' <summary>
    ''' CheckBox1 to CheckBox3 show showautonames, incblanks and word_captions in that order;
    ''' Ribbon1_Load sets them from the saved settings and their Click handlers write the state
    ''' back.
    ''' </summary>
    Friend WithEvents CheckBox1 As New RibbonCheckBox With {.Name = "CheckBox1"}
    Friend WithEvents CheckBox2 As New RibbonCheckBox With {.Name = "CheckBox2"}
    Friend WithEvents CheckBox3 As New RibbonCheckBox With {.Name = "CheckBox3"}

    ''' <summary>
    ''' Runs when the ribbon loads: copies four saved settings into the variables that the handlers
    ''' below change, then shows three of them on the check boxes. onslide has no check box; in this
    ''' class only ItemsPerSlide_Click changes it.
    ''' </summary>
    Private Sub Ribbon1_Load(ByVal sender As Object, ByVal e As RibbonUIEventArgs) Handles MyBase.Load
        showautonames = My.Settings.Autonamesyn
        incblanks = My.Settings.Includeblanksyn
        word_captions = My.Settings.word_includename
        onslide = My.Settings.pptqty
        CheckBox1.Checked = showautonames
        CheckBox2.Checked = incblanks
        CheckBox3.Checked = word_captions
    End Sub

    ''' <summary>
    ''' Checks the control's licence level; when it may run, obutton takes the number given, or
    ''' else the number in the control's name.
    ''' </summary>
    Private Function permitted(ByVal control As RibbonControl, Optional ByVal number As Integer = 0) As Boolean
        ' checkversion has to run first, because it leaves its verdict for this control in
        ' buttonyn, which this function then reads and returns.
        checkversion(control)
        ' Mid counts from 1, so position 7 skips the six letters of "Button": "Button27" gives 27.
        ' A number of 0 means "use the name", so 0 itself can never be forced. A control whose
        ' name does not end in digits must be given a number, or CInt throws. obutton keeps its
        ' old value when the check fails.
        If buttonyn Then obutton = If(number = 0, CInt(Mid(control.Name, 7)), number)
        Return buttonyn
    End Function

    ''' <summary>
    ''' The five buttons share one routine and differ only in obutton: a click on Button22, for
    ''' example, sets obutton to 22 before handleword runs.
    ''' </summary>
    Private Sub SelectionToWord_Click(ByVal sender As Object, ByVal e As RibbonControlEventArgs) Handles Button1.Click, Button2.Click, Button3.Click, Button22.Click, Button23.Click
        If permitted(sender) Then handleword()
    End Sub

    ''' <summary>
    ''' Here obutton ends up as 4 to 8, according to the button clicked, before handle_Powerpoint
    ''' runs.
    ''' </summary>
    Private Sub SelectionToPowerPoint_Click(ByVal sender As Object, ByVal e As RibbonControlEventArgs) Handles Button4.Click, Button5.Click, Button6.Click, Button7.Click, Button8.Click
        If permitted(sender) Then handle_Powerpoint()
    End Sub

    ''' <summary>
    ''' Button27 to Button31 reach copy_named_ranges with obutton set to 27 to 31.
    ''' </summary>
    Private Sub NamesToPowerPoint_Click(ByVal sender As Object, ByVal e As RibbonControlEventArgs) Handles Button27.Click, Button28.Click, Button29.Click, Button30.Click, Button31.Click
        If permitted(sender) Then copy_named_ranges()
    End Sub

    ''' <summary>
    ''' Pivot and chart buttons call the same routine and are told apart by its argument: 1 here,
    ''' and 2 for Button38 and Button40. obutton still carries the button's own number.
    ''' </summary>
    Private Sub PivotsToPowerPoint_Click(ByVal sender As Object, ByVal e As RibbonControlEventArgs) Handles Button33.Click, Button34.Click, Button35.Click, Button36.Click, Button37.Click
        If permitted(sender) Then CreatePowerPoint_pivots(1)
    End Sub

    Private Sub ChartsToPowerPoint_Click(ByVal sender As Object, ByVal e As RibbonControlEventArgs) Handles Button38.Click, Button40.Click
        If permitted(sender) Then CreatePowerPoint_pivots(2)
    End Sub

    ''' <summary>
    ''' Button39 belongs to this group, so obutton here can be 39, 41, 42, 43 or 44, while Button40
    ''' goes to ChartsToPowerPoint instead.
    ''' </summary>
    Private Sub NamesToWord_Click(ByVal sender As Object, ByVal e As RibbonControlEventArgs) Handles Button39.Click, Button41.Click, Button42.Click, Button43.Click, Button44.Click
        If permitted(sender) Then copy_named_ranges_toword()
    End Sub

    Private Sub PivotsToWord_Click(ByVal sender As Object, ByVal e As RibbonControlEventArgs) Handles Button46.Click, Button47.Click, Button48.Click, Button49.Click, Button50.Click
        If permitted(sender) Then copy_pivots_toword()
    End Sub

    ''' <summary>
    ''' Button51 and Button52 give obutton 51 or 52; Button53 below reaches the same routine with 3.
    ''' </summary>
    Private Sub ChartsToWord_Click(ByVal sender As Object, ByVal e As RibbonControlEventArgs) Handles Button51.Click, Button52.Click
        If permitted(sender) Then copy_charts_toword()
    End Sub

    ' Linked charts: copy_charts_toword reads obutton 3 as the linked case.
    Private Sub Button53_Click(ByVal sender As Object, ByVal e As RibbonControlEventArgs) Handles Button53.Click
        ' The control is passed directly rather than sender, and the explicit 3 overrides the
        ' name, so obutton becomes 3 and not 53.
        If permitted(Button53, 3) Then copy_charts_toword()
    End Sub

    ''' <summary>
    ''' Unlike the grouped handlers, this one and the others down to Button24 call checkversion
    ''' themselves and never set obutton. obutton therefore still holds the number from the last
    ''' permitted grouped click.
    ''' </summary>
    Private Sub Button9_Click(ByVal sender As Object, ByVal e As RibbonControlEventArgs) Handles Button9.Click
        checkversion(Button9)
        If buttonyn Then DeleteBadRefs_new()
    End Sub

    Private Sub Button10_Click(ByVal sender As Object, ByVal e As RibbonControlEventArgs) Handles Button10.Click
        checkversion(Button10)
        If buttonyn Then AttachLabelsToPoints()
    End Sub

    Private Sub Button11_Click(ByVal sender As Object, ByVal e As RibbonControlEventArgs) Handles Button11.Click
        checkversion(Button11)
        If buttonyn Then RemoveLinesandSetColors()
    End Sub

    Private Sub Button12_Click(ByVal sender As Object, ByVal e As RibbonControlEventArgs) Handles Button12.Click
        checkversion(Button12)
        If buttonyn Then checkforupdates(False)
    End Sub

    Private Sub Button13_Click(ByVal sender As Object, ByVal e As RibbonControlEventArgs) Handles Button13.Click
        checkversion(Button13)
        If buttonyn Then callupdatecheck()
    End Sub

    Private Sub Button24_Click(ByVal sender As Object, ByVal e As RibbonControlEventArgs) Handles Button24.Click
        checkversion(Button24)
        If buttonyn Then checkforadds()
    End Sub

    ' Items a slide: 1, 2 or 4.
    Private Sub ItemsPerSlide_Click(ByVal sender As Object, ByVal e As RibbonControlEventArgs) Handles Button14.Click, Button15.Click, Button16.Click
        ' The clicked button arrives as sender, so each of the three buttons is checked at its own
        ' licence level.
        checkversion(sender)
        If buttonyn Then
            ' Button14 gives 1, Button15 gives 2, and any other sender, which here can only be
            ' Button16, gives 4.
            onslide = If(sender Is Button14, 1, If(sender Is Button15, 2, 4))
            ' Saving makes the choice last across sessions, because Ribbon1_Load reads pptqty back
            ' into onslide. When the check fails, nothing is stored and onslide keeps its old
            ' value.
            My.Settings.pptqty = onslide
            My.Settings.Save()
        End If
    End Sub

    ''' <summary>
    ''' The ribbon has already toggled the box when Click fires, so Checked holds the new state.
    ''' When the check fails, the variable and the saved setting keep the old value while the box
    ''' shows the new one, until Ribbon1_Load sets it again from the setting.
    ''' </summary>
    Private Sub CheckBox1_Click(ByVal sender As Object, ByVal e As RibbonControlEventArgs) Handles CheckBox1.Click
        checkversion(CheckBox1)
        If buttonyn Then
            showautonames = CheckBox1.Checked
            My.Settings.Autonamesyn = showautonames
            My.Settings.Save()
        End If
    End Sub

    ''' <summary>
    ''' Same pattern as CheckBox1, for incblanks and the Includeblanksyn setting.
    ''' </summary>
    Private Sub CheckBox2_Click(ByVal sender As Object, ByVal e As RibbonControlEventArgs) Handles CheckBox2.Click
        checkversion(CheckBox2)
        If buttonyn Then
            incblanks = CheckBox2.Checked
            My.Settings.Includeblanksyn = incblanks
            My.Settings.Save()
        End If
    End Sub

    ''' <summary>
    ''' Same pattern, for word_captions; its setting is named word_includename, not after the
    ''' variable.
    ''' </summary>
    Private Sub CheckBox3_Click(ByVal sender As Object, ByVal e As RibbonControlEventArgs) Handles CheckBox3.Click
        checkversion(CheckBox3)
        If buttonyn Then
            word_captions = CheckBox3.Checked
            My.Settings.word_includename = word_captions
            My.Settings.Save()
        End If
    End Sub
End Class
