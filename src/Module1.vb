Imports Microsoft.Office.Interop
Imports System.Globalization
Imports System.Net
Imports System.IO
Imports System.Windows.Forms

''' <summary>
''' Checks the add-in's licence at start-up through an external licensing library and falls back to
''' a locally stored unlock code when that licence is invalid. The result is a tier number in
''' lbitfield, and ribbon controls use it: a control is enabled or shown only when its numeric Tag
''' does not exceed the tier. licencedialog must run first. It sets valid_licence and calls
''' Licence_version, which names the tier, may call checkforunlock, and ends with
''' setup_ribbon_version. A small remote text file at a settings URL supplies the latest version,
''' the auto-check flag, the check interval and the promotion settings, and the download, update and
''' promotion routines pass its parsed values through module-level fields. Two chart helpers label
''' series points and recolour surface-chart legend keys.
''' </summary>
Module Module1

    ''' <summary>
    ''' The licensing library's validation call must return exactly this value; any other result
    ''' marks the licence invalid.
    ''' </summary>
    Public Const RETURN_KEY As Integer = 20660 'From Licence File
    Public Const KEY_CODE As String = "YOUR_LICENCE_KEY_CODE"  'From Licence Manager
    Public address As String = My.Settings.update_URL
    Public oprogram As String = "PowerPoint_Add-In"  'Change according to name of Add-In -- "Chart_Labeller" etc!
    ''' <summary>
    ''' Scratch slots for parseversion: indices 1 to 4 hold the dotted version parts and index 0 the
    ''' combined number. Being module-level, the values persist between calls.
    ''' </summary>
    Public Num(4) As Long
    Public excelapp As Excel.Application
    Public excelworkbook, activebook As Excel.Workbook
    Public excelworksheet, activesheet As Excel.Worksheet
    Public rndata As Excel.Range
    Public newword As Word.Application
    Public newPowerpoint As PowerPoint.Application
    Public activepres As PowerPoint.Presentation
    Public ownd As PowerPoint.DocumentWindow
    Public opres As PowerPoint.Presentation
    Public obutton As Int32
    Public buttonpressed As Int32
    Public Justfilename As String
    ''' <summary>
    ''' Index 0 holds the current licence description shown to the user; indices 1 to 20 name tiers
    ''' so a control's Tag number can be turned into a tier name.
    ''' </summary>
    Public Licence_type(20) As String
    Public sheetname As String
    Public valid_licence As Boolean
    Public retval As Int32
    Public usewbookdefaults As Boolean
    Public incblanks As Boolean
    Public strval As String
    Public numcells As Integer
    Public onslide As Integer = 1

    Public showautonames As Boolean = False
    Public word_captions As Boolean = False
    Public wbonslide As Integer = 1
    Public wbshowautonames As Boolean = False
    Public wbword_captions As Boolean = False
    Public misspaste As Boolean
    Public lretval As Long = 0
    ''' <summary>
    ''' Current licence tier. 0 is the level set for an invalid licence, 1 is given by a valid
    ''' unlock code, and 9 is forced for a trial.
    ''' </summary>
    Public lbitfield As Long = 0
    Public t As DateTime
    Public Lcode As String
    Public unlockval As Boolean
    Public buttonid As Object
    Public buttonyn As Boolean
    ''' <summary>
    ''' Next date an automatic update check is due; autoupdate advances it after each check.
    ''' </summary>
    Public checkdate As DateTime = My.Settings.checkdate
    Public checkdays As Integer = My.Settings.dayschecks
    Private ribbon As Ribbon1 = New Ribbon1()
    Public msg1, msg2, val1, val2 As String
    Public installedversion, latestversion As String
    Public oWebconnect, ovalidfile As Boolean
    Public ans1, versionline, autocheckflag, c, d, checkdaysline, f As String
    Public oDestination(20) As String
    Private app As Integer
    ''' <summary>
    ''' vExcel, vWord, vppt and vqll are the application codes an unlock code can carry; only vExcel
    ''' lets an unlock stay valid.
    ''' </summary>
    Private vExcel As Integer = 13
    Private vWord As Integer = 17
    Private vppt As Integer = 19
    Private vqll As Integer = 23
    ''' <summary>
    ''' Working fields for the day, month and year parts taken from the unlock code; they hold
    ''' numbers first and then padded text.
    ''' </summary>
    Private datecypher1 As String = ""
    Private datecypher2 As String = ""
    Private datecypher3 As String = ""
    Public InstallexpiryText As String = ""
    Private apptext As String = ""
    ''' <summary>
    ''' dinc, minc and yinc are subtracted from character codes when extracting the day, month and
    ''' year parts respectively.
    ''' </summary>
    Private dinc As Integer = 47
    Private minc As Integer = 64
    Private yinc As Integer = 55
    Public appcode As Integer
    Private daycode As Integer = 0
    Public Installexpiry As DateTime
    Public Useexpiry As DateTime
    Public myribbon As Object
    ''' <summary>
    ''' The unlock code under test. Its initial value is also the fallback used when the registry
    ''' holds none, and validateinstall rejects that fallback.
    ''' </summary>
    Private code1 As String = "GHiy-DDD8-Gupy-YGhn-Pg43-hpOU"

    ''' <summary>
    ''' Validates against the key code and an XML licence file under Program Files, then always runs
    ''' Licence_version so the ribbon is configured even for an invalid licence.
    ''' </summary>
    Public Sub licencedialog()
        Dim ret As Integer
        Dim strpath, v As String
        ret = 0
        v = Environ("comspec")
        strpath = Environ("ProgramFiles") & "\CALMEMEX Advisory Ltd\CALMEMEX Excel Add-In\CALMEMEX Excel Add-In.xml"
        ' Only the returned integer is used; it is compared with RETURN_KEY to decide validity.
        ret = CALMEMEXLibManaged.CallInstantPLUS(4, KEY_CODE, strpath)
        If RETURN_KEY <> ret Then
            valid_licence = False
        Else
            valid_licence = True
        End If
        Licence_version()
    End Sub


    ''' <summary>
    ''' Rebuilds the tier-name table, reads the licensed tier from the library, decides the licence
    ''' description and Button24's visibility, and applies the tier to the ribbon.
    ''' </summary>
    Public Sub Licence_version()

        Dim ipos As Integer

        ' Every slot is filled first, so a Tag number with no named tier reads "Invalid" in
        ' checkversion's message.
        For ipos = 1 To 20
            Licence_type(ipos) = "Invalid"
        Next ipos
        Licence_type(0) = "Invalid Licence"
        Licence_type(1) = "Lite"
        Licence_type(7) = "Personal"
        Licence_type(9) = "Professional"


        ' The library fills lbitfield by reference. A zero is treated as a trial, which gets tier
        ' 9 and shows Button24.
        lretval = CALMEMEXLibManaged.WR_LFGetNum(0, 22, lbitfield)
        Globals.Ribbons.Ribbon1.Button24.Visible = False
        If lbitfield <> 0 Then
            ' lbitfield must lie within 0 to 20 or the lookup fails; for example, 7 gives
            ' "Personal".
            Licence_type(0) = Licence_type(lbitfield)
        Else
            Licence_type(0) = "Trial Licence"
            lbitfield = 9
            Globals.Ribbons.Ribbon1.Button24.Visible = True
        End If
        ' An invalid licence overrides the tier just read: it drops to 0, and the stored unlock
        ' code can still raise it to 1.
        If valid_licence = False Then
            Licence_type(0) = "Invalid Licence"
            Globals.Ribbons.Ribbon1.Button24.Visible = True
            lbitfield = 0 'Set to Freebie
            checkforunlock()
        End If
        ' The ribbon is set up last so it reflects both the library result and any unlock.
        setup_ribbon_version(lbitfield)
    End Sub

    ''' <summary>
    ''' Converts validateunlock's outcome into licence state: a valid unlock gives tier 1, a Lite
    ''' description and a valid licence; anything else gives tier 0 and an invalid licence.
    ''' </summary>
    Public Sub checkforunlock()
        validateunlock()
        If unlockval = True Then
            Licence_type(0) = "Lite - Unlocked Version"
            lbitfield = 1
            valid_licence = True
        Else
            valid_licence = False
            lbitfield = 0
        End If
    End Sub

    ''' <summary>
    ''' Takes day, month and year numbers from fixed character positions by subtracting the offsets
    ''' from character codes, builds dd/MM/20yy text in InstallexpiryText, and derives appcode. Only
    ''' when appcode equals vExcel does it cross-check the parts against other positions and set
    ''' unlockval; for any other code, unlockval stays as the caller left it.
    ''' </summary>
    Sub validateinstall(code1)
        datecypher1 = CStr(AscW(Mid(code1, 6, 1)) - dinc)
        datecypher2 = CStr(AscW(Mid(code1, 8, 1)) - minc)
        datecypher3 = CStr(AscW(Mid(code1, 9, 1)) - yinc)
        ' daycode keeps the numeric day and is subtracted in every later consistency check, so all
        ' of those checks depend on the day character.
        daycode = datecypher1
        ' Right("0" & x, 2) pads to two digits: 5 becomes "05" and 12 stays "12".
        datecypher1 = Right("0" & CStr(datecypher1), 2)
        datecypher2 = Right("0" & CStr(datecypher2), 2)
        InstallexpiryText = datecypher1 & "/" & datecypher2 & "/20" & datecypher3
        appcode = AscW(Mid(code1, 4, 1)) - 60 - daycode
        If appcode = vExcel Then
            ' The built-in fallback code reaches this branch but is rejected outright with its own
            ' message.
            If code1 <> "GHiy-DDD8-Gupy-YGhn-Pg43-hpOU" Then
                If CDbl(datecypher1) <> AscW(Mid(code1, 7, 1)) - 11 - daycode - dinc Or
                   CDbl(datecypher2) <> AscW(Mid(code1, 11, 1)) - 13 - daycode - minc Or
                   CDbl(datecypher3) <> AscW(Mid(code1, 12, 1)) - 17 - daycode Then
                    MsgBox("ERR104 - Lite Version Unlock Code Invalid", MsgBoxStyle.OkOnly)
                    unlockval = False
                Else
                    unlockval = True
                End If
            Else
                MsgBox("ERR110 - Lite Version Unlock Code Invalid - Incorrect Supercharger", MsgBoxStyle.OkOnly)
                unlockval = False
            End If
        End If

    End Sub

    ''' <summary>
    ''' Reads the stored code and validates it with validateinstall. It then takes a use-expiry date
    ''' from other positions and runs expiry, consistency and application checks; any failed check
    ''' clears unlockval. Near expiry it warns the user and shows promotions.
    ''' </summary>
    Public Sub validateunlock()
        Dim mycode As String = ""
        ' Starts as True because validateinstall only changes unlockval for Excel codes.
        unlockval = True   '* Open key assumed valid until proven false
        ' Reads the value from the Visual Basic registry area for the given app, section and key;
        ' "" is the default when the entry is absent.
        code1 = GetSetting("CALMEMEX_ADD_IN", "Lcode", "hgipsln", "")    '* Get registry entry for Licence Code
        ' With no stored code, the fallback is put back and the unlock fails with no message.
        If code1 = "" Then
            code1 = "GHiy-DDD8-Gupy-YGhn-Pg43-hpOU"   '* Default to key = entry code
            unlockval = False
            Exit Sub
        End If
        validateinstall(code1)   '* Validate the Add-In Installation code first
        If unlockval Then
            ' Positions 13, 14 and 16 carry the use-expiry date, which is separate from the
            ' install date read in validateinstall.
            datecypher1 = AscW(Mid(code1, 13, 1)) - dinc
            datecypher2 = AscW(Mid(code1, 14, 1)) - minc
            datecypher3 = AscW(Mid(code1, 16, 1)) - yinc ' New Supercharger
            datecypher1 = Right("0" & CStr(datecypher1), 2)
            datecypher2 = Right("0" & CStr(datecypher2), 2)
            mycode = datecypher1 & "/" & datecypher2 & "/20" & datecypher3
            ' ParseExact with invariant culture needs a two-digit day, a two-digit month and a
            ' four-digit year. A decoded value that is not a real calendar date throws
            ' FormatException, which is not caught here.
            Useexpiry = System.DateTime.ParseExact(mycode, "dd/MM/yyyy", DateTimeFormatInfo.InvariantInfo)
            ' An expired code is rejected, and promotions open at once through checkadds.
            If Useexpiry < Today Then
                MsgBox("Your unlock code for the Lite version has expired" & Chr(13) &
                        "Check the Supercharger Help menu for purchase options.", MsgBoxStyle.Critical)
                unlockval = False
                checkadds("immediate")
            End If
            If CDbl(datecypher1) <> AscW(Mid(code1, 27, 1)) - 11 - daycode - dinc Or
               CDbl(datecypher2) <> AscW(Mid(code1, 29, 1)) - 17 - daycode - minc Or
               CDbl(datecypher3) <> AscW(Mid(code1, 3, 1)) - 12 - daycode - yinc And unlockval Then
                MsgBox("ERR102 - Invalid Unlock Code Detected", MsgBoxStyle.OkOnly)
                unlockval = False
            End If
            ' Recomputed the same way as appcode in validateinstall, then compared with two
            ' further positions.
            app = AscW(Mid(code1, 4, 1)) - 60 - daycode
            If app <> AscW(Mid(code1, 22, 1)) - 50 - daycode Or app <> AscW(Mid(code1, 19, 1)) - 53 - daycode And unlockval Then
                MsgBox("ERR105 - Invalid Unlock Code Detected", MsgBoxStyle.OkOnly)
                unlockval = False
            End If
            ' Only vExcel leaves unlockval as it was; Word, PowerPoint, Quicklinks and unknown
            ' codes all clear it. apptext is set here but not displayed.
            Select Case app

                Case vExcel
                    apptext = "Application = Excel"
                Case vWord
                    apptext = "Application = Word"
                    unlockval = False
                Case vppt
                    apptext = "Application = PowerPoint"
                    unlockval = False
                Case vqll
                    apptext = "Application = Quicklinks"
                    unlockval = False
                Case Else
                    apptext = "ERR 109 - Invalid Unlock Code Detected"
                    unlockval = False

            End Select


            ' The warning window runs from after today up to one month ahead. For example, an
            ' expiry three days away gets the urgent wording and immediate promotions, while one
            ' twenty days away gets the normal wording.
            If Useexpiry < DateAdd("m", 1, Today) And Useexpiry > Today And unlockval Then
                If Useexpiry < DateAdd("d", 5, Today) Then
                    MsgBox("Unlocked Add-In (Lite Version) will expire SOON!" & Chr(13) & Chr(13) &
                            "Expiry Date: " & Format(Useexpiry, "Long Date") & Chr(13) & Chr(13) & "Check our purchasing offers on www.addin-offers.example")
                    checkadds("immediate")
                Else
                    MsgBox("Unlocked Add-In (Lite Version) will expire soon!" & Chr(13) & Chr(13) &
                            "Expiry Date: " & Format(Useexpiry, "Long Date") & Chr(13) & Chr(13) & "Check our purchasing offers on www.addin-offers.example")
                    checkadds("normal")
                End If
            End If

        End If

    End Sub

    ''' <summary>
    ''' Picks one of three character ranges and then a character within it. Assigning the Double
    ''' from Rnd to an Integer rounds it, so rangeselect comes out as 1, 2 or 3.
    ''' </summary>
    Public Function GenerateRandomAlphaNumericCharacter() As String
        Dim mychr As String = ""
        ' Randomize reseeds from the system timer before each Rnd draw.
        Randomize()
        Dim rangeselect As Integer = Rnd() * 2 + 1
        Randomize()
        Select Case rangeselect
            Case 1
                mychr = Chr(Rnd() * 9 + &H30)      'Range 0-9
            Case 2
                mychr = Chr(Rnd() * 25 + &H41)     'Range A-Z
            Case 3
                mychr = Chr(Rnd() * 25 + &H61)     'Range a-z
        End Select
        Return mychr
    End Function

    ''' <summary>
    ''' Re-reads the remote settings file. When the file is valid and promotions are enabled, it
    ''' shows the promotion form at most once per interval, unless type is "immediate", which shows
    ''' it regardless.
    ''' </summary>
    Public Sub checkadds(ByVal type As Object)
        readfile(address)
        If ovalidfile Then
            ' An interval of 0 back-dates checkdate by five days, so autoupdate finds a check
            ' already due.
            If My.Settings.dayschecks = 0 Then
                checkdate = Date.Today.AddDays(-5)
                My.Settings.checkdate = checkdate
                My.Settings.Save()
            End If
            If My.Settings.adds Then
                If My.Settings.lastadd < Date.Today Then
                    ' f is one character from the settings file, converted implicitly to a number.
                    ' For example, f = "3" sets lastadd to today plus 2 days, so the form shows
                    ' again on the third day; a non-digit throws.
                    My.Settings.lastadd = Date.Today.AddDays(f - 1)
                    My.Settings.Save()
                    checkforadds()
                Else
                    If type = "immediate" Then checkforadds()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' The parameter is not read. The helpers compare each control's Tag with the module-level
    ''' lbitfield. Button24 to Button26 are not in this list, so their state is left unchanged, and
    ''' Group5 is hidden rather than disabled.
    ''' </summary>
    Public Sub setup_ribbon_version(ByVal lbitfield As Object)
        checkversion_start(Globals.Ribbons.Ribbon1.Button1)   ' Activate ALL buttons in Ribbon 1
        checkversion_start(Globals.Ribbons.Ribbon1.Button2)
        checkversion_start(Globals.Ribbons.Ribbon1.Button3)
        checkversion_start(Globals.Ribbons.Ribbon1.Button4)
        checkversion_start(Globals.Ribbons.Ribbon1.Button5)
        checkversion_start(Globals.Ribbons.Ribbon1.Button6)
        checkversion_start(Globals.Ribbons.Ribbon1.Button7)
        checkversion_start(Globals.Ribbons.Ribbon1.Button8)
        checkversion_start(Globals.Ribbons.Ribbon1.Button9)
        checkversion_start(Globals.Ribbons.Ribbon1.Button10)
        checkversion_start(Globals.Ribbons.Ribbon1.Button11)
        checkversion_start(Globals.Ribbons.Ribbon1.Button12)
        checkversion_start(Globals.Ribbons.Ribbon1.Button13)
        checkversion_start(Globals.Ribbons.Ribbon1.Button14)
        checkversion_start(Globals.Ribbons.Ribbon1.Button15)
        checkversion_start(Globals.Ribbons.Ribbon1.Button16)
        checkversion_start(Globals.Ribbons.Ribbon1.Button17)
        checkversion_start(Globals.Ribbons.Ribbon1.Button18)
        checkversion_start(Globals.Ribbons.Ribbon1.Button19)
        checkversion_start(Globals.Ribbons.Ribbon1.Button20)
        checkversion_start(Globals.Ribbons.Ribbon1.Button21)
        checkversion_start(Globals.Ribbons.Ribbon1.Button22)
        checkversion_start(Globals.Ribbons.Ribbon1.Button23)
        checkversion_start(Globals.Ribbons.Ribbon1.Button27)
        checkversion_start(Globals.Ribbons.Ribbon1.Button28)
        checkversion_start(Globals.Ribbons.Ribbon1.Button29)
        checkversion_start(Globals.Ribbons.Ribbon1.Button30)
        checkversion_start(Globals.Ribbons.Ribbon1.Button31)
        checkversion_start(Globals.Ribbons.Ribbon1.Button32)
        checkversion_start(Globals.Ribbons.Ribbon1.Button33)
        checkversion_start(Globals.Ribbons.Ribbon1.Button34)
        checkversion_start(Globals.Ribbons.Ribbon1.Button35)
        checkversion_start(Globals.Ribbons.Ribbon1.Button36)
        checkversion_start(Globals.Ribbons.Ribbon1.Button37)
        checkversion_start(Globals.Ribbons.Ribbon1.Button38)
        checkversion_start(Globals.Ribbons.Ribbon1.Button39)
        checkversion_start(Globals.Ribbons.Ribbon1.Button40)
        checkversion_start(Globals.Ribbons.Ribbon1.Button41)
        checkversion_start(Globals.Ribbons.Ribbon1.Button42)
        checkversion_start(Globals.Ribbons.Ribbon1.Button43)
        checkversion_start(Globals.Ribbons.Ribbon1.Button44)
        checkversion_start(Globals.Ribbons.Ribbon1.Button45)
        checkversion_start(Globals.Ribbons.Ribbon1.Button46)
        checkversion_start(Globals.Ribbons.Ribbon1.Button47)
        checkversion_start(Globals.Ribbons.Ribbon1.Button48)
        checkversion_start(Globals.Ribbons.Ribbon1.Button49)
        checkversion_start(Globals.Ribbons.Ribbon1.Button50)
        checkversion_start(Globals.Ribbons.Ribbon1.Button51)
        checkversion_start(Globals.Ribbons.Ribbon1.Button52)
        checkversion_start(Globals.Ribbons.Ribbon1.Button53)
        checkversion_group(Globals.Ribbons.Ribbon1.Group5)
        checkversion_start(Globals.Ribbons.Ribbon1.CheckBox1)
        checkversion_start(Globals.Ribbons.Ribbon1.CheckBox2)
        checkversion_start(Globals.Ribbons.Ribbon1.CheckBox3)
    End Sub

    ''' <summary>
    ''' An empty Tag becomes "0", so untagged controls are always enabled. Val turns the Tag into a
    ''' number; with tier 1, a Tag of "7" disables the control.
    ''' </summary>
    Public Sub checkversion_start(ByVal buttonID As Object)
        If buttonID.tag = "" Then buttonID.tag = "0"
        ' A trial forces tier 9 each time a control is checked, even if lbitfield has been changed
        ' since.
        If Licence_type(0) = "Trial Licence" Then
            lbitfield = 9  ' Invoke Trial for Professional Toolkit!
        End If
        If Val(buttonID.tag) > lbitfield Then
            buttonID.enabled = False
        Else
            buttonID.enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Only ever hides the group and never re-shows it, so a group hidden at one tier stays hidden
    ''' even if a later call raises the tier.
    ''' </summary>
    Public Sub checkversion_group(ByVal ButtonID As Object)
        If ButtonID.tag = "" Then ButtonID.tag = "0"
        If Licence_type(0) = "Trial Licence" Then
            lbitfield = 9  ' Invoke Trial for Professional Toolkit!
        End If
        If Val(ButtonID.tag) > lbitfield Then
            ButtonID.visible = False
        End If
    End Sub

    ''' <summary>
    ''' Reports the result through buttonyn for the caller. When the tier is too low, it disables
    ''' the control and names the required tier from the Tag; for example, Tag "9" gives
    ''' "Professional".
    ''' </summary>
    Public Sub checkversion(ByVal buttonID As Object)
        If buttonID.tag = "" Then buttonID.tag = "0"
        If Licence_type(0) = "Trial Licence" Then
            lbitfield = 9    ' Invoke Trial for Professional Toolkit!
        End If
        If Val(buttonID.tag) > lbitfield Then
            buttonID.enabled = False
            buttonyn = False
            MsgBox("You need CALMEMEX Add-In for Excel - " & Licence_type(Val(buttonID.tag)) & " to do that.", MsgBoxStyle.Information, "Insufficient Permissions")
        Else
            buttonyn = True
        End If
    End Sub

    ''' <summary>
    ''' Writes progress text to the host application's status bar. The parameters shadow the module
    ''' fields of the same names, which are left unchanged.
    ''' </summary>
    Public Sub update_progress(ByVal msg1 As String, ByVal msg2 As String, ByVal val1 As String, ByVal val2 As String)
        Globals.ThisAddIn.Application.StatusBar = "Working... " & msg1 & " " & val1 & " " & msg2 & " " & val2
    End Sub


    ''' <summary>
    ''' Needs an active chart. Labels each point of the first series with the cell one column to the
    ''' left of the matching cell in the range taken from the series formula.
    ''' </summary>
    Public Sub AttachLabelsToPoints()
        Dim TheSeries As String
        Dim I As Integer
        activebook = Globals.ThisAddIn.Application.ActiveWorkbook
        activesheet = Globals.ThisAddIn.Application.ActiveSheet
        Globals.ThisAddIn.Application.ScreenUpdating = False
        TheSeries = Globals.ThisAddIn.Application.ActiveChart.SeriesCollection(1).Formula
        ' The sheet name is read from just after "=SERIES(" up to the first "!". The text is then
        ' cut at that name's first occurrence after the first comma. For
        ' =SERIES(Sheet1!$B$1,Sheet1!$A$2:$A$5,Sheet1!$B$2:$B$5,1), this leaves
        ' "Sheet1!$A$2:$A$5,...".
        TheSeries = Mid(TheSeries, InStr(InStr(TheSeries, ","), TheSeries, Mid(Left(TheSeries, InStr(TheSeries, "!") - 1), 9)))
        ' Keeps everything up to the comma after the "!", which gives "Sheet1!$A$2:$A$5" in the
        ' example.
        TheSeries = Left(TheSeries, InStr(InStr(TheSeries, "!"), TheSeries, ",") - 1)
        ' When the series has no name reference, the searched text begins with a comma, and this
        ' loop strips it.
        Do While Left(TheSeries, 1) = ","
            TheSeries = Mid(TheSeries, 2)
        Loop

        For I = 1 To Globals.ThisAddIn.Application.Selection.Range(TheSeries).Cells.Count
            Globals.ThisAddIn.Application.ActiveChart.SeriesCollection(1).Points(I).HasDataLabel = True
            ' Offset(0, -1) reads the neighbouring left cell, so the range cannot start in column
            ' A.
            Globals.ThisAddIn.Application.ActiveChart.SeriesCollection(1).Points(I).DataLabel.Text = Globals.ThisAddIn.Application.Selection.Range(TheSeries).Cells(I, 1).Offset(0, -1).Value
        Next I
    End Sub

    ''' <summary>
    ''' Asks for confirmation, then removes legend-key borders and colours the keys along a ramp in
    ''' four runs: green rises, then blue falls, then red rises, then green falls. This goes from
    ''' blue through cyan, green and yellow to red.
    ''' </summary>
    Public Sub RemoveLinesandSetColors()
        Dim Red, Green, Blue As Integer
        Green = 0
        Red = 0
        Blue = 255
        Dim j, i, n As Integer
        Dim entry As Integer = 1
        If Globals.ThisAddIn.Application.ActiveChart Is Nothing Then Exit Sub
        If MsgBox("Remove lines from surface chart and set colors?", vbYesNo) = vbYes Then
            Globals.ThisAddIn.Application.ScreenUpdating = False ' Switch off screen updates
            Globals.ThisAddIn.Application.ActiveChart.HasLegend = True ' Set legend property to True
            n = Globals.ThisAddIn.Application.ActiveChart.Legend.LegendEntries.Count
            ' Entries are split into four runs of Incr, and Max keeps Incr at least 1 so the
            ' division below never divides by zero. For example, 8 entries give Incr 2 and step
            ' 127.
            Dim Incr As Integer = Math.Max((n + 3) \ 4, 1)
            Dim Incrmt As Integer = Int(255 / Incr)
            For i = 1 To 4
                For j = 1 To Incr
                    ' Stops colouring once every entry is used, because the four runs can hold
                    ' more slots than there are entries.
                    If entry > n Then Exit For
                    Globals.ThisAddIn.Application.ActiveChart.Legend.LegendEntries(entry).LegendKey.Border.LineStyle = Excel.XlLineStyle.xlLineStyleNone
                    Globals.ThisAddIn.Application.ActiveChart.Legend.LegendEntries(entry).LegendKey.Interior.Color = RGB(Red, Green, Blue)
                    If i = 1 Then Green = Green + Incrmt
                    If i = 2 Then Blue = Blue - Incrmt
                    If i = 3 Then Red = Red + Incrmt
                    If i = 4 Then Green = Green - Incrmt
                    entry = entry + 1
                Next
                j = 1
            Next

        End If
        ' Screen updating is turned back on even when the user answers No.
        Globals.ThisAddIn.Application.ScreenUpdating = True


    End Sub

    ''' <summary>
    ''' The first-line check sets ovalidfile and versionline. An empty stored version adopts the
    ''' latest version, so the first run never prompts. When oAuto is True, the "latest version" and
    ''' "no trigger" messages are suppressed.
    ''' </summary>
    Public Sub checkforupdates(ByVal oAuto As Boolean)
        installedversion = My.Settings.version
        checkCALMEMEX(address)
        latestversion = versionline
        If ovalidfile Then
            If installedversion = "" Then
                My.Settings.version = latestversion
                installedversion = latestversion
                My.Settings.Save()
            End If
            If sortnumerical(latestversion, installedversion) = "Uselatest" Then
                ans1 = MsgBox("A new version of this software is available." & Chr(13) & Chr(13) & "Do you want to log into your personal software portal at www.addin-portal.example to get the new version.", MsgBoxStyle.YesNo, oprogram)
                If ans1 = vbYes Then
                    ' Opens the customer portal page in the default browser.
                    Process.Start("https://secure.softwarekey.com/solo/customers/Default.aspx?AuthorID=YOUR_AUTHOR_ID")
                End If
            Else
                If oAuto = False Then MsgBox("You have the latest version" & Chr(13), MsgBoxStyle.Information)
            End If
        Else
            If oAuto = False Then MsgBox("You have the latest version" & Chr(13), MsgBoxStyle.Information)
            If oAuto = False Then MsgBox("No Update trigger exists", MsgBoxStyle.OkOnly)
        End If
    End Sub

    Public Function sortnumerical(ByVal latestversion, ByVal installedversion)
        Dim latestnum, installednum As Long
        If installedversion = "" Then installedversion = "0.0.0.0"
        latestnum = parseversion(latestversion)
        installednum = parseversion(installedversion)
        If latestnum > installednum Then
            Return "Uselatest"
        Else
            Return "UseInstalled"
        End If
    End Function

    Public Function parseversion(ByVal version As String)
        Dim part, lastdot As Integer
        part = 1
        lastdot = 0
        For i = 1 To Len(version)
            If Mid(version, i, 1) = "." Then
                If part = 1 Then
                    Num(1) = Val(Left(version, i - 1))
                    lastdot = i
                    part = 2
                ElseIf part = 2 Then
                    ' The extracted text ends with the dot; Val stops at it, so "12." reads as 12.
                    Num(2) = Val(Mid(version, lastdot + 1, i - lastdot))
                    lastdot = i
                    part = 3
                ElseIf part = 3 Then
                    Num(3) = Val(Mid(version, lastdot + 1, i - lastdot))
                    lastdot = i
                    Num(4) = Val(Right(version, Len(version) - lastdot))
                End If
            End If
        Next
        Num(0) = (Num(1) * 1000000000) + (Num(2) * 1000000) + (Num(3) * 1000) + Num(4)
        Return Num(0)
    End Function

    ''' <summary>
    ''' Opens a non-modal form browsing to the stored promotion URL. System.Uri throws if the
    ''' setting is not an absolute URI.
    ''' </summary>
    Public Sub checkforadds()
        Dim cform As New Form1
        Dim uri As New System.Uri(My.Settings.add_URL)
        cform.StartPosition = FormStartPosition.WindowsDefaultLocation
        cform.WebBrowser1.Url = uri
        cform.Show()

    End Sub

    ''' <summary>
    ''' When a check is due, runs a silent update check and schedules the next one checkdays days
    ''' ahead, keeping only the date part.
    ''' </summary>
    Sub autoupdate()
        If checkdate <= DateTime.Now Then
            Call checkforupdates(True)
            checkdate = DateAdd("d", checkdays, DateTime.Now).Date
            My.Settings.checkdate = checkdate
            My.Settings.Save()
        End If

    End Sub

    Public Sub readfile(ByVal address As String)  'Creates a StreamReader and specifies a file
        Dim CLIENT As New WebClient                  'Used as reading device
        If checkCALMEMEX(address) = True Then
            If oWebconnect Then
                Dim READER As New StreamReader(CLIENT.OpenRead(address))
                versionline = Trim(READER.ReadLine())   'Reads in line 1, puts into a string
                versionline = Right(versionline, Len(versionline) - 8)  'Removes CALMEMEX  identifier
                latestversion = versionline
                autocheckflag = Right(Trim(READER.ReadLine), 1)   'Reads in line 2, puts into a string
                checkdaysline = Trim(READER.ReadLine())   'Reads in line 3, puts into a string
                ' Assigning the text to an Integer converts it implicitly; text that is not
                ' numeric throws InvalidCastException.
                checkdays = Right(checkdaysline, Len(checkdaysline) - 10)
                c = Right(Trim(READER.ReadLine), 1)   'Reads in line 4, puts into a string
                d = Trim(READER.ReadLine())   'Reads in line 5, puts into a string
                f = Right(Trim(READER.ReadLine), 1)   'Reads in line 6, puts into a string
                If (Licence_type(0) = "FREE Licence" Or Licence_type(0) = "Trial Licence" Or Licence_type(0) = "Lite - Unlocked Version") Or unlockval = False Or valid_licence = False Then   'Default to INVALID LICENce ad values
                    c = Microsoft.VisualBasic.Right(Trim(READER.ReadLine), 1)   'Reads in line 7, puts into a string
                    d = Trim(READER.ReadLine())   'Reads in line 8, puts into a string
                    f = Microsoft.VisualBasic.Right(Trim(READER.ReadLine), 1)   'Reads in line 9, puts into a string
                End If
                READER.Close()
                If autocheckflag = "Y" Then
                    My.Settings.Autocheck = True
                Else
                    My.Settings.Autocheck = False
                End If
                If c = "Y" Then
                    My.Settings.adds = True
                Else
                    My.Settings.adds = False
                End If
                ' The promotion URL is everything after the first 10 characters of that line.
                My.Settings.add_URL = Right(d, Len(d) - 10)
                My.Settings.dayschecks = checkdays
                My.Settings.Save()
            End If
        End If
        CLIENT.Dispose()                                           'Releases all resources help by the WebClient
    End Sub

    ''' <summary>
    ''' Any exception while creating the request or getting the response gives False. On success the
    ''' response is only closed, and its body is not read.
    ''' </summary>
    Public Function CheckAddress(ByVal URL As String) As Boolean
        Try
            Dim Req As WebRequest = WebRequest.Create(URL)
            Dim Resp As WebResponse = Req.GetResponse()
            Resp.Close()
        Catch ex As Exception
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Reads only the first line of the file. The file is valid only when that line starts with the
    ''' 8-character identifier, which is then stripped so versionline holds the version text. It
    ''' sets oWebconnect and ovalidfile for callers and returns Boolean values through an untyped
    ''' return.
    ''' </summary>
    Public Function checkCALMEMEX(ByVal address As String)
        Dim CLIENT As New WebClient
        oWebconnect = CheckAddress(address)
        If oWebconnect Then
            Dim READER As New StreamReader(CLIENT.OpenRead(address))
            versionline = Trim(READER.ReadLine())   'Reads in line 1, puts into a string
            READER.Close()
            CLIENT.Dispose()
            If Left(versionline, 8) = "CALMEMEX" Then   'Checks for CALMEMEX triplet String
                versionline = Right(versionline, Len(versionline) - 8)  'Removes CALMEMEX  identifier
                ovalidfile = True
                Return True
            Else
                ovalidfile = False
                Return False
            End If
        Else
            ovalidfile = False
            Return False
        End If

    End Function

End Module
