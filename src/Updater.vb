''' <summary>The update window that callupdatecheck fills from the licence service's answer.</summary>
Public Class Updater
    Inherits Form

    ''' <summary>
    ''' Label1 and Label4 carry fixed text. Label2, Label3, Label5 and LinkLabel1 start empty and
    ''' get their text from outside this class.
    ''' </summary>
    Friend WithEvents Label1 As New Label With {.AutoSize = True, .Text = "A new version is available."}
    Friend WithEvents Label2 As New Label With {.AutoSize = True}
    Friend WithEvents Label3 As New Label With {.AutoSize = True}
    Friend WithEvents Label4 As New Label With {.AutoSize = True, .Text = "Details:"}
    Friend WithEvents LinkLabel1 As New LinkLabel With {.AutoSize = True}
    Friend WithEvents Label5 As New Label With {.AutoSize = True}
    Friend WithEvents Button1 As New Button With {.AutoSize = True, .Text = "Download"}

    Public Sub New()
        Text = "Update check"
        ' A top-down flow panel stacks the controls in AddRange order, so that order is the
        ' window's layout.
        Dim panel As New FlowLayoutPanel With {.Dock = DockStyle.Fill, .FlowDirection = FlowDirection.TopDown}
        panel.Controls.AddRange({Label1, Label2, Label3, Label4, LinkLabel1, Label5, Button1})
        Controls.Add(panel)
    End Sub

    Private Sub Button1_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Button1.Click
        ' URLFile and URLInfo are read at click time and handed to Process.Start, which opens them
        ' with the system's default handler.
        Process.Start(URLFile)
    End Sub

    Private Sub LinkLabel1_LinkClicked(ByVal sender As Object, ByVal e As LinkLabelLinkClickedEventArgs) Handles LinkLabel1.LinkClicked
        Process.Start(URLInfo)
    End Sub
End Class
