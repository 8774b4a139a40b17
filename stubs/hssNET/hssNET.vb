' Stand-in for the handheld's hssNET sound library, which no registry serves. This machine has no
' sound device, so a Speaker plays nothing: each call writes one line to standard output saying
' what the speaker does. Sound.load really reads the WAV file it is given.

''' <summary>
''' One output channel. open sets its format; the other calls act on what it plays.
''' </summary>
Public Class Speaker

    Public Sub open(ByVal sampleRate As UInt32, ByVal bitsPerSample As UInt32, ByVal stereo As Boolean, ByVal midiDeviceId As UInt32, ByVal digitalDeviceId As UInt32)
        Console.WriteLine("Speaker: open " & sampleRate & " Hz, " & bitsPerSample & " bits")
    End Sub

    Public Sub playSound(ByVal sfx As Sound)
        If sfx.Looping Then
            Console.WriteLine("Speaker: play " & sfx.FileName & " looping")
        Else
            Console.WriteLine("Speaker: play " & sfx.FileName)
        End If
    End Sub

    Public Sub stopSounds()
        Console.WriteLine("Speaker: stop")
    End Sub

    Public Sub suspend()
        Console.WriteLine("Speaker: suspend")
    End Sub

    Public Sub [resume]()
        Console.WriteLine("Speaker: resume")
    End Sub

    Public Sub volumeSounds(ByVal volume As UInt32)
        Console.WriteLine("Speaker: volume " & volume)
    End Sub

End Class

''' <summary>
''' A WAV file read into memory. The path may come as file:/… from an assembly's CodeBase.
''' </summary>
Public Class Sound

    Friend FileName As String
    Friend Looping As Boolean

    Public Sub load(ByVal path As String, ByVal channels As UInt32)
        If path.StartsWith("file:") Then path = path.Substring(5)
        Dim data As Byte() = IO.File.ReadAllBytes(path)
        If data.Length < 12 OrElse Text.Encoding.ASCII.GetString(data, 0, 4) <> "RIFF" OrElse Text.Encoding.ASCII.GetString(data, 8, 4) <> "WAVE" Then
            Throw New IO.InvalidDataException(path & " is not a WAV file")
        End If
        Me.FileName = IO.Path.GetFileName(path)
    End Sub

    Public Sub [loop](ByVal value As Boolean)
        Me.Looping = value
    End Sub

End Class

Public Class Music
End Class

Public Class Channel
End Class
