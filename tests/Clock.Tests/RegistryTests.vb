Imports System.IO
Imports System.Text.RegularExpressions
Imports Microsoft.Win32
Imports Xunit

' Every test here uses the one registry key, so none may run beside another.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class RegistryTests
    ''' <summary>
    ''' Each test works under this one path in HKEY_CURRENT_USER, and most begin by deleting the
    ''' whole tree so that no value left by an earlier test is read back.
    ''' </summary>
    Private Const KeyName As String = "Software\SeltaZo\Clock"

    <Fact>
    Public Sub ShippedSettingsLoadAsTheDefaults()
        ' The False argument makes the delete quiet when the key is absent, so the test also
        ' passes on a machine where the key was never made.
        Registry.CurrentUser.DeleteSubKeyTree(KeyName, False)
        Dim text As String = File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Clock.reg"))
        Assert.Contains("[HKEY_CURRENT_USER\" & KeyName & "]", text)
        Using key As RegistryKey = Registry.CurrentUser.CreateSubKey(KeyName)
            ' Only lines shaped "name"="value", where both parts are word characters, are copied
            ' as string values; a quoted value with spaces or a typed entry such as dword is not
            ' matched.
            For Each value As Match In Regex.Matches(text, """(\w+)""=""(\w+)""")
                key.SetValue(value.Groups(1).Value, value.Groups(2).Value)
            Next
        End Using

        ConfigHelper.Load()

        ' A new Configuration holds the built-in defaults, so this passes only while the shipped
        ' .reg file agrees with them.
        Dim defaults As New Configuration
        Assert.Equal(defaults.After, modMain.Config.After)
        Assert.Equal(defaults.Change, modMain.Config.Change)
        Assert.Equal(defaults.Random, modMain.Config.Random)
        Assert.Equal(defaults.Skin, modMain.Config.Skin)
    End Sub

    <Fact>
    Public Sub SaveThenLoadGivesBackTheSettings()
        Registry.CurrentUser.DeleteSubKeyTree(KeyName, False)
        modMain.Config = New Configuration With {.After = 7, .Change = False, .Random = False, .Skin = "Wood"}
        ConfigHelper.Save()
        ' Config is reset before Load so the values checked below must come from the registry and
        ' not from the object just saved.
        modMain.Config = New Configuration

        ConfigHelper.Load()

        Assert.Equal(7, modMain.Config.After)
        Assert.False(modMain.Config.Change)
        Assert.False(modMain.Config.Random)
        Assert.Equal("Wood", modMain.Config.Skin)
        ' Path is never set in this test, yet Load must give the per-user application-data folder.
        Assert.Equal(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\SeltaZo\Clock Screensaver\", modMain.Config.Path)
    End Sub

    <Fact>
    Public Sub LoadKeepsTheDefaultSkinWhenNoneIsStored()
        Registry.CurrentUser.DeleteSubKeyTree(KeyName, False)
        modMain.Config = New Configuration
        ConfigHelper.Load()
        Assert.Equal("Clock1", modMain.Config.Skin)

        ' The second case has the key but no Skin value in it, and Clock1 must still be kept.
        Registry.CurrentUser.CreateSubKey(KeyName).Close()
        ConfigHelper.Load()
        Assert.Equal("Clock1", modMain.Config.Skin)
    End Sub

    <Fact>
    Public Sub RegisterSaveStoresTheThreeValues()
        Registry.CurrentUser.DeleteSubKeyTree(KeyName, False)

        Register.Save("Ada", "Lovelace", "CLC05-2010-191146")

        Assert.Equal("Ada", Register.FirstName())
        Assert.Equal("Lovelace", Register.LastName())
        ' The serial is read straight from the key, because this test calls no reader for it.
        Using key As RegistryKey = Registry.CurrentUser.OpenSubKey(KeyName)
            Assert.Equal("CLC05-2010-191146", key.GetValue("SerialNumber"))
        End Using
    End Sub

    <Fact>
    Public Sub IsRegisteredRefusesAMissingKey()
        Registry.CurrentUser.DeleteSubKeyTree(KeyName, False)
        Assert.False(Register.IsRegistered())
    End Sub

    ' Each serial breaks one rule: the length, the prefix, a zero month, a zero year, the checksum.
    <Theory>
    <InlineData("CLC05-2010-1911450")>
    <InlineData("CLK05-2010-191145")>
    <InlineData("CLC00-2010-190950")>
    <InlineData("CLC05-0000-000195")>
    <InlineData("CLC05-2010-191146")>
    Public Sub IsRegisteredRefusesAMalformedSerial(ByVal serial As String)
        ' Saving over the earlier values replaces the serial for each case, so each run checks
        ' only its own serial.
        Register.Save("Ada", "Lovelace", serial)
        Assert.False(Register.IsRegistered())
    End Sub
End Class
