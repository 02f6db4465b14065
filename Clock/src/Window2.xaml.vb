' Settings window for the clock screensaver. On load it reads the stored configuration, fills the
' skin list from the .xaml files in the Skins folder, binds the form to the shared configuration
' object and shows the registration state. Selecting a skin parses its markup, copies its four
' named parts into the Preview panel, and turns the hands once to the current time. OK calls
' ConfigHelper.Save before closing; Cancel closes without calling it.
Imports System.IO
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Xml

Public Class Window2

    Sub New()
        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.

    End Sub

    ''' <summary>
    ''' These start as empty canvases so that LoadSkin can set their Visibility before any skin has
    ''' been loaded; each LoadSkin call replaces all four with new clones.
    ''' </summary>
    Private canvasBackground As New Canvas
    Private canvasHour As New Canvas
    Private canvasMinute As New Canvas
    Private canvasSecond As New Canvas

    ''' <summary>
    ''' Shared close path for OK, Cancel and the Closed event.
    ''' </summary>
    Private Sub AppExit()
        Me.Close()
    End Sub
    Private Sub Window2_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Closed
        Call AppExit()
    End Sub
    Private Sub Window2_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles MyBase.Loaded
        ' Must run first, because the skin folder path and the DataContext below both read Config.
        Call Clock.ConfigHelper.Load()
        Call CheckRegister()

        lblVersion.Text = "Clock ScreenSaver Version: 3.4"

        ' The path is concatenated directly, so Config.Path must end with a separator: "C:\Clock\"
        ' gives "C:\Clock\Skins\".
        Dim dirname As String = Clock.Config.Path & "Skins\"
        Dim arrfilenames() As String = Directory.GetFiles(dirname, "*.xaml")
        For Each FLName As String In arrfilenames
            Dim finfo As New FileInfo(FLName)
            ' Replace strips every ".xaml" in the name, not only the extension: "Blue.xaml"
            ' becomes "Blue".
            List1.Items.Add(finfo.Name.Replace(".xaml", ""))
        Next

        Me.DataContext = Clock.Config

        Me.UpdateLayout()
        ' Keeps the group's enabled state in step with the checkbox, both here and on each click.
        GroupStack1.IsEnabled = chkChange.IsChecked

    End Sub

    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles btnOK.Click
        Call ConfigHelper.Save()
        Call AppExit()
    End Sub
    Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles btnCancel.Click
        Call AppExit()
    End Sub
    Private Sub chkChange_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles chkChange.Click
        GroupStack1.IsEnabled = chkChange.IsChecked
    End Sub

    Private Sub List1_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles List1.SelectionChanged
        ' When nothing is selected, CStr yields Nothing, which VB's "=" treats as equal to "", so
        ' LoadSkin returns at once.
        Call LoadSkin(CStr(List1.SelectedItem))
    End Sub

    Private Sub LoadSkin(ByVal SkinName As String)

        If SkinName = "" Then
            Exit Sub
        End If

        canvasBackground.Visibility = Windows.Visibility.Collapsed
        canvasHour.Visibility = Windows.Visibility.Collapsed
        canvasMinute.Visibility = Windows.Visibility.Collapsed
        canvasSecond.Visibility = Windows.Visibility.Collapsed

        '=============================
        ' load skin
        '=============================

        Dim canvasSkin As Canvas

        Dim dirname As String = Config.Path & "Skins\"

        ' The skin is read as XML, turned back into text, and parsed as XAML with DTD processing
        ' prohibited; the root must be a Canvas, or DirectCast throws.
        Dim xml As XmlDocument = ImageHelper.Load(dirname & SkinName & ".xaml")
        Dim Txt As String = xml.OuterXml
        Dim reader As XmlTextReader = New XmlTextReader(New System.IO.StringReader(Txt))
        reader.DtdProcessing = DtdProcessing.Prohibit
        canvasSkin = DirectCast(System.Windows.Markup.XamlReader.Load(reader), Canvas)

        ' Each named part is copied through a XAML round trip so the copy has no parent and can be
        ' added to Preview; the skin must name a Background, Hour, Minute and Second element, each
        ' a Canvas.
        canvasBackground = CloneUsingXaml(canvasSkin.FindName("Background"))
        canvasBackground.HorizontalAlignment = Windows.HorizontalAlignment.Center
        canvasBackground.VerticalAlignment = Windows.VerticalAlignment.Center

        canvasHour = CloneUsingXaml(canvasSkin.FindName("Hour"))
        canvasHour.HorizontalAlignment = Windows.HorizontalAlignment.Center
        canvasHour.VerticalAlignment = Windows.VerticalAlignment.Center

        canvasMinute = CloneUsingXaml(canvasSkin.FindName("Minute"))
        canvasMinute.HorizontalAlignment = Windows.HorizontalAlignment.Center
        canvasMinute.VerticalAlignment = Windows.VerticalAlignment.Center

        canvasSecond = CloneUsingXaml(canvasSkin.FindName("Second"))
        canvasSecond.HorizontalAlignment = Windows.HorizontalAlignment.Center
        canvasSecond.VerticalAlignment = Windows.VerticalAlignment.Center

        ' Adding order sets stacking: the background is at the bottom and the second hand is on
        ' top.
        Preview.Children.Clear()
        Preview.Children.Add(canvasBackground)
        Preview.Children.Add(canvasHour)
        Preview.Children.Add(canvasMinute)
        Preview.Children.Add(canvasSecond)

        Call Rotate()

        canvasBackground.Visibility = Windows.Visibility.Visible
        canvasHour.Visibility = Windows.Visibility.Visible
        canvasMinute.Visibility = Windows.Visibility.Visible
        canvasSecond.Visibility = Windows.Visibility.Visible

    End Sub
    Private Function CloneUsingXaml(ByVal obj As Object) As Object
        Dim sObject As String = Markup.XamlWriter.Save(obj)
        Dim stringReader As System.IO.StringReader = New System.IO.StringReader(sObject)
        Dim xmlTextReader As New System.Xml.XmlTextReader(stringReader)

        Return System.Windows.Markup.XamlReader.Load(xmlTextReader)
    End Function
    Private Sub Rotate()

        ' Each hour is 30 degrees and each minute or second is 6 degrees: 15:20:45 gives 450, 120
        ' and 270. The hour angle uses whole hours only and is not reduced to 12 hours, so 450
        ' draws like 90.
        Dim dblHour As Double = 30 * Now.Hour
        Dim dblMinute As Double = 6 * Now.Minute
        Dim dblSecond As Double = 6 * Now.Second

        canvasHour.LayoutTransform = New RotateTransform(dblHour)
        canvasMinute.LayoutTransform = New RotateTransform(dblMinute)
        canvasSecond.LayoutTransform = New RotateTransform(dblSecond)

    End Sub

    Private Sub btnBuyNow_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles btnBuyNow.Click
        System.Diagnostics.Process.Start("IExplore.exe", "http://www.vendor.example/products/clock/purchase.aspx")
    End Sub

    Private Sub btnRegister_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles btnRegister.Click
        ' ShowDialog blocks until the registration form closes, so the status shown is refreshed
        ' afterwards.
        Dim frm As New frmRegister()
        frm.ShowDialog()
        Call CheckRegister()
    End Sub

    Private Sub CheckRegister()

        If Register.IsRegistered() Then
            btnBuyNow.Visibility = Windows.Visibility.Hidden
            btnRegister.Visibility = Windows.Visibility.Hidden
            Label5.Content = "This copy registered:"
            Label6.Content = Register.FirstName() & " " & Register.LastName()
            Label7.Content = Register.LastName()
        Else
            Dim day As Integer = Register.GetDays()
            ' Days 0 to 15 show the remaining count (day 4 gives "Remains 11 day…"); any negative
            ' value or any value above 15 shows the finished message.
            If day <= 15 And day >= 0 Then
                Label7.Content = "Remains " & (15 - day).ToString & " day from 15 days."
            Else
                Label7.Content = "The trial period is finished!"
            End If
        End If


    End Sub

    Private Sub btnAbout_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles btnAbout.Click
        System.Diagnostics.Process.Start("IExplore.exe", "http://clock.vendor.example/")
    End Sub

End Class
