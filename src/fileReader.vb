' Loads a key=value settings file that sits in the application's startup folder and looks values
' up by key. readSettings must run before value, because value only searches the lines
' readSettings stored. readSettings opens the file, keeps every line not starting with "#" split
' on "=", and closes the reader.
Imports System.IO

Public Class fileReader

    Private file As String
    Private fs As System.IO.StreamReader

    Private value_keys As New ArrayList
    Private values As New ArrayList

    Sub New(ByVal file As String)
        Me.file = file
    End Sub


    Private Function openFile()
        fs = New StreamReader(Application.StartupPath & "/" & Me.file)
    End Function

    Friend Function readSettings()
        Me.openFile()
        Dim current_line As String
        Dim psplit() As String

        current_line = fs.ReadLine
        Do Until current_line Is Nothing
            ' Only a "#" in the first column marks a comment. A "#" further along the line stays
            ' part of the data.
            If Not current_line.IndexOf("#") = 0 Then
                psplit = current_line.Split("=")
                values.Add(psplit)
            End If

            current_line = fs.ReadLine()
        Loop

        fs.Close()
    End Function

    Private Function checkSettings()
        value_keys.Add("font-family")
        value_keys.Add("font-size")
        value_keys.Add("font-style")
        value_keys.Add("color")
    End Function

    ''' <summary>
    ''' Returns the second part of the first stored line whose first part equals key. For "a=b=c" it
    ''' returns "b". No match returns Nothing. A matching line without "=" has no second part, so
    ''' the error is logged and Nothing is returned.
    ''' </summary>
    Friend Function value(ByVal key As String)
        Try
            For i As Integer = 0 To values.Count - 1
                If values(i)(0) = key Then
                    Return values(i)(1)
                End If
            Next i
        Catch ex As Exception
            Debug.WriteLine(ex.ToString)
        End Try
    End Function

End Class
