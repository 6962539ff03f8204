''' <summary>The offers window: checkforadds shows the offers page in it.</summary>
Public Class Form1
    Inherits Form

    Friend WithEvents WebBrowser1 As New WebBrowser With {.Dock = DockStyle.Fill}

    Public Sub New()
        Text = "Offers"
        Controls.Add(WebBrowser1)
    End Sub
End Class
