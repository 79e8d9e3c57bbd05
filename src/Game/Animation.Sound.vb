Imports System.Collections.Generic
Imports GTA
Imports GTA.Math
Imports GTA.Native

Namespace Game
    Partial Module Animation
        ''' <summary>
        ''' A sound file played at an entity (or a fixed position) through the mod's own media player
        ''' (PedTracking.PedSystem). Volume follows the distance from the camera (full at the source,
        ''' silent at range) unless ignoreDistance is set; fadeIn ramps it up over the first second.
        ''' A looped sound starts again when it ends. It stops after duration ms (never when duration
        ''' is 0 or less), when its entity is gone, or when Stop is called.
        ''' </summary>
        Public Class br
            Public ReadOnly Path As String
            Public ReadOnly Entity As Entity
            Public ReadOnly Position As Vector3
            Public ReadOnly [Loop] As Boolean
            Public ReadOnly BaseVolume As Double
            Public ReadOnly Range As Double
            Public ReadOnly IgnoreDistance As Boolean
            Public ReadOnly FadeIn As Boolean
            Public ReadOnly Duration As Double
            ''' <summary>The volume (0..1) the sound has this frame.</summary>
            Public Volume As Double
            Public IsPlaying As Boolean
            Private _startedAt As DateTime = GameNow
            Private _fadeOutAt As DateTime = DateTime.MaxValue
            Private _fadeOutMs As Integer
            Private _player As PedTracking.PedSystem

            Private Shared ReadOnly Playing As New List(Of br)

            Public Sub New(path As String, entity As Entity, position As Vector3, [loop] As Boolean, volume As Double, range As Double, ignoreDistance As Boolean, fadeIn As Boolean, duration As Double)
                Me.Path = path
                Me.Entity = entity
                Me.Position = position
                Me.[Loop] = [loop]
                BaseVolume = volume
                Me.Range = range
                Me.IgnoreDistance = ignoreDistance
                Me.FadeIn = fadeIn
                Me.Duration = duration
                Play()
            End Sub

            ''' <summary>(Re)starts the sound from its beginning.</summary>
            Public Sub Play()
                If IsPlaying Then [Stop](False, 0)
                If String.IsNullOrEmpty(Path) OrElse Not IO.File.Exists(Path) Then Return
                Dim failed As Boolean = False
                _player = New PedTracking.PedSystem()
                _player._filePath = Path
                AddHandler _player.CommandHead, Sub() failed = True
                _player.ExecuteDeferred()
                If failed Then
                    _player = Nothing
                    Return
                End If
                _startedAt = GameNow
                _fadeOutAt = DateTime.MaxValue
                IsPlaying = True
                Playing.Add(Me)
                Update()
                _player.OpenFile(False)
            End Sub

            ''' <summary>Where the sound comes from this frame.</summary>
            Public ReadOnly Property Source As Vector3
                Get
                    If Entity IsNot Nothing AndAlso Entity.Exists() Then Return Entity.Position
                    Return Position
                End Get
            End Property

            ''' <summary>Sets this frame's volume, restarts a looped sound that ended and stops one that is over.</summary>
            Public Sub Update()
                If Not IsPlaying Then Return
                Dim elapsed As Double = GameNow.Subtract(_startedAt).TotalMilliseconds
                If (Entity IsNot Nothing AndAlso Not Entity.Exists()) OrElse (Duration > 0 AndAlso elapsed >= Duration) OrElse GameNow >= _fadeOutAt.AddMilliseconds(_fadeOutMs) Then
                    [Stop](False, 0)
                    Return
                End If
                Dim level As Double = BaseVolume
                If Not IgnoreDistance AndAlso Range > 0 Then
                    level *= System.Math.Max(0.0, 1.0 - GameplayCamera.Position.DistanceTo(Source) / Range)
                End If
                If FadeIn AndAlso elapsed < 1000 Then level *= elapsed / 1000.0
                If GameNow > _fadeOutAt AndAlso _fadeOutMs > 0 Then
                    level *= System.Math.Max(0.0, 1.0 - GameNow.Subtract(_fadeOutAt).TotalMilliseconds / _fadeOutMs)
                End If
                Volume = System.Math.Max(0.0, System.Math.Min(1.0, level))
                _player.SetVolume(Volume)
                If elapsed > 100 AndAlso _player.WaitForPosition(0) Then
                    If [Loop] Then
                        _player.OpenFile(True)
                    Else
                        [Stop](False, 0)
                    End If
                End If
            End Sub

            ''' <summary>Stops the sound: with a fade over fadeMs ms when fade is set, else at once.</summary>
            Public Sub [Stop](fade As Boolean, fadeMs As Integer)
                If fade AndAlso fadeMs > 0 AndAlso IsPlaying Then
                    _fadeOutAt = GameNow
                    _fadeOutMs = fadeMs
                    Return
                End If
                IsPlaying = False
                Volume = 0
                Playing.Remove(Me)
                If _player IsNot Nothing Then
                    _player.Stop()
                    _player = Nothing
                End If
            End Sub

            Friend Shared Sub UpdateAll()
                For Each sound As br In Playing.ToArray()
                    sound.Update()
                Next
            End Sub
        End Class
    End Module
End Namespace
