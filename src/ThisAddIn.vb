Imports Microsoft.Office.Interop

''' <summary>The class the host loads: it makes the ribbon, then runs the start.</summary>
Public Class ThisAddIn
    Inherits Microsoft.Office.Tools.AddInBase

    Friend Application As Excel.Application

    ''' <summary>
    ''' Sets Globals.ThisAddIn and Application before creating Ribbon1, so code that reaches them
    ''' through Globals finds them set once the ribbon exists. The one ribbon made is the one
    ''' returned.
    ''' </summary>
    Protected Overrides Function CreateRibbonObjects() As RibbonBase()
        Globals.ThisAddIn = Me
        Application = HostApplication
        Globals.Ribbons.Ribbon1 = New Ribbon1()
        Return {Globals.Ribbons.Ribbon1}
    End Function

    ''' <summary>
    ''' Runs in a fixed order: the licence dialog, then checkadds, then autoupdate only when the
    ''' saved Autocheck setting is True.
    ''' </summary>
    Private Sub ThisAddIn_Startup(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Startup
        licencedialog()
        checkadds("normal")
        If My.Settings.Autocheck Then autoupdate()
    End Sub
End Class

Friend NotInheritable Class Globals
    Friend Shared ThisAddIn As ThisAddIn
    Friend Shared ReadOnly Ribbons As New ThisRibbonCollection
End Class

Friend NotInheritable Class ThisRibbonCollection
    Friend Ribbon1 As Ribbon1
End Class
