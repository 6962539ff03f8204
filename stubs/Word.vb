' Stand-in for Word's object model (Microsoft.Office.Interop.Word): the members the add-in calls,
' recording in the document, in order, what was typed, broken and pasted.
Imports Microsoft.Office.Core
Imports Stubs

Namespace Microsoft.Office.Interop.Word

    Public Enum WdCollapseDirection
        wdCollapseEnd
    End Enum

    Public Enum WdUnits
        wdCharacter
    End Enum

    Public Enum WdBreakType
        wdPageBreak
        wdSectionBreakNextPage
    End Enum

    Public Enum WdOrientation
        wdOrientPortrait
        wdOrientLandscape
    End Enum

    Public Enum WdInlineShapeType
        wdInlineShapePicture
        wdInlineShapeLinkedOLEObject
        wdInlineShapeEmbeddedOLEObject
    End Enum

    Public Enum WdPasteDataType
        wdPasteBitmap
        wdPasteShape
        wdPasteOLEObject
    End Enum

    Public Enum WdAutoFitBehavior
        wdAutoFitWindow
    End Enum

    Public Enum WdWrapType
        wdWrapTopBottom
    End Enum

    Public Class Application
        ''' <summary>Host side: every Word the add-in started, to show what they hold.</summary>
        Public Shared ReadOnly Instances As New List(Of Application)
        Public Visible As Boolean
        Public ReadOnly Documents As New Documents
        Public ReadOnly Selection As New Selection(Documents)

        Public Sub New()
            Instances.Add(Me)
        End Sub
    End Class

    Public Class Documents
        Inherits Items(Of Document)

        Public Overloads Function Add() As Document
            Add(New Document)
            Return Item(Count)
        End Function
    End Class

    Public Class Document
        ''' <summary>Typed text (a paragraph mark shown as ¶), "break ...", "orientation ..." and pasted ShapeRanges.</summary>
        Public ReadOnly Content As New List(Of Object)
    End Class

    ''' <summary>Always at the end of the last document: what it is given goes there.</summary>
    Public Class Selection
        Private ReadOnly documents As Documents
        Public ReadOnly PageSetup As New PageSetup(Me)
        Public ReadOnly Paragraphs As New Paragraphs
        Public Tables As New Items(Of Table)
        Public ShapeRange As ShapeRange

        Friend Sub New(documents As Documents)
            Me.documents = documents
        End Sub

        Friend Sub Add(item As Object)
            documents(documents.Count).Content.Add(item)
        End Sub

        ''' <summary>
        ''' Collapse does nothing in this stub, unlike Word, which shrinks the selection to its
        ''' start or end; here the selection always stays at the end of the last document.
        ''' </summary>
        Public Sub Collapse(Direction As WdCollapseDirection)
        End Sub

        ''' <summary>
        ''' MoveStart ignores its arguments here, whereas Word moves the start of the selection by
        ''' that many units.
        ''' </summary>
        Public Sub MoveStart(Unit As WdUnits, Count As Integer)
        End Sub

        Public Sub InsertBreak(Optional Type As WdBreakType = WdBreakType.wdPageBreak)
            Add("break " & Type.ToString())
        End Sub

        Public Sub TypeText(Text As String)
            Add(Text.Replace(vbCr, "¶"))
        End Sub

        ''' <summary>A range comes as a table, a chart as a shape.</summary>
        Public Sub Paste()
            paste("")
            If ShapeRange.Kind = "table" Then Tables = New Items(Of Table) From {New Table}
        End Sub

        ''' <summary>Word's order of arguments; with no DataType, the kind a plain paste gives.</summary>
        Public Sub PasteSpecial(Optional IconIndex As Object = Nothing, Optional Link As Boolean = False, Optional Placement As Object = Nothing, Optional DisplayAsIcon As Boolean = False, Optional DataType As Object = Nothing)
            If DataType Is Nothing Then
                paste("")
                Return
            End If
            Select Case DataType
                Case WdPasteDataType.wdPasteBitmap
                    paste("picture")
                Case WdPasteDataType.wdPasteShape
                    paste("shape")
                Case Else
                    paste(If(Link, "linked", "embedded"))
            End Select
        End Sub

        Private Sub paste(kind As String)
            ShapeRange = Clipboard.Paste(Of ShapeRange)(kind)
            Add(ShapeRange)
        End Sub
    End Class

    Public Class PageSetup
        Private ReadOnly selection As Selection

        Friend Sub New(selection As Selection)
            Me.selection = selection
        End Sub

        Public WriteOnly Property Orientation As WdOrientation
            Set(value As WdOrientation)
                selection.Add("orientation " & value.ToString())
            End Set
        End Property
    End Class

    Public Class Paragraphs
        Public KeepWithNext As Boolean
    End Class

    Public Class ShapeRange
        Inherits Pasted
        Public ReadOnly WrapFormat As New WrapFormat

        Public Sub Align(Align As MsoAlignCmd, RelativeTo As Boolean)
        End Sub

        ''' <summary>
        ''' The shape is left as it is, unlike Word, which turns a floating shape into an inline
        ''' one.
        ''' </summary>
        Public Sub ConvertToInlineShape()
        End Sub
    End Class

    Public Class WrapFormat
        Public Type As WdWrapType
    End Class

    Public Class Table
        Public ReadOnly Rows As New Rows

        ''' <summary>
        ''' Ignored here; Word resizes the table by the behaviour given.
        ''' </summary>
        Public Sub AutoFitBehavior(Behavior As WdAutoFitBehavior)
        End Sub
    End Class

    Public Class Rows
        Inherits Items(Of Row)
        Public AllowBreakAcrossPages As Integer

        Public Sub New()
            Add(New Row)
        End Sub
    End Class

    Public Class Row
        Public HeadingFormat As Boolean
    End Class
End Namespace
