' A plain stand-in for the game's .NET script hook, not the real one: the base class of a script,
' its settings file and the events that the host raises on it.

Public MustInherit Class Script
    Public Interval As Integer
    Public ReadOnly Property Player As Player = Game.LocalPlayer
    ' The host gives each script the settings file named after the script's file.
    Public ReadOnly Property Settings As New ScriptSettings(IO.Path.ChangeExtension(Me.GetType().Assembly.Location, ".ini"))
    Public Event KeyDown(sender As Object, e As KeyEventArgs)
    Public Event KeyUp(sender As Object, e As KeyEventArgs)
    Public Event Tick(sender As Object, e As EventArgs)
    Public Event PerFrameDrawing(sender As Object, e As GraphicsEventArgs)
    Private ReadOnly bound As New List(Of KeyValuePair(Of Keys, Action))
    Private elapsed As Integer

    Public Sub BindKey(key As Keys, handler As Action)
        bound.Add(New KeyValuePair(Of Keys, Action)(key, handler))
    End Sub

    ' Game time passes while the script waits; its own events are not raised meanwhile.
    Public Sub Wait(ms As Integer)
        Game.Time += ms
    End Sub

    Public Function Exists(thing As Object) As Boolean
        Return thing IsNot Nothing
    End Function

    Friend Sub Press(key As Keys, down As Boolean)
        If Not down Then RaiseEvent KeyUp(Me, New KeyEventArgs With {.Key = key}) : Return
        RaiseEvent KeyDown(Me, New KeyEventArgs With {.Key = key})
        For Each b In bound.Where(Function(pair) pair.Key = key)
            b.Value.Invoke()
        Next
    End Sub

    Friend Sub DoTick()
        RaiseEvent Tick(Me, EventArgs.Empty)
    End Sub

    ' One millisecond of game time; True when the script ticked.
    Friend Function Pass() As Boolean
        elapsed += 1
        If elapsed < Interval Then Return False
        elapsed = 0
        DoTick()
        Return True
    End Function

    Friend Sub Draw(frame As System.Drawing.Graphics)
        RaiseEvent PerFrameDrawing(Me, New GraphicsEventArgs With {.Graphics = New Graphics With {.Frame = frame}})
    End Sub
End Class

Public Class KeyEventArgs
    Inherits EventArgs
    Public Key As Keys
End Class

Public Class GraphicsEventArgs
    Inherits EventArgs
    Public Graphics As Graphics
End Class

Public Class Graphics
    Friend Frame As System.Drawing.Graphics

    ' Fills the rectangle centred on the point.
    Public Sub DrawRectangle(centerX As Single, centerY As Single, width As Single, height As Single, color As Color)
        Using brush As New SolidBrush(color)
            Frame.FillRectangle(brush, centerX - width / 2, centerY - height / 2, width, height)
        End Using
    End Sub
End Class

' The script's ini file: [section] lines, then NAME=VALUE lines.
Public Class ScriptSettings
    Private ReadOnly file As String
    Private ReadOnly sections As New Dictionary(Of String, Dictionary(Of String, String))(StringComparer.OrdinalIgnoreCase)

    Friend Sub New(file As String)
        Me.file = file
        If Not IO.File.Exists(file) Then Return
        Dim section As Dictionary(Of String, String) = Nothing
        For Each line In IO.File.ReadAllLines(file).Select(Function(l) l.Trim())
            If line.StartsWith("[") Then
                section = Values(line.Trim("["c, "]"c))
            ElseIf line.Contains("=") AndAlso section IsNot Nothing Then
                section(line.Substring(0, line.IndexOf("="c)).Trim()) = line.Substring(line.IndexOf("="c) + 1).Trim()
            End If
        Next
    End Sub

    Private Function Values(section As String) As Dictionary(Of String, String)
        If Not sections.ContainsKey(section) Then sections(section) = New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        Return sections(section)
    End Function

    Public Function GetValueString(name As String, section As String, defaultValue As String) As String
        Dim value As String = Nothing
        Return If(Values(section).TryGetValue(name, value), value, defaultValue)
    End Function

    Public Function GetValueKey(name As String, section As String, defaultValue As Keys) As Keys
        Dim key As Keys
        Return If([Enum].TryParse(GetValueString(name, section, ""), True, key), key, defaultValue)
    End Function

    Public Sub SetValue(name As String, section As String, value As Object)
        Values(section)(name) = value.ToString()
    End Sub

    Public Sub Save()
        IO.File.WriteAllLines(file, sections.SelectMany(Function(s) {"[" & s.Key & "]"}.Concat(s.Value.Select(Function(v) v.Key & "=" & v.Value))))
    End Sub
End Class
