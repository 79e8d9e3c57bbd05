' Either releases the chase state's held entity and clears its references, or resets its level and
' timestamp, but only after a guard check on the instance passes.
Imports System.Runtime.CompilerServices

Namespace App
    Partial Public Class PedBehaviorScript
        Inherits GTA.Script

        Partial Friend Class PedContext

            Partial Friend Class ChaseBehavior
                Inherits PedBehaviorScript.PedContext.StateBase

                <MethodImpl(MethodImplOptions.NoInlining)>
                Public Sub Process(ByVal release As Boolean)
                    ' When this check is false, neither branch runs, so nothing is cleaned up or
                    ' refreshed.
                    Dim isActive As Boolean = Holder04.llq(Me, Holder04.Holder04Slot12)
                    If Not isActive Then
                        Return
                    End If

                    If release Then
                        ' Both calls cast _entity to EntityHolder, so they must run before _entity
                        ' is cleared below.
                        EntityCleanup.jjg(CType(_entity, Global.Game.Animation.EntityHolder).HeldEntity, EntityCleanup.jjc)
                        Drawer.kly(CType(_entity, Global.Game.Animation.EntityHolder).HeldEntity, VectorFactory.imi(VectorFactory.ilt), VectorOps.isl(VectorFactory.imi(VectorFactory.imf), VectorFactory.imi(VectorFactory.img), VectorOps.isj), Drawer.klx)
                        Dispatcher.ldj(Me, False, Dispatcher.ldd)
                        _entity = Nothing
                        _pendingTarget = Nothing
                    Else
                        ' Keeps the state alive: Level becomes 10 and _lastUpdate takes the
                        ' current clock reading.
                        Level = 10
                        _lastUpdate = Clock.iat(Clock.ias)
                    End If
                End Sub

            End Class

        End Class

    End Class
End Namespace
