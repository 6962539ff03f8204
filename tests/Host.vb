<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Starts the add-in as the host does, as a new Excel session would: windows closed, options reset,
''' on a workbook whose first sheet, Data, holds A1:C3; the test's lines follow.
''' </summary>
Friend Module Host
    Friend Const Served As String = "http://127.0.0.1:18765/"

    Friend Function Start(ParamArray workbook As String()) As Ribbon1
        Dim file = IO.Path.GetTempFileName()
        IO.File.WriteAllLines(file, {"sheet|Data", "row|1|Region|Q1|Q2", "row|2|North|120|135", "row|3|South|95|110"}.Concat(workbook))
        For Each window In Application.OpenForms.Cast(Of Form).ToList()
            window.Close()
        Next
        With My.Settings
            .pptqty = 1
            .Autonamesyn = False
            .Includeblanksyn = False
            .word_includename = False
            .version = "1.0.0.0"
            .adds = False
        End With
        newword = Nothing
        misspaste = False
        Example.Answers.Clear()
        Example.Messages.Clear()
        Example.Start(file)
        Return Globals.Ribbons.Ribbon1
    End Function

    ''' <summary>Each slide of the last presentation made: its shapes, split by " | ".</summary>
    Friend Function Slides() As String()
        Return PowerPoint.Application.Instances.Last().ActivePresentation.Slides.Select(Function(s) String.Join(" | ", s.Shapes)).ToArray()
    End Function

    ''' <summary>What the Word document holds, in order, split by " / ".</summary>
    Friend Function Document() As String
        Return String.Join(" / ", newword.Documents(1).Content)
    End Function
End Module
