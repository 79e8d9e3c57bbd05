' Records a start position for this watcher once, while Level is still zero. It moves Level to 1
' and stores o as Origin. It stamps Since from Clock only when GetCurrent() returns nothing.
Imports GTA
Imports GTA.Math

Namespace App
    Partial Public Class PedBehaviorScript
        Inherits GTA.Script

        Partial Friend Class PedContext

            Partial Public Class PedWatcher

                <Runtime.CompilerServices.MethodImpl(Runtime.CompilerServices.MethodImplOptions.NoInlining)>
                Public Sub UpdatePosition(o As Vector3)
                    Do
                        ' Any nonzero Level returns at once, leaving Origin and Since untouched.
                        If Level <> 0 Then Return
                        ' The call continues only when VectorCompare.jfr holds for o against the
                        ' zero vector.
                        If Not VectorCompare.jfr(o, New Vector3(), VectorCompare.jfp) Then Return
                        If GetCurrent() Is Nothing Then Exit Do
                    Loop While False

                    If ActionCheck.jev(Parent, ActionCheck.jeb) Then Return

                    ' Level is set before the GetCurrent check, so a later call returns early even
                    ' when Since was never stamped.
                    Level = 1
                    Origin = o
                    If GetCurrent() IsNot Nothing Then Return

                    Since = Clock.iat(Clock.ias)
                End Sub
            End Class

        End Class

    End Class
End Namespace
