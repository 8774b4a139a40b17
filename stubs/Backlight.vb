''' <summary>
''' Stand-in for the handheld's backlight control. This machine has no backlight to keep on, so
''' Activate only writes one line saying it was asked.
''' </summary>
Public Class Backlight

    Public Sub Activate()
        Console.WriteLine("Backlight: asked to stay on")
    End Sub

End Class
