Imports System.IO
Imports System.Reflection
Imports Xunit

''' <summary>
''' Runs the overlay as the program joins it: settings.txt beside the tests, the player stand-in fed
''' through player.txt, the timers' handlers called as their ticks would call them.
''' </summary>
Public Class OverlayTests

    ''' <summary>
    ''' Writing this file makes the player report playing and supply the track from its key=value
    ''' lines, and deleting it makes the player report stopped, so each test controls the player
    ''' through this path.
    ''' </summary>
    Private ReadOnly playerFile As String = Path.Combine(Application.StartupPath, "player.txt")
    ''' <summary>
    ''' Tests that rewrite this file put the shipped contents back in a Finally block, because later
    ''' tests assume the 14-point bold white-on-black settings.
    ''' </summary>
    Private ReadOnly settingsFile As String = Path.Combine(Application.StartupPath, "settings.txt")

    ''' <summary>
    ''' Reads a private instance field by its exact name; a misspelt or renamed field makes GetField
    ''' return Nothing and the call fail before any assertion runs.
    ''' </summary>
    Private Shared Function Member(ByVal overlay As iListen2, ByVal name As String) As Object
        Return GetType(iListen2).GetField(name, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(overlay)
    End Function

    ''' <summary>
    ''' Looks up the method on the runtime type of target and passes args positionally, so the count
    ''' and types must match the handler's signature.
    ''' </summary>
    Private Shared Function CallPrivate(ByVal target As Object, ByVal name As String, ByVal ParamArray args() As Object) As Object
        Return target.GetType().GetMethod(name, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(target, args)
    End Function

    ''' <summary>
    ''' Deleting the player file first means every overlay starts with the player stopped, whatever
    ''' an earlier test left behind; Show gives the form a window handle for the native style
    ''' checks.
    ''' </summary>
    Private Function StartOverlay() As iListen2
        File.Delete(playerFile)
        Dim overlay As New iListen2
        overlay.Show()
        Return overlay
    End Function

    ''' <summary>
    ''' Overwrites the whole file, so each call describes a complete track; keys left out keep the
    ''' Track defaults of an empty string or zero.
    ''' </summary>
    Private Sub Play(ByVal ParamArray fields() As String)
        File.WriteAllLines(playerFile, fields)
    End Sub

    ''' <summary>
    ''' Runs the track-polling tick handler synchronously on the test thread with a Nothing sender,
    ''' once per requested tick.
    ''' </summary>
    Private Shared Sub Poll(ByVal overlay As iListen2, Optional ByVal times As Integer = 1)
        For i As Integer = 1 To times
            CallPrivate(overlay, "songListener_Tick", Nothing, EventArgs.Empty)
        Next i
    End Sub

    ''' <summary>
    ''' Runs a single step of the fade timer's handler.
    ''' </summary>
    Private Shared Sub Fade(ByVal overlay As iListen2)
        CallPrivate(overlay, "fade_timer_Tick", Nothing, EventArgs.Empty)
    End Sub

    <Fact>
    Public Sub StartTakesTheSettingsAndHidesFromTheWindowList()
        Dim overlay As iListen2 = StartOverlay()
        Dim font As Font = Member(overlay, "draw_font")
        Assert.Equal(14, font.Size)
        Assert.True(font.Bold)
        Assert.Equal(Color.White.ToArgb, CType(Member(overlay, "draw_color"), SolidBrush).Color.ToArgb)
        Assert.Equal(Color.Black.ToArgb, overlay.BackColor.ToArgb)
        Assert.Equal(Color.Black.ToArgb, overlay.TransparencyKey.ToArgb)
        ' Index -20 reads the extended window style, and bit &H80 is the tool-window flag that
        ' keeps the overlay off the taskbar and the Alt+Tab list.
        Assert.Equal(&H80, iListen2.GetWindowLong(overlay.Handle.ToInt32, -20) And &H80)
        Assert.True(overlay.notify_icon.Visible)
        Assert.NotNull(overlay.notify_icon.Icon)
        Assert.Same(overlay.menu, overlay.notify_icon.ContextMenu)
        overlay.Dispose()
    End Sub

    <Fact>
    Public Sub OtherSettingsClearTheKeyKeepTheBackgroundAndARegularFont()
        Dim shipped As String = File.ReadAllText(settingsFile)
        Try
            ' An empty bgColor with transparent=No is expected to leave the background black, set
            ' no transparency key, and give a non-bold font even though font-style says Bold.
            File.WriteAllLines(settingsFile, {"font-family=Tahoma", "font-size=9", "font-style=Bold", "color=Yellow", "bgColor=", "transparent=No"})
            Dim overlay As iListen2 = StartOverlay()
            Assert.False(CType(Member(overlay, "draw_font"), Font).Bold)
            Assert.Equal(Color.Black.ToArgb, overlay.BackColor.ToArgb)
            Assert.True(overlay.TransparencyKey.IsEmpty)
            overlay.Dispose()
            ' Lowercase "bold" and no transparent line are expected to restore the black
            ' transparency key and the tool-window flag.
            File.WriteAllLines(settingsFile, {"font-family=Tahoma", "font-size=9", "font-style=bold", "color=Yellow", "bgColor=Black"})
            overlay = StartOverlay()
            Assert.Equal(Color.Black.ToArgb, overlay.TransparencyKey.ToArgb)
            Assert.Equal(&H80, iListen2.GetWindowLong(overlay.Handle.ToInt32, -20) And &H80)
            overlay.Dispose()
        Finally
            File.WriteAllText(settingsFile, shipped)
        End Try
    End Sub

    <Fact>
    Public Sub SettingsSkipCommentsKeepLaterHashesAndMissKeysAsNothing()
        ' The "#" line is skipped as a comment, the later "#" inside a value is kept, and when a
        ' key repeats the first value is the one returned.
        File.WriteAllLines(Path.Combine(Application.StartupPath, "rules.txt"), {"# a comment", "color=#FF0000", "color=Red"})
        Dim config As New fileReader("rules.txt")
        config.readSettings()
        Assert.Equal("#FF0000", config.value("color"))
        Assert.Null(config.value("font-size"))
    End Sub

    <Fact>
    Public Sub NewTrackShowsCentredAndHidesAfterFiftyPolls()
        Dim overlay As iListen2 = StartOverlay()
        ' With no player file, a poll must not start the fade.
        Poll(overlay)
        Assert.False(overlay.fade_timer.Enabled)

        Play("name=So What", "artist=Miles Davis", "album=Kind of Blue", "year=1959")
        Poll(overlay)
        Dim text As String = CallPrivate(overlay, "formatDataString")
        Assert.Equal("Miles Davis - Kind of Blue - 1959 - So What", text)
        Dim size As SizeF = overlay.CreateGraphics().MeasureString(text, Member(overlay, "draw_font"))
        ' The form's width is the measured text width rounded by CInt.
        Assert.Equal(CInt(size.Width), overlay.Width)
        ' Centring sets Left to half of (working width minus Width), so 2*Left+Width equals the
        ' working width, with one pixel of slack for integer division.
        Assert.InRange(2 * overlay.Left + overlay.Width, Screen.PrimaryScreen.WorkingArea.Width - 1, Screen.PrimaryScreen.WorkingArea.Width + 1)
        Assert.True(overlay.fade_timer.Enabled)
        Dim top As Integer = overlay.Top
        ' The first fade step after a new track gives an opacity of 0.05 and moves the form down
        ' one pixel.
        Fade(overlay)
        Assert.Equal(0.05, overlay.Opacity, 3)
        Assert.Equal(top + 1, overlay.Top)

        ' Fifty more polls of the same track still leave it fading in; after the 51st poll the
        ' next fade step no longer moves the form.
        Poll(overlay, 50)
        Fade(overlay)
        Assert.True(overlay.Opacity > 0.05)
        Poll(overlay)
        Fade(overlay)
        Assert.Equal(top + 1, overlay.Top)

        ' An empty album and a zero year are left out of the text, separators included.
        Play("name=Blue in Green", "artist=Miles Davis", "album=", "year=0")
        Poll(overlay)
        Assert.Equal("Miles Davis - Blue in Green", CallPrivate(overlay, "formatDataString"))
        overlay.Dispose()
    End Sub

    <Fact>
    Public Sub ChangeFontDrawsTheNextTrack()
        Dim overlay As iListen2 = StartOverlay()
        Play("name=So What", "artist=Miles Davis")
        Poll(overlay)
        Dim height As Integer = overlay.Height
        overlay.font_dialog.Font = New Font(FontFamily.GenericSerif, 28)
        ' The modal dialog blocks PerformClick, so this timer fires from the dialog's message
        ' loop, finds the form with an AcceptButton, stops itself and clicks OK.
        Dim okay As New Timer With {.Interval = 100}
        AddHandler okay.Tick, Sub()
                                  For Each dialog As Form In Application.OpenForms
                                      If dialog.AcceptButton IsNot Nothing Then
                                          okay.Stop()
                                          dialog.AcceptButton.PerformClick()
                                          Exit For
                                      End If
                                  Next
                              End Sub
        okay.Start()
        overlay.m_change_font.PerformClick()

        Play("name=Freddie Freeloader", "artist=Miles Davis")
        Poll(overlay)
        ' The new font takes effect when the next track is drawn, so a taller text makes the form
        ' taller.
        Assert.Equal(28, CType(Member(overlay, "draw_font"), Font).Size)
        Assert.True(overlay.Height > height)
        overlay.Dispose()
    End Sub

    <Fact>
    Public Sub ShowFadesInAgainAndHidesAfterTheDelay()
        Dim overlay As iListen2 = StartOverlay()
        Play("name=So What")
        Poll(overlay, 52)
        ' Show restarts the fade-in from 0.05 after the track has already hidden, and 51 polls
        ' later the fade step takes the opacity down to 0.
        overlay.m_show.PerformClick()
        Fade(overlay)
        Assert.Equal(0.05, overlay.Opacity, 3)
        Poll(overlay, 51)
        Fade(overlay)
        Assert.Equal(0, overlay.Opacity, 3)
        overlay.Dispose()
    End Sub

    <Fact>
    Public Sub RightClickOpensTheMenuAndQuitEndsTheProgram()
        Dim overlay As iListen2 = StartOverlay()
        Dim opened As Boolean = False
        AddHandler overlay.menu.Popup, Sub()
                                           opened = True
                                           ' The quit is queued with BeginInvoke so it runs from
                                           ' the menu's message loop after Popup returns, instead
                                           ' of closing the form inside the handler.
                                           overlay.BeginInvoke(New MethodInvoker(AddressOf overlay.m_quit.PerformClick))
                                       End Sub
        ' A right-button mouse-down is expected to open the tray menu at the cursor.
        CallPrivate(overlay, "OnMouseDown", New MouseEventArgs(MouseButtons.Right, 1, 5, 5, 0))
        Assert.True(opened)
        Assert.True(overlay.IsDisposed)
    End Sub

End Class
