Imports Xunit

Public Class SettingsTests
    <Fact>
    Public Sub UnsavedSettingsHaveTheirAttributeDefaults()
        ' These settings hold text, so the resolution values are compared as strings, such as
        ' "1080", and not as numbers.
        Assert.Equal("1080", Global.My.Settings.resheight)
        Assert.Equal("1920", Global.My.Settings.reswidth)
        Assert.Equal("60", Global.My.Settings.reshertz)
        Assert.Equal("MoH:CL Player", Global.My.Settings.playername)
        Assert.Equal("C:\GOG Games\Medal of Honor - Allied Assault War Chest", Global.My.Settings.installpath)
        Assert.Equal("Allied Assault", Global.My.Settings.cbxGame)
        Assert.True(Global.My.Settings.unifiedhigh)
        Assert.True(Global.My.Settings.skipintro)
        Assert.True(Global.My.Settings.masterserver)
        Assert.False(Global.My.Settings.windowed)
        Assert.False(Global.My.Settings.verticalsync)
        Assert.False(Global.My.Settings.unifiedsafemode)
    End Sub

    <Fact>
    Public Sub ChangedSettingsSurviveSaveAndReload()
        ' The original values are read before anything changes, so the Finally block can put them
        ' back.
        Dim playername As String = Global.My.Settings.playername
        Dim windowed As Boolean = Global.My.Settings.windowed
        ' Mono saves a setting that was never set as an empty value, so set them all before saving.
        For Each setting As System.Configuration.SettingsProperty In Global.My.Settings.Properties
            ' Writing back what was just read turns a default value into an explicitly set one.
            Global.My.Settings(setting.Name) = Global.My.Settings(setting.Name)
        Next
        Try
            Global.My.Settings.playername = "Sgt. Tester"
            ' Flipping the value makes sure the saved value differs from the one before, so the
            ' check cannot pass when nothing was saved.
            Global.My.Settings.windowed = Not windowed
            Global.My.Settings.Save()
            ' Reload rereads the stored values, so the asserts check what Save wrote.
            Global.My.Settings.Reload()
            Assert.Equal("Sgt. Tester", Global.My.Settings.playername)
            Assert.Equal(Not windowed, Global.My.Settings.windowed)
        Finally
            ' This runs even when an assert fails, so later tests and runs see the original
            ' values.
            Global.My.Settings.playername = playername
            Global.My.Settings.windowed = windowed
            Global.My.Settings.Save()
        End Try
    End Sub
End Class
