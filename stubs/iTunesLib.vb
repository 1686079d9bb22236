' Stand-in for the media player's COM type library (iTunesLib): there is no player and no COM
' here. The player's state is read at each call from player.txt in the program's folder, with
' "key=value" lines for name, artist, album, year and rating. No file means the player is stopped.
Imports System.IO

Namespace iTunesLib

    Public Enum ITPlayerState
        ITPlayerStateStopped = 0
        ITPlayerStatePlaying = 1
    End Enum

    Public Class Track
        Public Name As String = ""
        Public Artist As String = ""
        Public Album As String = ""
        Public Year As Integer
        Public Rating As Integer
    End Class

    Public Class iTunesApp

        Private ReadOnly playerFile As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "player.txt")

        Public ReadOnly Property PlayerState As ITPlayerState
            Get
                If File.Exists(playerFile) Then Return ITPlayerState.ITPlayerStatePlaying
                Return ITPlayerState.ITPlayerStateStopped
            End Get
        End Property

        Public ReadOnly Property CurrentTrack As Track
            Get
                If Not File.Exists(playerFile) Then Return Nothing
                Dim playing As New Track
                For Each line As String In File.ReadAllLines(playerFile)
                    Dim parts() As String = line.Split("="c)
                    If parts.Length < 2 Then Continue For
                    Select Case parts(0).Trim().ToLower()
                        Case "name" : playing.Name = parts(1)
                        Case "artist" : playing.Artist = parts(1)
                        Case "album" : playing.Album = parts(1)
                        Case "year" : Integer.TryParse(parts(1), playing.Year)
                        Case "rating" : Integer.TryParse(parts(1), playing.Rating)
                    End Select
                Next
                Return playing
            End Get
        End Property

    End Class

End Namespace
