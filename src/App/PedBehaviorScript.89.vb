' Spawns a ped for a mod entry, registers this state object for it, and later removes it. The
' constructor readies the ped, applies its loadout, wraps it in a PedContext, places it at the
' given location and adds the context to ArchivedItems and this instance to PropTrackers. remove
' clears the anchor if it is valid, fades the ped out and releases animation control.
Imports GTA
Imports GTA.Math
Imports GTA.Native

Namespace App
Partial Public Class PedBehaviorScript
    Inherits Script

    Partial Friend Class AttackState
        Public IsActive As Boolean = False
        Public NearbyPeds As List(Of Ped) = New List(Of Ped)
        Private _isBraced As Boolean = False
        Private _isActive As Boolean = False
        Private _isFleeing As Boolean = False
        Public ComboCount As Short = 0
        Private _punchPower As Double = 0
        Private _hitCount As Short = 0
        Private Position As Vector3 = Vector3.Zero
        Public Health As Double = 0
        Private Accuracy As Byte = 0
        Private Armor As Byte = 0
        Private SpecialAttacks As List(Of TSpecialAttack) = New List(Of TSpecialAttack)
        Private _canAttack As Boolean = False
        Private Destination As Vector3 = Vector3.Zero
        Private Distance As Double = 0
        Private _isAlerted As Boolean = False
        Private _isBlocking As Boolean = False
        Private Score As Integer = 0
        Private _isDead As Boolean = False
        Private _isHostile As Boolean = False
        Private LastAttack As DateTime = DateTime.Now
        Private Ammo As Integer = 0
        Private _isCharging As Boolean = False
        Private _isRetreating As Boolean = False
        Private LastSeen As DateTime = DateTime.Now
        Public IsDead As Boolean = False
        Private _attackDelay As Integer = 1000
        Private _burstCount As Integer = 1000
        Private _reloadFrames As Integer = 0
        Private Threat As Double = 0
        Private Squad As Short = 0
        Private Rank As Short = 0
        Private WeaponHashes As List(Of Integer) = New List(Of Integer)
        Private _isAwake As Boolean = True
        Private Aim As Byte = 0
        Private Range As Double = 20
        Private _cooldown As Short = 1000

        ''' <summary>
        ''' A non-empty Title is converted with CInt into a numeric model, so it must hold a number.
        ''' An empty Title falls back to the model named by PropCacheHandle.
        ''' </summary>
        Public Sub New(entry As Menu2.ModManager.ModEntry, crowds As PedTracking.PedSystem.Crowds, profile As Global.Game.Animation.AttackProfile, location As Vector3)
            Dim pedModel As Model
            Dim titleEmpty As Boolean = CStr(entry.Title) = ""
            If Not titleEmpty Then
                pedModel = New Model(CInt(entry.Title))
            Else
                pedModel = New Model(CStr(PropCacheHandle))
            End If
            ' The ped first appears at a random point near the player. It is moved to location
            ' only after the loadout is applied.
            Dim spawnedPed As Ped = World.CreatePed(pedModel, Geometry.RandomPointNearPlayer(15.0, 15.0, True))
            Dim spawned As Boolean = PedSpawner.WaitUntilReady(spawnedPed, 100)
            ' If the ped does not become ready within the 100 passed above, the constructor
            ' returns early. In that case IsActive stays False and the instance is never added to
            ' PropTrackers.
            If Not spawned Then
                HelpMessages.Show("", 3000, False)
                Return
            End If
            PedLoadout.Apply(entry, spawnedPed, False, False, False, False, 100)
            Me.Context = New PedContext(spawnedPed, entry, crowds, profile)
            EntityForceUtil.PlaceAt(spawnedPed, location, False)
            ' IsSpawning is cleared only after the ped has been placed at its final location.
            CType(Me.Context, PedContext).IsSpawning = False
            ArchivedItems.Add(CType(Me.Context, PedContext))
            PromptApi.Announce(entry)
            [Function].Call(CType(&HDC2C5C242AAC342BUL, Hash), New InputArgument() {spawnedPed, 100.0})
            ' All three timestamps start from the same moment, so any elapsed-time checks measure
            ' from the spawn.
            Me.LastUpdate = DateTime.Now
            Me.LastHit = DateTime.Now
            Me.LastShot = DateTime.Now
            Me.IsActive = True
            ' Registration happens last, so only fully set-up instances are tracked.
            PropTrackers.Add(Me)
        End Sub

        Public Sub remove()
            Dim anchorExists As Boolean
            Dim pedExists As Boolean
            anchorExists = BlipChecks.IsValid(Me.Anchor)
            If anchorExists Then
                MessageSender.Remove(Me.Anchor)
            End If
            ' Each step checks for existence first, so calling remove after the ped or anchor is
            ' already gone skips that step.
            pedExists = EntityChecks.Exists(CType(Me.Context, PedContext).Target)
            If pedExists Then
                EntityFader.FadeOut(CType(Me.Context, PedContext).Target, 10000, False)
            End If
            ' The second argument is True when the local player's character is not dead.
            AnimationControl.Release(Me.Context, Not ActionCheck.IsDead(ModelLookup.CharacterOf(GameWorld.LocalPlayer())))
        End Sub
    End Class

End Class
End Namespace
