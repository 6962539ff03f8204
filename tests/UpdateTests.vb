Imports System.Net

Public Class UpdateTests
    ''' <summary>
    ''' xUnit builds a new instance for each test, so each test serves its files from a fresh
    ''' folder.
    ''' </summary>
    Private ReadOnly folder As String = IO.Directory.CreateDirectory(IO.Path.GetTempFileName() & ".www").FullName

    ''' <summary>Serves an update file of nine lines, as readfile reads them, from the stubs web host.</summary>
    Private Function Serve(first As String, autocheck As String, offers As String) As HttpListener
        ' Of the two offer blocks, the test below expects add_URL to come from the second, which
        ' points at the local host.
        IO.File.WriteAllLines(IO.Path.Combine(folder, "update.txt"), {first, "Autocheck " & autocheck, "Dayscheck=5", "Offers N", "Offer URL=http://licensed.example/",
                                                                      "Offer days 7", "Offers " & offers, "Offer URL=" & Served & "offers", "Offer days 3"})
        ' Port 18765 is the one in Host.Served; sharing it is one reason the tests run one at a
        ' time.
        Return WebHost.Start(18765, folder)
    End Function

    <Fact>
    Public Sub Update_check_offers_a_newer_version_or_says_there_is_none()
        Dim server = Serve("CALMEMEX2.0.0.0", "N", "N")
        Dim ribbon = Start()
        Try
            Example.Answers.Enqueue("No")
            ribbon.Button12.PerformClick()
            ' A first line without the CALMEMEX prefix, and later a stopped server, end in No
            ' Update trigger exists rather than a comparison.
            IO.File.WriteAllText(IO.Path.Combine(folder, "update.txt"), "VERSION2.0.0.0")
            ribbon.Button12.PerformClick()
            IO.File.WriteAllText(IO.Path.Combine(folder, "update.txt"), "CALMEMEX2.0.0.0")
            ' With the installed version equal to the served one, the check reports the latest
            ' version.
            My.Settings.version = "2.0.0.0"
            ribbon.Button12.PerformClick()
        Finally
            server.Stop()
        End Try
        ribbon.Button12.PerformClick()
        Assert.StartsWith("A new version of this software is available.", Example.Messages(0))
        Dim latest = "You have the latest version" & vbCr, none = "No Update trigger exists"
        Assert.Equal({latest, none, latest, latest, none}, Example.Messages.Skip(1))
    End Sub

    <Fact>
    Public Sub Start_reads_the_update_file_opens_the_offers_when_due_and_checks_for_updates()
        Dim server = Serve("CALMEMEX1.0.0.0", "Y", "Y")
        ' Both dates start in the past, so Start finds the offers and the update check due.
        My.Settings.lastadd = Today.AddDays(-1)
        checkdate = Today.AddDays(-1)
        Try
            Dim ribbon = Start()
            Assert.True(My.Settings.Autocheck AndAlso My.Settings.adds)
            Assert.Equal(Served & "offers", My.Settings.add_URL)
            Assert.Equal(5, My.Settings.dayschecks)
            ' This matches yesterday's lastadd moved on by the 3 of the last Offer days line,
            ' while checkdate is Today plus Dayscheck=5.
            Assert.Equal(Today.AddDays(2), My.Settings.lastadd)
            Assert.Equal(Today.AddDays(5), My.Settings.checkdate)
            Assert.Single(Application.OpenForms.OfType(Of Form1))

            ' With lastadd now ahead, a normal check opens no window, while immediate and Button24
            ' each add one, three in all.
            checkadds("normal")
            Assert.Single(Application.OpenForms.OfType(Of Form1))
            checkadds("immediate")
            ribbon.Button24.PerformClick()
            Assert.Equal(3, Application.OpenForms.OfType(Of Form1).Count())
            Assert.Empty(Example.Messages)
        Finally
            server.Stop()
        End Try
    End Sub

    <Fact>
    Public Sub Versions_are_compared_field_by_field()
        ' Fields compare as numbers, so 1.10 is later than 1.9; equal versions keep the installed
        ' one, and an empty installed string loses.
        Assert.Equal("Uselatest", sortnumerical("1.10.0.0", "1.9.0.0"))
        Assert.Equal("UseInstalled", sortnumerical("1.9.0.0", "1.10.0.0"))
        Assert.Equal("UseInstalled", sortnumerical("1.2.3.4", "1.2.3.4"))
        Assert.Equal("Uselatest", sortnumerical("3.0.0.0", "2.9.9.9"))
        Assert.Equal("Uselatest", sortnumerical("0.0.0.1", ""))
    End Sub

    <Fact>
    Public Sub Licence_service_refusal_shows_the_software_up_to_date()
        Dim server = Serve("CALMEMEX1.0.0.0", "N", "N")
        Try
            ' The web host answers every POST with its refusal, whose REFUSED code the Updater
            ' shows in Label5 with the link parts hidden.
            Start().Button13.PerformClick()
        Finally
            server.Stop()
        End Try
        Dim window = Application.OpenForms.OfType(Of Updater).Single()
        Assert.Equal("Your software is up to date.", window.Label1.Text)
        Assert.Matches("^Installed Version: \d+\.\d+\.\d+\.\d+$", window.Label2.Text)
        Assert.Equal("REFUSED", window.Label5.Text)
        Assert.False(window.Label3.Visible OrElse window.Label4.Visible OrElse window.Button1.Visible OrElse window.LinkLabel1.Visible)
    End Sub

    ''' <summary>Clicks Button13 while a licence service answers with the status and body given; returns the request.</summary>
    Private Function CheckWithService(status As Integer, body As String) As String
        Dim ribbon = Start()
        Dim listener As New HttpListener
        listener.Prefixes.Add(Served)
        listener.Start()
        Dim request As String = Nothing
        ' The task answers one request only, with the given status and body, and keeps what the
        ' add-in sent.
        Dim service = Task.Run(Sub()
                                   Dim context = listener.GetContext()
                                   request = New IO.StreamReader(context.Request.InputStream).ReadToEnd()
                                   Dim answer = Text.Encoding.UTF8.GetBytes(body)
                                   context.Response.StatusCode = status
                                   context.Response.OutputStream.Write(answer, 0, answer.Length)
                                   context.Response.Close()
                               End Sub)
        Try
            ribbon.Button13.PerformClick()
            ' Waiting ensures request is set before it is returned, and closing the listener frees
            ' the port for the next call.
            service.Wait()
        Finally
            listener.Close()
        End Try
        Return request
    End Function

    <Fact>
    Public Sub Licence_service_GOURL_shows_the_latest_version_and_its_link()
        ' No SOAP envelope is needed: LicenseUpdateCheck inside any root element is read.
        Dim request = CheckWithService(200, "<a><LicenseUpdateCheck><Status>0</Status><ResultCode>0</ResultCode><VersionString>9.9</VersionString>" &
                                       "<LatestFreeVersion>9.9</LatestFreeVersion><ShortMessage>New</ShortMessage><URLInfo>" & Served & "info</URLInfo>" &
                                       "<URLFileServerName>" & Served & "file</URLFileServerName><ActionToTake>GOURL</ActionToTake></LicenseUpdateCheck></a>")
        Dim window = Application.OpenForms.OfType(Of Updater).Single()
        Assert.Equal("Latest version: 9.9", window.Label3.Text)
        Assert.Equal(Served & "info", window.LinkLabel1.Text)
        Assert.Equal(Served & "file", URLFile)
        ' The request carries the installed version, the same one Label2 shows.
        Assert.Contains("<Version>" & window.Label2.Text.Replace("Installed Version: ", "") & "</Version>", request)
    End Sub

    <Fact>
    Public Sub Licence_service_error_or_fault_is_reported_and_opens_no_window()
        Dim failed = "The update check failed: the licence service gave no answer"
        ' Each call goes through Host.Start, which clears Messages, so Single checks each failure
        ' on its own; an HTTP 500 and a SOAP fault give the same message.
        CheckWithService(500, "Server Error")
        Assert.Equal(failed, Example.Messages.Single())
        CheckWithService(200, "<Envelope><Body><Fault><Reason>Down</Reason></Fault></Body></Envelope>")
        Assert.Equal(failed, Example.Messages.Single())
        Assert.Empty(Application.OpenForms.OfType(Of Updater))
    End Sub
End Class
