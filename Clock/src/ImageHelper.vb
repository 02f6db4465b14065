' Loads a skin XML file and prefixes each Image element's Source with the skin file's folder, so
' relative image names resolve from there.
Imports System.Xml
Public Class ImageHelper

    Public Shared Function Load(ByVal File As String) As XmlDocument
        Dim Info As New IO.FileInfo(File)

        Dim skin As New XmlDocument
        skin.XmlResolver = Nothing
        skin.Load(File)
        Dim xImages As XmlNodeList = skin.GetElementsByTagName("Image")


        Dim source As String
        For Index As Integer = 0 To xImages.Count - 1
            source = xImages.Item(Index).Attributes("Source").Value
            ' For example, Source face.png in C:\Skins\a.xml becomes C:\Skins\face.png.
            xImages.Item(Index).Attributes("Source").Value = Info.DirectoryName & "\" & source
        Next
        Return skin
    End Function
End Class
