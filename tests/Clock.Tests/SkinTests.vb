Imports System.IO
Imports System.Xml
Imports Xunit

Public Class SkinTests

    <Fact>
    Public Sub ShippedSkinNamesTheCanvasesOfTheFaceSize()
        ' Loads the shipped skin that is copied beside the test assembly.
        Dim doc As XmlDocument = ImageHelper.Load(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Clock1.xaml"))
        Assert.Equal("Canvas", doc.DocumentElement.Name)

        Dim canvases As New Dictionary(Of String, XmlElement)
        For Each canvas As XmlElement In doc.GetElementsByTagName("Canvas")
            ' A canvas may be named by x:Name in the XAML namespace or by a plain Name. The
            ' missing one gives an empty string, so joining the two yields whichever name is set.
            canvases(canvas.GetAttribute("Name", "http://schemas.microsoft.com/winfx/2006/xaml") & canvas.GetAttribute("Name")) = canvas
        Next
        ' The hands turn about their canvas's centre, so each canvas is as large as the face.
        For Each name In {"Hour", "Minute", "Second"}
            ' Sizes are compared as attribute text, so "300" and "300.0" would count as different.
            Assert.Equal(canvases("Background").GetAttribute("Width"), canvases(name).GetAttribute("Width"))
            Assert.Equal(canvases("Background").GetAttribute("Height"), canvases(name).GetAttribute("Height"))
        Next
    End Sub

    <Fact>
    Public Sub LoadMakesImageSourcesRelativeToTheSkinFolder()
        Dim dir As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Directory.CreateDirectory(dir)
        ' The skin refers to its image by a bare file name.
        File.WriteAllText(Path.Combine(dir, "Face.xaml"), "<Canvas xmlns=""http://schemas.microsoft.com/winfx/2006/xaml/presentation""><Image Source=""face.png"" /></Canvas>")

        Dim doc As XmlDocument = ImageHelper.Load(Path.Combine(dir, "Face.xaml"))

        ' Load rewrites the source as the skin folder, a backslash and the file name.
        Assert.Equal(dir & "\face.png", doc.GetElementsByTagName("Image")(0).Attributes("Source").Value)
        ' The temp folder is removed only when the assertion passes; a failure leaves it behind.
        Directory.Delete(dir, True)
    End Sub
End Class
