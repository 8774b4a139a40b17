''' <summary>
''' Base of every test. Each test gets a temporary current folder, so the settings file lands
''' there, and standard output is captured, so the speaker lines can be read. Start creates and
''' shows frmMain as Main does, which runs Load.
''' </summary>
Public MustInherit Class GameTest
    Implements IDisposable

    Protected Const SettingsFile As String = "\Windows\pksrv116.sys"
    Protected Form As frmMain
    Protected Output As New IO.StringWriter
    Private Folder As String
    Private OldFolder As String
    Private OldOut As IO.TextWriter

    Protected Sub New()
        Me.OldFolder = Environment.CurrentDirectory
        Me.Folder = IO.Path.Combine(IO.Path.GetTempPath(), IO.Path.GetRandomFileName())
        IO.Directory.CreateDirectory(Me.Folder)
        Environment.CurrentDirectory = Me.Folder
        Me.OldOut = Console.Out
        Console.SetOut(Me.Output)
    End Sub

    ''' <summary>
    ''' Writes the settings file first when lines are given.
    ''' </summary>
    Protected Sub Start(ByVal ParamArray settings() As String)
        If settings.Length > 0 Then IO.File.WriteAllLines(SettingsFile, settings)
        Me.Form = New frmMain
        Me.Form.Show()
    End Sub

    ''' <summary>
    ''' Menu > New Game, then the READY countdown run to its end, as timReady would.
    ''' </summary>
    Protected Sub NewGame()
        Me.Form.mnuNewGame.PerformClick()
        Dim i As Int32
        For i = 1 To 6
            Me.Handler("timReady_Tick")
        Next
    End Sub

    Protected Function Field(ByVal name As String) As Object
        Return GetType(frmMain).GetField(name, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public).GetValue(Me.Form)
    End Function

    Protected Sub SetField(ByVal name As String, ByVal value As Object)
        GetType(frmMain).GetField(name, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public).SetValue(Me.Form, value)
    End Sub

    ''' <summary>
    ''' Calls one of frmMain's own event handlers with (form, EventArgs.Empty).
    ''' </summary>
    Protected Sub Handler(ByVal name As String)
        GetType(frmMain).GetMethod(name, BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(Me.Form, New Object() {Me.Form, EventArgs.Empty})
    End Sub

    Protected Sub Key(ByVal code As Keys)
        GetType(frmMain).GetMethod("frmMain_KeyDown", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(Me.Form, New Object() {Me.Form, New KeyEventArgs(code)})
    End Sub

    ''' <summary>
    ''' The speaker lines written since the last call.
    ''' </summary>
    Protected Function Speakers() As String
        Dim text As String = Me.Output.ToString()
        Me.Output.GetStringBuilder().Clear()
        Return text
    End Function

    ''' <summary>
    ''' Runs an action that opens modal message boxes, closes each one as it opens and returns
    ''' their captions. While a box is open the form is told it lost focus, as a window manager
    ''' would tell it.
    ''' </summary>
    Protected Function Boxes(ByVal action As Action) As List(Of String)
        Dim captions As New List(Of String)
        Dim closer As New Timer With {.Interval = 200}
        AddHandler closer.Tick, Sub()
                                    For Each box As Form In Application.OpenForms.Cast(Of Form).ToList()
                                        If box IsNot Me.Form Then
                                            Me.Handler("frmMain_Deactivate")
                                            captions.Add(box.Text)
                                            box.Close()
                                        End If
                                    Next
                                End Sub
        closer.Start()
        action()
        closer.Dispose()
        Return captions
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        If Me.Form IsNot Nothing Then Me.Form.Dispose()
        Application.DoEvents()
        Console.SetOut(Me.OldOut)
        Environment.CurrentDirectory = Me.OldFolder
        IO.Directory.Delete(Me.Folder, True)
    End Sub

End Class
