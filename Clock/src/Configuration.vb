Public Class ConfigHelper

    Public Shared Sub Load()
        Dim LM As Microsoft.Win32.RegistryKey
        Dim CU As Microsoft.Win32.RegistryKey
        LM = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("Software\SeltaZo\Clock")
        ' The path ends with a backslash so a file name can be appended directly.
        modMain.Config.Path = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\SeltaZo\Clock Screensaver\"

        CU = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\SeltaZo\Clock")
        If LM IsNot Nothing Then LM.Close()
        ' Without the key, as on a first run, the defaults stay.
        If CU Is Nothing Then Exit Sub
        ' A missing value comes back as Nothing, which these conversions turn into 0 or False; a
        ' missing Skin keeps the current one.
        modMain.Config.After = Convert.ToInt32(CU.GetValue("After"))
        modMain.Config.Change = Convert.ToBoolean(CU.GetValue("Change"))
        modMain.Config.Random = Convert.ToBoolean(CU.GetValue("Random"))
        modMain.Config.Skin = CU.GetValue("Skin", modMain.Config.Skin).ToString
        CU.Close()
    End Sub
    Public Shared Sub Save()


        Dim CU As Microsoft.Win32.RegistryKey
        ' The key is opened writable, and made if missing. Every value is stored as a string, so
        ' Load converts each one back.
        CU = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("Software\SeltaZo\Clock")
        CU.SetValue("After", modMain.Config.After.ToString)
        CU.SetValue("Change", modMain.Config.Change.ToString)
        CU.SetValue("Random", modMain.Config.Random.ToString)
        CU.SetValue("Skin", modMain.Config.Skin)
        CU.Close()


    End Sub
End Class

''' <summary>
''' These defaults stay in effect until Load overwrites them from the registry.
''' </summary>
Public Class Configuration
    Private _Skin As String = "Clock1"
    Private _Change As Boolean = True
    Private _After As Integer = 1
    Private _Random As Boolean = True
    ''' <summary>
    ''' Path has no default and is set only by Load.
    ''' </summary>
    Private _Path As String
    Public Property Skin() As String
        Set(ByVal value As String)
            _Skin = value
        End Set
        Get
            Return _Skin
        End Get
    End Property
    Public Property Change() As Boolean
        Set(ByVal value As Boolean)
            _Change = value
        End Set
        Get
            Return _Change
        End Get
    End Property
    Public Property After() As Integer
        Set(ByVal value As Integer)
            _After = value
        End Set
        Get
            Return _After
        End Get
    End Property
    Public Property Random() As Boolean
        Set(ByVal value As Boolean)
            _Random = value
        End Set
        Get
            Return _Random
        End Get
    End Property
    Public Property Path() As String
        Set(ByVal value As String)
            _Path = value
        End Set
        Get
            Return _Path
        End Get
    End Property


End Class
