''' <summary>Calls of the form (Vector3) As Vector3: the unit vector, the ground point below, or the effect offset of a vector.</summary>
Friend NotInheritable Class VectorMath
    ''' <summary>
    ''' Scales v to length 1 while keeping its direction: (3,4,0) gives (0.6,0.8,0).
    ''' </summary>
    Friend Shared iyo As Func(Of GTA.Math.Vector3, GTA.Math.Vector3) = Function(v) v.Normalized
    Friend Shared ConvertSlot As Func(Of GTA.Math.Vector3, GTA.Math.Vector3) = iyo
    Friend Shared Direction As Func(Of GTA.Math.Vector3, GTA.Math.Vector3) = iyo
    Friend Shared FirstSlot As Func(Of GTA.Math.Vector3, GTA.Math.Vector3) = iyo
    Friend Shared FirstTransform As Func(Of GTA.Math.Vector3, GTA.Math.Vector3) = iyo
    Friend Shared ModeDirection As Func(Of GTA.Math.Vector3, GTA.Math.Vector3) = iyo
    Friend Shared ModeNormalize As Func(Of GTA.Math.Vector3, GTA.Math.Vector3) = iyo
    ''' <summary>
    ''' _Normalize is private and copies iyo at initialisation. Normalize() returns it, while
    ''' Normalize(v, slot) further down applies whichever slot it is given.
    ''' </summary>
    Private Shared _Normalize As Func(Of GTA.Math.Vector3, GTA.Math.Vector3) = iyo
    Friend Shared Function Normalize() As Func(Of GTA.Math.Vector3, GTA.Math.Vector3)
        Return _Normalize
    End Function
    Friend Shared NormalizeAccessor As Func(Of GTA.Math.Vector3, GTA.Math.Vector3) = iyo
    Friend Shared NormalizeFn As Func(Of GTA.Math.Vector3, GTA.Math.Vector3) = iyo
    Friend Shared NormalizeHandler As Func(Of GTA.Math.Vector3, GTA.Math.Vector3) = iyo
    Friend Shared NormalizeOp As Func(Of GTA.Math.Vector3, GTA.Math.Vector3) = iyo
    Friend Shared NormalizeProc As Func(Of GTA.Math.Vector3, GTA.Math.Vector3) = iyo
    Friend Shared NormalizeSlot As Func(Of GTA.Math.Vector3, GTA.Math.Vector3) = iyo
    Friend Shared NormalizeTarget As Func(Of GTA.Math.Vector3, GTA.Math.Vector3) = iyo
    Friend Shared Normalized As Func(Of GTA.Math.Vector3, GTA.Math.Vector3) = iyo
    Friend Shared OpA As Func(Of GTA.Math.Vector3, GTA.Math.Vector3) = iyo
    Friend Shared OpB As Func(Of GTA.Math.Vector3, GTA.Math.Vector3) = iyo
    Friend Shared Slot1 As Func(Of GTA.Math.Vector3, GTA.Math.Vector3) = iyo
    Friend Shared Target As Func(Of GTA.Math.Vector3, GTA.Math.Vector3) = iyo
    Friend Shared Token As Func(Of GTA.Math.Vector3, GTA.Math.Vector3) = iyo
    Friend Shared UnitOp As Func(Of GTA.Math.Vector3, GTA.Math.Vector3) = iyo
    ''' <summary>
    ''' iyq passes v to Game.Animation.GroundPosition. Every alias down to Project holds this same
    ''' call, including ModeCopy, RoundOp, Snap and Flatten.
    ''' </summary>
    Friend Shared iyq As Func(Of GTA.Math.Vector3, GTA.Math.Vector3) = Function(v) Global.Game.Animation.GroundPosition(v)
    Friend Shared AdjustHandle As Func(Of GTA.Math.Vector3, GTA.Math.Vector3) = iyq
    Friend Shared GroundHandle As Func(Of GTA.Math.Vector3, GTA.Math.Vector3) = iyq
    Friend Shared GroundOp As Func(Of GTA.Math.Vector3, GTA.Math.Vector3) = iyq
    Friend Shared GroundPoint As Func(Of GTA.Math.Vector3, GTA.Math.Vector3) = iyq
    Friend Shared GroundTransform As Func(Of GTA.Math.Vector3, GTA.Math.Vector3) = iyq
    Friend Shared ModeCopy As Func(Of GTA.Math.Vector3, GTA.Math.Vector3) = iyq
    Friend Shared RoundOp As Func(Of GTA.Math.Vector3, GTA.Math.Vector3) = iyq
    Friend Shared Snap As Func(Of GTA.Math.Vector3, GTA.Math.Vector3) = iyq
    Friend Shared TransformCall As Func(Of GTA.Math.Vector3, GTA.Math.Vector3) = iyq
    Friend Shared CopyCall As Func(Of GTA.Math.Vector3, GTA.Math.Vector3) = iyq
    Friend Shared Flatten As Func(Of GTA.Math.Vector3, GTA.Math.Vector3) = iyq
    Friend Shared Project As Func(Of GTA.Math.Vector3, GTA.Math.Vector3) = iyq
    ''' <summary>
    ''' iyp passes v to Game.Animation.ToEffectOffset. EffectTransform, ModeEffect, SecondSlot,
    ''' SecondTransform and RaiseHandle share it.
    ''' </summary>
    Friend Shared iyp As Func(Of GTA.Math.Vector3, GTA.Math.Vector3) = Function(v) Global.Game.Animation.ToEffectOffset(v)
    Friend Shared EffectTransform As Func(Of GTA.Math.Vector3, GTA.Math.Vector3) = iyp
    Friend Shared ModeEffect As Func(Of GTA.Math.Vector3, GTA.Math.Vector3) = iyp
    Friend Shared SecondSlot As Func(Of GTA.Math.Vector3, GTA.Math.Vector3) = iyp
    Friend Shared SecondTransform As Func(Of GTA.Math.Vector3, GTA.Math.Vector3) = iyp
    Friend Shared RaiseHandle As Func(Of GTA.Math.Vector3, GTA.Math.Vector3) = iyp

    ''' <summary>
    ''' Adjust, Apply, Convert, Copy, Invoke, Normalize(v, slot), Run, Transform and iyt each only
    ''' call the slot. Copy with iyo normalises, and Normalize with iyq calls GroundPosition.
    ''' </summary>
    Friend Shared Function Adjust(v As GTA.Math.Vector3, slot As Func(Of GTA.Math.Vector3, GTA.Math.Vector3)) As GTA.Math.Vector3
        Return slot(v)
    End Function

    Friend Shared Function Apply(v As GTA.Math.Vector3, slot As Func(Of GTA.Math.Vector3, GTA.Math.Vector3)) As GTA.Math.Vector3
        Return slot(v)
    End Function

    Friend Shared Function Convert(v As GTA.Math.Vector3, slot As Func(Of GTA.Math.Vector3, GTA.Math.Vector3)) As GTA.Math.Vector3
        Return slot(v)
    End Function

    Friend Shared Function Copy(v As GTA.Math.Vector3, slot As Func(Of GTA.Math.Vector3, GTA.Math.Vector3)) As GTA.Math.Vector3
        Return slot(v)
    End Function

    Friend Shared Function Invoke(v As GTA.Math.Vector3, slot As Func(Of GTA.Math.Vector3, GTA.Math.Vector3)) As GTA.Math.Vector3
        Return slot(v)
    End Function

    Friend Shared Function Normalize(v As GTA.Math.Vector3, slot As Func(Of GTA.Math.Vector3, GTA.Math.Vector3)) As GTA.Math.Vector3
        Return slot(v)
    End Function

    Friend Shared Function Run(v As GTA.Math.Vector3, slot As Func(Of GTA.Math.Vector3, GTA.Math.Vector3)) As GTA.Math.Vector3
        Return slot(v)
    End Function

    Friend Shared Function Transform(v As GTA.Math.Vector3, slot As Func(Of GTA.Math.Vector3, GTA.Math.Vector3)) As GTA.Math.Vector3
        Return slot(v)
    End Function

    Friend Shared Function iyt(v As GTA.Math.Vector3, slot As Func(Of GTA.Math.Vector3, GTA.Math.Vector3)) As GTA.Math.Vector3
        Return slot(v)
    End Function

    ''' <summary>
    ''' Reads the iyq field at call time, so reassigning iyq changes what this returns. The aliases
    ''' above keep the delegate they copied at initialisation.
    ''' </summary>
    Friend Shared Function GroundPosition(v As GTA.Math.Vector3) As GTA.Math.Vector3
        Return iyq(v)
    End Function

    ''' <summary>
    ''' Calls through iyp, read at call time, so the result is Game.Animation.ToEffectOffset(v)
    ''' unless iyp has been reassigned.
    ''' </summary>
    Friend Shared Function ToEffectPosition(v As GTA.Math.Vector3) As GTA.Math.Vector3
        Return iyp(v)
    End Function
End Class
