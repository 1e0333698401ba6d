''' <summary>
''' Plays one WAV sound, read from a stream such as an embedded resource.
''' </summary>
Public Class ClassSound
    Private iPlayer As System.Media.SoundPlayer

    Public Sub New(ByVal stream As IO.Stream)
        iPlayer = New System.Media.SoundPlayer(stream)
    End Sub

    ''' <summary>
    ''' Starts the sound and returns at once; it plays on while the game goes on.
    ''' </summary>
    Public Sub Play()
        iPlayer.Play()
    End Sub
End Class
