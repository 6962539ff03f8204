''' <summary>
''' Checks the state Start leaves behind: a refused licence at level 0 with the ribbon enabled, an
''' unlock code from the registry rejected with its messages, a control whose Tag is above the level
''' refused and disabled before its job runs, and options restored from My.Settings on a fresh load.
''' </summary>
Public Class StartTests
    <Fact>
    Public Sub Start_refuses_the_licence_and_sets_the_ribbon_up_at_level_0()
        Dim ribbon = Start()
        Assert.Equal("Invalid Licence", Licence_type(0))
        Assert.Equal(0, lbitfield)
        Assert.True(ribbon.Button24.Visible)
        Assert.True(ribbon.Button1.Enabled AndAlso ribbon.Button53.Enabled AndAlso ribbon.CheckBox3.Enabled)
        Assert.Equal("0", ribbon.Button1.Tag)
    End Sub

    <Fact>
    Public Sub An_invalid_unlock_code_is_refused_with_its_message_and_leaves_level_0()
        SaveSetting("CALMEMEX_ADD_IN", "Lcode", "hgipsln", "AAAA-AAAA-AAAA-AAAA-AAAA-AAAA")
        ' The code is read from the registry; Finally deletes it so that later Start calls find
        ' none.
        Try
            Start()
        Finally
            DeleteSetting("CALMEMEX_ADD_IN")
        End Try
        Assert.StartsWith("Your unlock code for the Lite version has expired", Example.Messages(0))
        Assert.Contains("ERR102 - Invalid Unlock Code Detected", Example.Messages)
        Assert.False(unlockval)
        Assert.Equal("Invalid Licence", Licence_type(0))
        Assert.Equal(0, lbitfield)
    End Sub

    <Fact>
    Public Sub A_control_above_the_licence_level_is_refused_and_its_job_does_not_run()
        Dim ribbon = Start("name|Lost|=#REF!|")
        ' Tag 7 puts Button9 above level 0; the #REF! name, which Button9 deletes in ToolsTests,
        ' survives, showing that its job never ran.
        ribbon.Button9.Tag = "7"
        ribbon.Button9.PerformClick()
        Assert.Equal("You need CALMEMEX Add-In for Excel - Personal to do that.", Example.Messages.Single())
        Assert.False(ribbon.Button9.Enabled)
        Assert.Single(Example.App.ActiveWorkbook.Names)
    End Sub

    <Fact>
    Public Sub Options_are_kept_in_the_settings_and_read_when_the_ribbon_loads()
        Dim ribbon = Start()
        ribbon.CheckBox1.PerformClick()
        ribbon.CheckBox2.PerformClick()
        ribbon.Button16.PerformClick()
        Assert.True(showautonames AndAlso incblanks AndAlso Not word_captions)
        Assert.Equal(4, onslide)

        ' Clearing the globals and loading again through Example.Start, without Host.Start
        ' resetting My.Settings, shows that the check boxes and globals come back from the saved
        ' settings.
        showautonames = False
        incblanks = False
        onslide = 1
        Dim file = IO.Path.GetTempFileName()
        IO.File.WriteAllText(file, "sheet|Data")
        Example.Start(file)
        ribbon = Globals.Ribbons.Ribbon1
        Assert.True(ribbon.CheckBox1.Checked AndAlso ribbon.CheckBox2.Checked AndAlso Not ribbon.CheckBox3.Checked)
        Assert.True(showautonames AndAlso incblanks)
        Assert.Equal(4, onslide)
    End Sub
End Class
