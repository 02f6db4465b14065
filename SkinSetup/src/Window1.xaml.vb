' Lets the user browse for a skin archive and install it into the same per-user skins folder that
' the command-line path uses, extracting only entries that resolve inside that folder.
Imports System.Windows
Imports Ionic.Zip
Imports Microsoft.Win32

''' <summary>
''' Interaction logic for Window1.xaml
''' </summary>
Partial Public Class Window1

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Button2.Click
        ' The path comes straight from the text box, whether it was typed or filled in by
        ' Button1_Click.
        Dim filename = TextBox1.Text
        Dim coreKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("Software\SeltaZo\Clock")
        Dim skinLocation = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\SeltaZo\Clock Screensaver\Skins\"

        Using zipFile = Ionic.Zip.ZipFile.Read(filename)
            For Each zipEntry In zipFile
                If IsInsideFolder(skinLocation, zipEntry.FileName) Then
                    zipEntry.Extract(skinLocation, ExtractExistingFileAction.OverwriteSilently)
                End If
            Next
        End Using
        If coreKey IsNot Nothing Then coreKey.Close()


        MessageBox.Show("Clock Screensaver Skin Successfully Instaled.", "Skin Setup", _
                MessageBoxButton.OK, MessageBoxImage.Information)

        ' The window closes only after the message is dismissed, because MessageBox.Show blocks
        ' until then.
        Me.Close()
        
    End Sub

    Private Shared Function IsInsideFolder(ByVal baseFolder As String, ByVal entryName As String) As Boolean
        Dim basePath = System.IO.Path.GetFullPath(baseFolder)
        ' A trailing separator is appended so that a sibling such as "Skins2\a.png" cannot pass
        ' the prefix test against "Skins".
        If Not basePath.EndsWith(System.IO.Path.DirectorySeparatorChar.ToString()) Then
            basePath &= System.IO.Path.DirectorySeparatorChar
        End If
        Dim targetPath = System.IO.Path.GetFullPath(System.IO.Path.Combine(basePath, entryName))
        ' Case is ignored, so "...\skins\a.png" still counts as inside "...\Skins\".
        Return targetPath.StartsWith(basePath, StringComparison.OrdinalIgnoreCase)
    End Function

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Button1.Click
        Dim dialog As New OpenFileDialog()
        dialog.Filter = "Clock Skin|*.clockskin|All Files|*.*"
        Dim result = dialog.ShowDialog()

        ' ShowDialog returns a nullable Boolean, and only an accepted dialog gives True, so
        ' cancelling leaves the text box unchanged.
        If result = True Then
            TextBox1.Text = dialog.FileName
        End If
    End Sub
End Class
