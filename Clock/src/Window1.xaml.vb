' Runs the screensaver window: on its first activation it loads settings, lists the skin files,
' builds the clock from one skin and starts its timers. Each skin is a XAML canvas whose named
' parts Wall, Background, Hour, Minute, Second and Glass are copied into LayoutRoot, and Rotate
' turns the hand canvases to the current time once a second. A second timer changes skins in
' sequence or at random when changing is enabled, and a third ends the session after three minutes
' when the registration check fails. Any key press, mouse click or mouse move of more than 10
' pixels closes the window.
Imports System.IO
Imports System.Xml
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Markup

Public Class Window1

    ''' <summary>
    ''' Guards the one-time setup, because Activated fires again every time the window regains
    ''' focus.
    ''' </summary>
    Private bActivated As Boolean = False

    Private WithEvents TimerClock As New System.Windows.Threading.DispatcherTimer
    Private WithEvents TimerRandom As New System.Windows.Threading.DispatcherTimer
    Private WithEvents TimerRegister As New System.Windows.Threading.DispatcherTimer

    Private canvasWall As New Canvas
    Private canvasBackground As New Canvas
    Private canvasHour As New Canvas
    Private canvasMinute As New Canvas
    Private canvasSecond As New Canvas
    Private canvasGlass As New Canvas

    ''' <summary>
    ''' Skin names without the .xaml extension, in the order Directory.GetFiles returned them;
    ''' LoadSkin steps through this order.
    ''' </summary>
    Private lstSkins As New List(Of String)


    ' screensaver ********************************************************************************

    Private Sub AppExit()
        ' The timers stop before the window closes, so no tick runs against a closing window.
        TimerClock.Stop()
        TimerRandom.Stop()

        Me.Cursor = Cursors.Arrow
        Me.Close()
    End Sub

    ' window *************************************************************************************

    Private Sub Window1_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated

        If Not bActivated Then
            ' Config must be loaded first, because the skins path and all three timer intervals
            ' read from it.
            ConfigHelper.Load()

            ' skins
            Dim strSkinsPath As String = modMain.Config.Path & "Skins\"
            Dim fileSkins As String() = Directory.GetFiles(strSkinsPath, "*.xaml")
            Dim strSkin As String
            Dim fiSkin As FileInfo

            For Each strSkin In fileSkins
                fiSkin = New FileInfo(strSkin)
                ' Only the bare name is kept; LoadSkin adds the folder and extension back when it
                ' builds the path.
                lstSkins.Add(fiSkin.Name.Replace(".xaml", ""))
            Next

            Me.Cursor = Cursors.None

            LoadSkin()

            TimerClock.Interval = New TimeSpan(0, 0, 1)
            ' The TimeSpan arguments are hours, minutes and seconds, so Config.After counts
            ' minutes.
            TimerRandom.Interval = New TimeSpan(0, modMain.Config.After, 0)
            TimerRegister.Interval = New TimeSpan(0, 3, 0)

            TimerClock.Start()
            If modMain.Config.Change Then TimerRandom.Start()
            ' An unregistered copy gets a three-minute session before TimerRegister_Tick ends it.
            If Not Register.IsRegistered Then TimerRegister.Start()

            bActivated = True
        End If
    End Sub

    Private Sub Window1_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles Me.KeyUp
        AppExit()
    End Sub

    Private Sub Window1_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        Rotate()
    End Sub

    Private MousePosition As Point
    Private bActive As Boolean = False
    Private Sub Window1_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles Me.MouseDown
        AppExit()
    End Sub

    Private Sub Window1_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Input.MouseEventArgs) Handles Me.MouseMove
        Dim mp As Point = e.MouseDevice.GetPosition(Me)

        ' The first move only records a reference point, since a move event can arrive without
        ' real movement; later moves exit only when the pointer is more than 10 pixels away on
        ' either axis.
        If Not bActive Then
            MousePosition = mp
            bActive = True
        Else
            If Math.Abs(MousePosition.X - mp.X) > 10 OrElse Math.Abs(MousePosition.Y - mp.Y) > 10 Then AppExit()
        End If
    End Sub

    Private Sub TimerClock_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles TimerClock.Tick
        Rotate()
    End Sub

    ' clock **************************************************************************************

    Private Sub Rotate()
        ' Seconds and minutes step 6 degrees and hours 30. At 15:20:30, h=450, m=120 and s=180, so
        ' the hour hand turns 450+10 (the same as 100) and the minute hand turns 120+3=123
        ' degrees.
        Dim s As Double = 6 * Now.Second
        Dim m As Double = 6 * Now.Minute
        Dim h As Double = 30 * Now.Hour

        canvasHour.LayoutTransform = New RotateTransform(h + m * (1 / 12))
        canvasMinute.LayoutTransform = New RotateTransform(m + s * (1 / 60))
        canvasSecond.LayoutTransform = New RotateTransform(s)
    End Sub

    Private Sub LoadSkin()
        ' Clearing first removes the previous skin's canvases, so a skin change never stacks two
        ' clocks.
        LayoutRoot.Children.Clear()

        ' skins
        Dim strSkinsPath As String = modMain.Config.Path & "Skins\"
        Dim xDoc As XmlDocument
        Dim xReader As XmlTextReader
        Dim canvasSkin As Canvas

        If modMain.Config.Change Then
            If modMain.Config.Random Then
                Randomize(Now.Millisecond)
                ' Int drops the fraction, so each index from 0 to Count-1 is equally likely.
                Dim i As Integer = CInt(Int(Rnd() * lstSkins.Count))

                modMain.Config.Skin = lstSkins(i)

            Else
                Dim i As Integer

                ' Sequential mode moves to the skin after the saved one and wraps from the last
                ' back to the first; with three skins at index 2, j becomes 3 and then 0. If the
                ' saved name is not in the list, Skin stays unchanged.
                For i = 0 To lstSkins.Count - 1
                    If modMain.Config.Skin = lstSkins(i) Then
                        Dim j As Integer = i + 1
                        If j > lstSkins.Count - 1 Then j = 0

                        modMain.Config.Skin = lstSkins(j)

                        Exit For
                    End If
                Next
            End If

            ' Saving the choice lets the next start resume from this skin.
            ConfigHelper.Save()
        End If

        xDoc = ImageHelper.Load(strSkinsPath & modMain.Config.Skin & ".xaml")
        ' The loaded document is turned back into text so that XamlReader can parse it into live
        ' elements.
        xReader = New XmlTextReader(New StringReader(xDoc.OuterXml))

        canvasSkin = CType(XamlReader.Load(xReader), Canvas)

        'wall
        Try
            ' Wall is optional: when the skin lacks it, FindName returns Nothing, cloning throws,
            ' and the empty Catch leaves the earlier canvasWall in place. Unlike the other parts,
            ' it is stretched to fill the window.
            canvasWall = CType(CloneUsingXaml(canvasSkin.FindName("Wall")), Canvas)
            canvasWall.HorizontalAlignment = Windows.HorizontalAlignment.Stretch
            canvasWall.VerticalAlignment = Windows.VerticalAlignment.Stretch
            canvasWall.Margin = New Thickness(0)

            LayoutRoot.Children.Add(canvasWall)
        Catch
        End Try

        'background
        canvasBackground = CType(CloneUsingXaml(canvasSkin.FindName("Background")), Canvas)
        ' Background and the three hands have no Try, so a skin missing any of them makes LoadSkin
        ' throw.
        canvasBackground.HorizontalAlignment = Windows.HorizontalAlignment.Center
        canvasBackground.VerticalAlignment = Windows.VerticalAlignment.Center

        'hour hand
        canvasHour = CType(CloneUsingXaml(canvasSkin.FindName("Hour")), Canvas)
        canvasHour.HorizontalAlignment = Windows.HorizontalAlignment.Center
        canvasHour.VerticalAlignment = Windows.VerticalAlignment.Center

        'minute hand
        canvasMinute = CType(CloneUsingXaml(canvasSkin.FindName("Minute")), Canvas)
        canvasMinute.HorizontalAlignment = Windows.HorizontalAlignment.Center
        canvasMinute.VerticalAlignment = Windows.VerticalAlignment.Center

        'second hand
        canvasSecond = CType(CloneUsingXaml(canvasSkin.FindName("Second")), Canvas)
        canvasSecond.HorizontalAlignment = Windows.HorizontalAlignment.Center
        canvasSecond.VerticalAlignment = Windows.VerticalAlignment.Center

        ' Adding after Wall and before Glass sets the drawing order: wall at the back, then the
        ' face, the hour, minute and second hands, and glass on top.
        LayoutRoot.Children.Add(canvasBackground)
        LayoutRoot.Children.Add(canvasHour)
        LayoutRoot.Children.Add(canvasMinute)
        LayoutRoot.Children.Add(canvasSecond)

        'glass
        Try
            ' Glass is optional in the same way as Wall.
            canvasGlass = CType(CloneUsingXaml(canvasSkin.FindName("Glass")), Canvas)
            canvasGlass.HorizontalAlignment = Windows.HorizontalAlignment.Center
            canvasGlass.VerticalAlignment = Windows.VerticalAlignment.Center

            LayoutRoot.Children.Add(canvasGlass)
        Catch
        End Try

        ' The hands are set to the current time at once instead of waiting for the next one-second
        ' tick.
        Rotate()

        canvasWall.Visibility = Windows.Visibility.Visible
        canvasBackground.Visibility = Windows.Visibility.Visible
        canvasHour.Visibility = Windows.Visibility.Visible
        canvasMinute.Visibility = Windows.Visibility.Visible
        canvasSecond.Visibility = Windows.Visibility.Visible
        canvasGlass.Visibility = Windows.Visibility.Visible
    End Sub

    Private Sub TimerRandom_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles TimerRandom.Tick
        LoadSkin()
    End Sub

    ''' <summary>
    ''' The round trip through XamlWriter and XamlReader produces independent copies, so the named
    ''' parts can join LayoutRoot while the originals stay inside the parsed skin canvas.
    ''' </summary>
    Private Function CloneUsingXaml(ByVal obj As Object) As Object
        Dim strSavedObject As String = XamlWriter.Save(obj)
        Dim xReader As New XmlTextReader(New StringReader(strSavedObject))

        Return XamlReader.Load(xReader)
    End Function

    Private Sub TimerRegister_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles TimerRegister.Tick
        ' Every timer stops before the modal message box, so no skin change or repeated prompt
        ' fires while it waits.
        TimerRandom.Stop()
        TimerClock.Stop()
        TimerRegister.Stop()

        MessageBox.Show("This is trial version. To buy program go to screensaver settings.", "Clock", MessageBoxButton.OK)
        AppExit()
    End Sub
End Class
