' Stand-in for the game's script host: loads the mod's dll, creates each GTA.Script subclass that has
' a public parameterless constructor, runs frames with the keys, controls and keyboard answers given,
' and prints, one line each with the frame, what a player would see or hear.
Imports System.Reflection
Imports System.Windows.Forms
Imports GTA

Namespace Host
    Module Program
        Private Const Usage As String = "usage: Host.exe <mod dll> [--frames N] [--key FRAME:KEY[+KEY...]] [--hold FROM-TO:CONTROL] [--input TEXT]"

        Function Main(args As String()) As Integer
            If args.Length = 0 Then
                Console.Error.WriteLine(Usage)
                Return 2
            End If
            Dim frames As Integer = 300
            Dim keys As New List(Of KeyValuePair(Of Integer, Keys))
            Dim holds As New List(Of Tuple(Of Integer, Integer, GTA.Control))
            Dim i As Integer = 1
            Try
                While i < args.Length
                    Dim value As String = args(i + 1)
                    Select Case args(i)
                        Case "--frames" : frames = Integer.Parse(value)
                        Case "--key"
                            Dim parts() As String = value.Split(":"c)
                            Dim key As Keys = Windows.Forms.Keys.None
                            For Each name As String In parts(1).Split("+"c)
                                key = key Or ParseKey(name)
                            Next
                            keys.Add(New KeyValuePair(Of Integer, Keys)(Integer.Parse(parts(0)), key))
                        Case "--hold"
                            Dim parts() As String = value.Split(":"c)
                            Dim span() As String = parts(0).Split("-"c)
                            holds.Add(Tuple.Create(Integer.Parse(span(0)), Integer.Parse(span(span.Length - 1)), CType([Enum].Parse(GetType(GTA.Control), parts(1), True), GTA.Control)))
                        Case "--input" : StandIn.KeyboardAnswers.Enqueue(value)
                        Case Else : Throw New ArgumentException(args(i))
                    End Select
                    i += 2
                End While
            Catch ex As Exception
                Console.Error.WriteLine(Usage)
                Return 2
            End Try

            AddHandler StandIn.Logged, Sub(frame, line) Console.WriteLine(frame & ": " & line)
            For Each t As Type In Assembly.LoadFrom(args(0)).GetTypes()
                If Not t.IsSubclassOf(GetType(Script)) OrElse t.IsAbstract OrElse t.GetConstructor(Type.EmptyTypes) Is Nothing Then Continue For
                Try
                    Activator.CreateInstance(t)
                    Console.WriteLine("0: script " & t.FullName & " started")
                Catch ex As TargetInvocationException
                    Console.WriteLine("0: exception " & t.FullName & ": " & ex.InnerException.ToString())
                End Try
            Next

            ' The game's host ticks scripts for as long as the game runs, while here a fixed count
            ' of frames runs (300 unless --frames sets it), then Main returns 0.
            For frame As Integer = 1 To frames
                For Each h In holds
                    StandIn.HoldControl(h.Item3, frame >= h.Item1 AndAlso frame <= h.Item2)
                Next
                For Each k In keys
                    If k.Key = frame Then StandIn.PressKey(k.Value)
                Next
                StandIn.RunFrame()
            Next
            Return 0
        End Function

        ''' <summary>A key by its name in System.Windows.Forms.Keys; Ctrl, Shift and Alt are also held while it is pressed.</summary>
        Private Function ParseKey(name As String) As Keys
            Select Case name.ToLowerInvariant()
                Case "ctrl", "control" : Return Windows.Forms.Keys.Control
                Case "shift" : Return Windows.Forms.Keys.Shift
                Case "alt" : Return Windows.Forms.Keys.Alt
            End Select
            Return CType([Enum].Parse(GetType(Keys), name, True), Keys)
        End Function
    End Module
End Namespace
