' Stand-in for the Office add-in runtime (Microsoft.Office.Tools): the base of ThisAddIn and the
' ribbon types that Ribbon1 uses, with the host's side: loading an add-in and clicking a control.
Imports Microsoft.Office.Tools.Ribbon

Namespace Microsoft.Office.Tools

    Public MustInherit Class AddInBase
        Public Event Startup As EventHandler
        ''' <summary>The program that loaded the add-in.</summary>
        Protected HostApplication As Object
        ''' <summary>Host side: the add-in's ribbons, once loaded.</summary>
        Public Ribbons As RibbonBase()

        Protected MustOverride Function CreateRibbonObjects() As RibbonBase()

        ''' <summary>Host side: the ribbons are made, the add-in starts, then the ribbons load.</summary>
        Public Sub Load(host As Object)
            HostApplication = host
            Ribbons = CreateRibbonObjects()
            RaiseEvent Startup(Me, EventArgs.Empty)
            For Each made In Ribbons
                made.OnLoad()
            Next
        End Sub
    End Class

End Namespace

Namespace Microsoft.Office.Tools.Ribbon

    Public Class RibbonUIEventArgs
        Inherits EventArgs
    End Class

    Public Class RibbonControlEventArgs
        Inherits EventArgs
    End Class

    Public Class RibbonBase
        Public Event Load As EventHandler(Of RibbonUIEventArgs)

        Friend Sub OnLoad()
            RaiseEvent Load(Me, New RibbonUIEventArgs)
        End Sub

        ''' <summary>Host side: the control of that name, as the user finds it on the ribbon.</summary>
        Public Function Control(name As String) As RibbonControl
            Dim flags = System.Reflection.BindingFlags.Instance Or System.Reflection.BindingFlags.Public Or System.Reflection.BindingFlags.NonPublic
            Return Me.GetType().GetProperty(name, flags).GetValue(Me)
        End Function
    End Class

    Public Class RibbonControl
        Public Name As String
        Public Tag As Object
        Public Enabled As Boolean = True
        Public Visible As Boolean = True
        Public Event Click(sender As Object, e As RibbonControlEventArgs)

        ''' <summary>Host side: a user's click, which a disabled or hidden control does not take.</summary>
        Public Overridable Sub PerformClick()
            If Enabled AndAlso Visible Then RaiseEvent Click(Me, New RibbonControlEventArgs)
        End Sub
    End Class

    Public Class RibbonButton
        Inherits RibbonControl
    End Class

    Public Class RibbonGroup
        Inherits RibbonControl
    End Class

    Public Class RibbonCheckBox
        Inherits RibbonControl
        Public Checked As Boolean

        Public Overrides Sub PerformClick()
            If Enabled AndAlso Visible Then Checked = Not Checked
            MyBase.PerformClick()
        End Sub
    End Class

End Namespace
