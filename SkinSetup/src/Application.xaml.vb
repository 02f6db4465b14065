' Installs a skin archive into the per-user Clock Screensaver skins folder when a path is passed
' on the command line, and otherwise opens Window1 so the user can pick one. Each entry is checked
' by IsInsideFolder before it is extracted.
Imports System.Windows
Imports Ionic.Zip
Imports Microsoft.Win32

Partial Public Class Application

    Private Sub Application_Startup(ByVal sender As Object, ByVal e As System.Windows.StartupEventArgs)

        'Application is run
        ' Process command line args
        Dim filename As String
        ' Only the first argument is read as the archive path; any others are ignored.
        If e.Args IsNot Nothing AndAlso e.Args.Length > 0 Then
            filename = e.Args(0)

            Dim coreKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("Software\SeltaZo\Clock")
            Dim skinLocation = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\SeltaZo\Clock Screensaver\Skins\"

            Using zipFile = Ionic.Zip.ZipFile.Read(filename)
                For Each zipEntry In zipFile
                    If IsInsideFolder(skinLocation, zipEntry.FileName) Then
                        ' Existing files with the same name are replaced without a prompt, so
                        ' reinstalling a skin updates it.
                        zipEntry.Extract(skinLocation, ExtractExistingFileAction.OverwriteSilently)
                    End If
                Next
            End Using
            If coreKey IsNot Nothing Then coreKey.Close()


            MessageBox.Show("Clock Screensaver Skin Successfully Instaled.", "Skin Setup", _
                    MessageBoxButton.OK, MessageBoxImage.Information)
            ' No window was opened, so nothing else ends the application.
            Application.Current.Shutdown()
        Else
            Dim dialog As New Window1
            dialog.ShowDialog()
        End If

    End Sub

    Private Shared Function IsInsideFolder(ByVal baseFolder As String, ByVal entryName As String) As Boolean
        Dim basePath = System.IO.Path.GetFullPath(baseFolder)
        If Not basePath.EndsWith(System.IO.Path.DirectorySeparatorChar.ToString()) Then
            basePath &= System.IO.Path.DirectorySeparatorChar
        End If
        ' For an entry named "..\x.txt", GetFullPath resolves to the parent of the Skins folder,
        ' which fails the prefix test, so that entry is skipped.
        Dim targetPath = System.IO.Path.GetFullPath(System.IO.Path.Combine(basePath, entryName))
        Return targetPath.StartsWith(basePath, StringComparison.OrdinalIgnoreCase)
    End Function


End Class
