' Shared by the Office stand-ins in this folder (not part of Office): a 1-based collection, the
' clipboard that Excel, Word and PowerPoint share, and what a paste leaves in Word or PowerPoint.
Namespace Stubs

    ''' <summary>A 1-based collection, as Office's are. For Each walks a copy, so an item may delete itself.</summary>
    Public Class Items(Of T)
        Inherits List(Of T)

        Default Public Shadows ReadOnly Property Item(index As Integer) As T
            Get
                Return MyBase.Item(index - 1)
            End Get
        End Property

        Public Shadows Function GetEnumerator() As IEnumerator(Of T)
            Return ToArray().AsEnumerable().GetEnumerator()
        End Function
    End Class

    ''' <summary>What a paste leaves: its kind, its source, and where it sits.</summary>
    Public Class Pasted
        Public Kind As String
        Public Source As String
        Public Left, Top As Single
        Public LockAspectRatio As Boolean
        Private w, h As Single

        ''' <summary>With LockAspectRatio set, changing one side keeps the ratio.</summary>
        Public Property Width As Single
            Get
                Return w
            End Get
            Set(value As Single)
                If LockAspectRatio AndAlso w <> 0 Then h = h * value / w
                w = value
            End Set
        End Property

        Public Property Height As Single
            Get
                Return h
            End Get
            Set(value As Single)
                If LockAspectRatio AndAlso h <> 0 Then w = w * value / h
                h = value
            End Set
        End Property

        Public Overrides Function ToString() As String
            Return String.Format("{0} {1} at {2:0.#},{3:0.#} size {4:0.#} x {5:0.#}", Kind, Source, Left, Top, Width, Height)
        End Function
    End Class

    Public Module Clipboard
        ''' <summary>What the last Copy put there (Kind "range" or "chart"), Nothing when cleared.</summary>
        Public Content As Pasted

        ''' <summary>A new item made from the clipboard; an empty kind is a plain paste (a range gives a table).</summary>
        Public Function Paste(Of S As {Pasted, New})(kind As String) As S
            If Content Is Nothing Then Throw New InvalidOperationException("Nothing to paste: the clipboard is empty")
            If kind = "" Then kind = If(Content.Kind = "range", "table", "shape")
            Return New S With {.Kind = kind, .Source = Content.Source, .Width = Content.Width, .Height = Content.Height}
        End Function
    End Module

End Namespace
