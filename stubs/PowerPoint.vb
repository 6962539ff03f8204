' Stand-in for PowerPoint's object model (Microsoft.Office.Interop.PowerPoint): the members the
' add-in calls, recording each slide's title and pasted shapes with their places and sizes.
Imports Microsoft.Office.Core
Imports Stubs

Namespace Microsoft.Office.Interop.PowerPoint

    Public Enum PpViewType
        ppViewNormal
        ppViewSlide
    End Enum

    Public Enum PpSlideLayout
        ppLayoutTitleOnly = 11
    End Enum

    Public Enum PpPasteDataType
        ppPasteEnhancedMetafile
        ppPasteOLEObject
    End Enum

    Public Class Application
        ''' <summary>Host side: every PowerPoint the add-in started, to show what they hold.</summary>
        Public Shared ReadOnly Instances As New List(Of Application)
        Public Visible As MsoTriState
        ''' <summary>
        ''' Fixed at "16.0", whereas PowerPoint reports the version installed.
        ''' </summary>
        Public ReadOnly Version As String = "16.0"
        Public ReadOnly Presentations As New Presentations(Me)
        Public ReadOnly ActiveWindow As New DocumentWindow
        Public ReadOnly CommandBars As New CommandBars(Me)

        Public Sub New()
            Instances.Add(Me)
        End Sub

        Public ReadOnly Property ActivePresentation As Presentation
            Get
                Return Presentations(Presentations.Count)
            End Get
        End Property
    End Class

    Public Class Presentations
        Inherits Items(Of Presentation)
        Private ReadOnly app As Application

        Friend Sub New(app As Application)
            Me.app = app
        End Sub

        Public Overloads Function Add(WithWindow As MsoTriState) As Presentation
            Add(New Presentation With {.Application = app})
            Return Item(Count)
        End Function
    End Class

    Public Class Presentation
        Public Application As Application
        Public ReadOnly Slides As New Slides
        Public ReadOnly PageSetup As New PageSetup
    End Class

    Public Class PageSetup
        Public SlideWidth As Single = 720
        Public SlideHeight As Single = 540
    End Class

    Public Class Slides
        Inherits Items(Of Slide)

        ''' <summary>The title-only layout gives the slide a title placeholder as its first shape.</summary>
        Public Overloads Function Add(Index As Integer, Layout As PpSlideLayout) As Slide
            Dim slide As New Slide
            If Layout = PpSlideLayout.ppLayoutTitleOnly Then slide.Shapes.Add(New Shape With {.Kind = "title"})
            Insert(Index - 1, slide)
            Return slide
        End Function
    End Class

    Public Class Slide
        Public ReadOnly Shapes As New Shapes
    End Class

    Public Class Shapes
        Inherits Items(Of Shape)

        ''' <summary>A range comes as a table, a chart as a shape.</summary>
        Public Function Paste() As Shape
            Add(Clipboard.Paste(Of Shape)(""))
            Return Item(Count)
        End Function

        Public Function PasteSpecial(DataType As PpPasteDataType, Optional Link As Boolean = False) As Shape
            Add(Clipboard.Paste(Of Shape)(If(DataType = PpPasteDataType.ppPasteEnhancedMetafile, "picture", If(Link, "linked", "embedded"))))
            Return Item(Count)
        End Function
    End Class

    Public Class Shape
        Inherits Pasted
        Public ReadOnly TextFrame As New TextFrame

        Public Overrides Function ToString() As String
            Return If(Kind = "title", "title " & TextFrame.TextRange.Text, MyBase.ToString())
        End Function
    End Class

    Public Class TextFrame
        Public ReadOnly TextRange As New TextRange
    End Class

    Public Class TextRange
        Public Text As String
    End Class

    Public Class DocumentWindow
        Public ViewType As PpViewType
        Public ReadOnly View As New View

        ''' <summary>
        ''' Empty here; in PowerPoint it activates the window.
        ''' </summary>
        Public Sub Activate()
        End Sub

        Public Function Panes(Index As Integer) As Pane
            Return New Pane
        End Function
    End Class

    Public Class View
        ''' <summary>The slide that GotoSlide went to.</summary>
        Public Slide As Integer

        Public Sub GotoSlide(Index As Integer)
            Slide = Index
        End Sub
    End Class

    Public Class Pane
        Public Sub Activate()
        End Sub
    End Class

    Public Class CommandBars
        Private ReadOnly app As Application

        Friend Sub New(app As Application)
            Me.app = app
        End Sub

        ''' <summary>"PasteSourceFormatting" pastes into the slide the window shows.</summary>
        Public Sub ExecuteMso(idMso As String)
            ' Only this command id does anything here, pasting into slide View.Slide, which stays
            ' 0 until GotoSlide is called. PowerPoint runs any built-in command id.
            If idMso = "PasteSourceFormatting" Then app.ActivePresentation.Slides(app.ActiveWindow.View.Slide).Shapes.Paste()
        End Sub
    End Class
End Namespace
