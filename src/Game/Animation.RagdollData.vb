Imports GTA
Imports GTA.Math
Imports GTA.Native

Namespace Game
    Partial Module Animation
        ''' <summary>
        ''' One clip played on a ped and steered by phase: it starts at StartPhase with Flags and
        ''' BlendIn, runs at Speed, and counts as done at EndPhase. Tolerance is how close a phase
        ''' counts as reached.
        ''' </summary>
        Public Class RagdollData
            Public ReadOnly Ped As Ped
            Public ReadOnly Dict As String
            Public ReadOnly Clip As String
            Public ReadOnly Flags As animFlags
            Public ReadOnly BlendIn As Double
            Public ReadOnly StartPhase As Double
            Public ReadOnly FacialClip As String
            Public ReadOnly EndPhase As Double
            Public ReadOnly Tolerance As Double
            ''' <summary>The playback speed the clip runs at.</summary>
            Public Speed As Double = 1.0

            Public Sub New(ped As Ped, dict As String, clip As String, flags As animFlags, blendIn As Double, startPhase As Double, facialClip As String, endPhase As Double, tolerance As Double)
                Me.Ped = ped
                Me.Dict = dict
                Me.Clip = clip
                Me.Flags = flags
                Me.BlendIn = blendIn
                Me.StartPhase = startPhase
                Me.FacialClip = facialClip
                Me.EndPhase = endPhase
                Me.Tolerance = tolerance
            End Sub

            Private Function IsPlaying(target As Ped) As Boolean
                Return target IsNot Nothing AndAlso target.Exists() AndAlso [Function].Call(Of Boolean)(Hash.IS_ENTITY_PLAYING_ANIM, target, Dict, Clip, 3)
            End Function

            ''' <summary>Starts the clip on target when it is not playing; True when it is playing.</summary>
            Public Function Update(target As Ped) As Boolean
                If target Is Nothing OrElse Not target.Exists() Then Return False
                If IsPlaying(target) Then Return True
                PlayAnim(target, Dict, Clip, 8.0 * BlendIn, Flags, False, Speed, StartPhase, True, FacialClip, -8.0, -1, False)
                Return IsPlaying(target)
            End Function

            ''' <summary>
            ''' Runs the clip at Speed × factor towards EndPhase and holds it there; True once EndPhase
            ''' is reached (or the clip has ended).
            ''' </summary>
            Public Function Advance(target As Ped, factor As Double) As Boolean
                If Not Update(target) Then Return False
                Dim phase As Double = GetAnimTime(target, Dict, Clip)
                If phase >= EndPhase - Tolerance Then
                    SetAnimSpeed(target, Dict, Clip, 0.0)
                    Return True
                End If
                SetAnimSpeed(target, Dict, Clip, Speed * factor)
                Return False
            End Function

            ''' <summary>
            ''' Keeps the clip inside the phase window from..toPhase: below it the clip runs forward at
            ''' Speed, above it the clip is set back by stepSize; True while the phase is inside the window
            ''' (widened by tolerance).
            ''' </summary>
            Public Function HoldPhase(target As Ped, fromPhase As Double, toPhase As Double, stepSize As Double, tolerance As Double) As Boolean
                If Not Update(target) Then Return False
                Dim phase As Double = GetAnimTime(target, Dict, Clip)
                If phase < fromPhase - tolerance Then
                    SetAnimSpeed(target, Dict, Clip, Speed)
                    Return False
                End If
                If phase > toPhase + tolerance Then
                    SetAnimSpeed(target, Dict, Clip, 0.0)
                    SetAnimTime(target, Dict, Clip, System.Math.Max(fromPhase, phase - System.Math.Max(stepSize, tolerance)))
                    Return False
                End If
                SetAnimSpeed(target, Dict, Clip, 0.0)
                Return True
            End Function

            ''' <summary>Stops the clip on target with the given blend-out speed.</summary>
            Public Sub [Stop](target As Ped, blendOut As Double)
                StopAnim(target, Dict, Clip, blendOut)
            End Sub

            ''' <summary>Stops the clip on the ped it was built for, softly or at once.</summary>
            Public Sub Release(instant As Boolean)
                StopAnim(Ped, Dict, Clip, If(instant, 1000.0, 1.0))
            End Sub
        End Class
    End Module
End Namespace
