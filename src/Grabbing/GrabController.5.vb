' Supports the grab logic with two steps: a timing check against Deadline2, and a grab step that
' may ragdoll Target, then sets HitBone and moves Target using Anchor.
Imports GTA.Math
Imports GTA.Native
Imports GTA
Imports NAudio.Wave
Imports NIBSHDotNet
Imports System.Math
Imports System.Windows.Forms
Imports System.Management

Namespace Grabbing
Partial Public Class GrabController

    Friend Function IsWithinHitWindow() As Boolean
        Dim withinWindow As Boolean
        Dim currentTime As DateTime
        Dim elapsed As TimeSpan
        currentTime = Clock.iat(Clock.ias)
        elapsed = TimeMath.iav(currentTime, Deadline2, TimeMath.iau)
        ' The comparison is strict, so a measured value of exactly 300 counts as outside the
        ' window.
        withinWindow = TimeSpanMath.iay(elapsed, TimeSpanMath.iaw) < 300
        Return withinWindow
    End Function

    Friend Function ApplyRagdoll() As Boolean
        Dim applied As Boolean
        Dim canGrab As Boolean
        Dim needsRagdoll As Boolean
        canGrab = PedQuery.jpn(Me, PedQuery.jpm) AndAlso EntityChecks.iio(CType(Target, GTA.Entity), EntityChecks.iig)
        If canGrab Then
            ' The ragdoll call runs only when the iim check on Target does not already hold.
            needsRagdoll = Not EntityChecks.iio(CType(Target, GTA.Entity), EntityChecks.iim)
            If needsRagdoll Then
                PedRagdoll.jge(CType(Target, GTA.Ped), 2000, 2000, CType(-666, Global.Game.Animation.TRagdollType), True, True, False, PedRagdoll.jgd)
            End If
            ' HitBone is set whether or not the ragdoll ran.
            HitBone = 24818
            ControllerSetup.kgo(Me, ControllerSetup.kgd)
            EntityActions.izr(Target, EntityPosition.iib(Anchor, EntityPosition.ihv), EntityActions.izf)
            applied = True
        Else
            ' AndAlso skips the entity check once jpn fails, and nothing is changed.
            applied = False
        End If
        Return applied
    End Function
End Class
End Namespace
