' Shows the current iTunes track's details in a small borderless window at the top centre of the
' primary screen. songListener polls iTunes; when the track name changes it redraws and starts
' fade_timer sliding the window down and fading it in, and after hide_delay unchanged ticks it
' starts the fade out. fade_direction and timer_ticks are shared between the two timers and the
' menu handlers. Settings loaded at startup pick the font, colour, background and transparency.
' Text is built from songData and painted straight onto the form by drawData.
Imports System.Drawing.Drawing2D
Imports System.Drawing.Text

Public Class iListen2

    Private config As New fileReader("settings.txt")
    Private songData As New ArrayList

    Private draw_font As Font = New Font("Tahoma", 10, FontStyle.Bold)
    Private draw_brush As System.Drawing.Brush = Brushes.Black
    Private draw_color As SolidBrush

    Private WithEvents iTunesApp As iTunesLib.iTunesApp = New iTunesLib.iTunesApp

    Private mouse_down As Boolean
    Private offset_x As Integer

    Private showDetails As ArrayList = New ArrayList

    Private last_track As String

    Private timer_ticks As Integer = 0
    Private hide_delay As Integer = 50

    Private fade_direction As String


    Private num_steps As Integer

    Public Declare Function GetWindowLong Lib "user32" Alias "GetWindowLongA" (ByVal hwnd As Integer, ByVal nIndex As Integer) As Integer
    Public Declare Function SetWindowLong Lib "user32" Alias "SetWindowLongA" (ByVal hwnd As Integer, ByVal nIndex As Integer, ByVal dwNewLong As Integer) As Integer

    Sub New()
        MyBase.New()

        InitializeComponent()

        fillShowDetails()
    End Sub

    Private Sub iListen2_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDown
        If e.Button = MouseButtons.Right Then
            Me.menu.Show(Me, New Point(e.X, e.Y))
        End If
    End Sub


    Private Sub iListen2_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load


        'hides form
        Me.Left = 0
        ' Top is set to -Height so the whole form sits just above the screen. The show branch of
        ' fade_timer then moves it down one pixel per tick until Top reaches 0.
        Me.Top = -Me.Height

        config.readSettings()
        Me.setupVars()

        If config.value("bgColor") = "" Then

        Else
            Me.BackColor = System.Drawing.Color.FromName(config.value("bgColor"))

        End If

        ' Any case of "no" clears TransparencyKey, so the background is painted rather than keyed
        ' out.
        If LCase(config.value("transparent")) = "no" Then
            Me.TransparencyKey = Nothing
        End If

        Me.hideFromWindows()

    End Sub

    Private Sub iListen2_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles MyBase.Paint

        Me.drawData()

    End Sub

    'the guts of the program.

    Private Sub songListener_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles songListener.Tick

        Try


            ' While playback is stopped nothing runs, so the hide countdown pauses too.
            If Not iTunesApp.PlayerState = iTunesLib.ITPlayerState.ITPlayerStateStopped Then

                ' Tracks are compared by name only, so two consecutive tracks with the same name
                ' do not trigger a new show.
                If Not iTunesApp.CurrentTrack.Name = Me.last_track Then

                    'new song!
                    Me.last_track = iTunesApp.CurrentTrack.Name

                    Me.drawData()
                    Me.timer_ticks = 0

                    Me.fade_direction = "show"
                    Me.fade_timer.Start()

                Else

                    ' The equality test starts the hide once per track. After a new song resets
                    ' timer_ticks to 0, the hide starts on the 51st unchanged tick, when
                    ' timer_ticks equals 50.
                    If timer_ticks = Me.hide_delay Then
                        Me.fade_direction = "hide"
                        Me.fade_timer.Start()
                    End If

                    Me.timer_ticks += 1
                End If

            End If

        Catch ex As Exception
            Debug.WriteLine(ex.ToString)
        End Try

    End Sub


    Private Sub m_quit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles m_quit.Click
        Application.Exit()
    End Sub


    Private Sub fade_timer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles fade_timer.Tick

        '....this is so confusing...
        If Me.fade_direction = "show" Then
            ' Each tick changes Opacity by 0.05, so a full fade from 0 to 1 takes 20 ticks.
            ' Windows Forms clamps Opacity to the range 0 to 1.
            Me.Opacity += 0.05

            If Me.Top < 0 Then
                Me.Top += 1
                Me.Refresh()
            End If

        ElseIf Me.fade_direction = "hide" Then
            Me.Opacity -= 0.05

            ' The hide branch slides the form up until its bottom edge reaches 0, which puts it
            ' fully off screen.
            If Me.Top + Me.Height > 0 Then
                Me.Top -= 1
                Me.Refresh()
            End If

        End If

    End Sub

    Private Sub m_change_font_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles m_change_font.Click
        If Not Me.font_dialog.ShowDialog = DialogResult.Cancel Then

            ' The new font only shows up the next time drawData runs.
            Me.draw_font = Me.font_dialog.Font

        End If
    End Sub

    Private Sub m_show_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles m_show.Click
        Me.fade_direction = "show"
        ' Resetting timer_ticks means the window hides again 50 songListener ticks after being
        ' shown from the menu.
        Me.timer_ticks = 0
        Me.fade_timer.Start()
    End Sub

    Private Function hideFromWindows()
        'this allows the form to be hidden from the window list when the user presses alt-tab, etc.

        Const GWL_EXSTYLE As Integer = -20
        ' The tool-window extended style keeps the form out of the Alt-Tab list.
        Const WS_EX_TOOLWINDOW As Integer = &H80
        Dim lResult As Integer
        lResult = GetWindowLong(Me.Handle.ToInt32, GWL_EXSTYLE)
        lResult = lResult Or WS_EX_TOOLWINDOW
        SetWindowLong(Me.Handle.ToInt32, GWL_EXSTYLE, lResult)
    End Function



    Private Function setupVars()

        Dim d_fontFamily As String = config.value("font-family")
        ' The font-size text is converted implicitly to Integer, so a non-numeric value fails at
        ' this line.
        Dim d_fontSize As Integer = config.value("font-size")
        Dim d_fontStyle As String = config.value("font-style")
        Dim d_fontColor As String = config.value("color")

        Dim actualFontStyle As FontStyle = FontStyle.Regular

        'set colors
        Me.draw_color = New SolidBrush(System.Drawing.Color.FromName(d_fontColor))

        Me.draw_font = New Font("Tahoma", 5, FontStyle.Regular)

        'set font
        If d_fontStyle = "bold" Then actualFontStyle = FontStyle.Bold
        Me.draw_font = New Font(d_fontFamily, d_fontSize, actualFontStyle)



    End Function


    Private Function fillShowDetails()
        With Me.showDetails
            ' The placeholder fills index 0, so real entries have indexes above 0. The "> 0" tests
            ' then mean "listed", since IndexOf returns -1 for missing items.
            .Add("ZERO INDEX")
            .Add("name")
            .Add("artist")
            .Add("album")
            .Add("year")
        End With
    End Function

    Private Function fillSongData()

        'clears list every time
        songData.Clear()

        Try
            ' The order of these checks sets the display order, for example "Artist - Album - 1999
            ' - Title".
            With iTunesApp.CurrentTrack

                'artist
                If Me.showDetails.IndexOf("artist") And .Artist <> "" Then Me.songData.Add(.Artist)

                'album
                If Me.showDetails.IndexOf("album") And .Album <> "" Then Me.songData.Add(.Album)
                'year
                If Me.showDetails.IndexOf("year") > 0 And .Year > 0 Then Me.songData.Add(.Year)
                'name
                If Me.showDetails.IndexOf("name") And .Name <> "" Then Me.songData.Add(.Name)

                'rating
                If Me.showDetails.IndexOf("rating") > 0 And .Rating > 0 Then Me.songData.Add(.Rating)

            End With
        Catch ex As Exception

        End Try

    End Function


    Private Function drawData()

        'gets Graphics object
        Dim g As Graphics = Me.CreateGraphics()

        Me.fillSongData()


        Dim f_drawString As String = formatDataString()
        Dim stringSize As SizeF = g.MeasureString(f_drawString, Me.draw_font)

        ' The form is resized to the measured text, and centerForm then uses the new width.
        Me.Height = stringSize.Height
        Me.Width = stringSize.Width

        Me.centerForm()

        g.Dispose()
        g = Me.CreateGraphics()
        g.TextRenderingHint = TextRenderingHint.AntiAliasGridFit
        g.Clear(Me.BackColor)
        ' The text is drawn one pixel in from the top-left corner, using the colour brush built in
        ' setupVars.
        g.DrawString(f_drawString, Me.draw_font, Me.draw_color, 1, 1)

        g.Dispose()

    End Function

    Private Function centerForm()
        ' With a working width of 1281 and a form width of 300, the result is 490.5. Assigning it
        ' to the Integer Left rounds it to 490.
        Me.Left = (Screen.PrimaryScreen.WorkingArea.Width - Me.Width) / 2

    End Function

    Private Function formatDataString()
        Dim sReturn As String = ""
        For i As Integer = 0 To songData.Count - 1
            sReturn &= songData.Item(i).ToString & " - "
        Next i
        ' Every item is followed by " - ", and the last three characters are then removed. For
        ' ["A","B"], "A - B - " becomes "A - B"; an empty list returns "".
        If sReturn.Length > 0 Then sReturn = sReturn.Substring(0, sReturn.Length - 3)

        Return sReturn


    End Function

End Class
