' Does Excel's part for trying the add-in: opens the workbook file given first in the Excel
' stand-in, loads the add-in as the add-in runtime does, clicks the ribbon controls named next,
' in order, then prints what Excel, the add-in's windows, Word and PowerPoint hold.
' A message box gets the answer named before it (Yes, No, OK) where it has that button, or else its last one.
' Usage: Example.exe workbook.txt [answer] control ...
Imports Microsoft.Office.Interop

Public Module Example
    Public ReadOnly Answers As New Queue(Of String)
    ''' <summary>The text of each message box answered.</summary>
    Public ReadOnly Messages As New List(Of String)
    ''' <summary>The Excel that Start opened.</summary>
    Public App As Excel.Application
    Private WithEvents timer As Timer

    Sub Main(args As String())
        Dim addin = Start(args(0))
        For Each name In args.Skip(1)
            If {"Yes", "No", "OK"}.Contains(name) Then
                Answers.Enqueue(name)
            Else
                Console.WriteLine("Click " & name)
                addin.Ribbons(0).Control(name).PerformClick()
            End If
        Next
        timer.Stop()

        Console.WriteLine("Status bar: " & app.StatusBar)
        For Each name In app.ActiveWorkbook.Names
            Console.WriteLine("Name {0} = {1} ({2})", name.Name, name.RefersTo, name.Comment)
        Next
        If app.ActiveChart IsNot Nothing Then
            For Each point In app.ActiveChart.SeriesCollection(1).Points
                Console.WriteLine("Active chart label: " & point.DataLabel.Text)
            Next
            For Each entry In app.ActiveChart.Legend.LegendEntries
                Console.WriteLine("Active chart legend key: line {0}, colour {1:X6}", entry.LegendKey.Border.LineStyle, entry.LegendKey.Interior.Color)
            Next
        End If
        For Each window As Form In Application.OpenForms
            Console.WriteLine("Window " & window.Text)
            show(window)
        Next
        For Each wordapp In Word.Application.Instances
            For Each document In wordapp.Documents
                Console.WriteLine("Word document:")
                document.Content.ForEach(Sub(item) Console.WriteLine("  " & item.ToString()))
            Next
        Next
        For Each pptapp In PowerPoint.Application.Instances
            For Each presentation In pptapp.Presentations
                Console.WriteLine("PowerPoint presentation:")
                For Each slide In presentation.Slides
                    Console.WriteLine("  Slide: " & String.Join(" | ", slide.Shapes))
                Next
            Next
        Next
        Environment.Exit(0)
    End Sub

    ''' <summary>Opens the workbook in Excel, answers message boxes from now on, and loads the add-in.</summary>
    Public Function Start(workbook As String) As ThisAddIn
        App = New Excel.Application
        App.Workbooks.Open(workbook)
        timer?.Dispose()
        timer = New Timer With {.Interval = 50}
        timer.Start()
        Dim addin As New ThisAddIn
        addin.Load(App)
        Return addin
    End Function

    Private Sub show(parent As Control)
        For Each c As Control In parent.Controls
            If c.Visible AndAlso c.Text <> "" Then Console.WriteLine("  " & c.Text)
            show(c)
        Next
    End Sub

    Private Sub answer(sender As Object, e As EventArgs) Handles timer.Tick
        For Each box In Application.OpenForms.Cast(Of Form).Where(Function(f) f.GetType().Name = "MessageBoxForm").ToList()
            Dim buttons = box.Controls.OfType(Of Button).ToList()
            Dim wanted = If(Answers.Count > 0, Answers.Dequeue(), "")
            Dim button = If(buttons.FirstOrDefault(Function(b) b.Text = wanted), buttons.Last())
            Messages.Add(box.GetType().GetField("msgbox_text", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).GetValue(box))
            Console.WriteLine("Message: {0} -> {1}", Messages.Last(), button.Text)
            button.PerformClick()
        Next
    End Sub
End Module
