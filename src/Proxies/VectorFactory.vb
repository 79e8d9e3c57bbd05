''' <summary>Calls of the form () As Vector3: a fixed direction or a gameplay-camera vector.</summary>
Friend NotInheritable Class VectorFactory
    ''' <summary>
    ''' Returns (0,0,0). The aliases that follow, from _Zero through img, copy this delegate once at
    ''' class initialisation.
    ''' </summary>
    Friend Shared OriginOp As Func(Of GTA.Math.Vector3) = Function() GTA.Math.Vector3.Zero
    Private Shared _Zero As Func(Of GTA.Math.Vector3) = OriginOp
    ''' <summary>
    ''' The parameterless Zero() returns the delegate; Zero(slot) further down invokes whatever
    ''' delegate it is handed and need not return zero.
    ''' </summary>
    Friend Shared Function Zero() As Func(Of GTA.Math.Vector3)
        Return _Zero
    End Function
    Friend Shared CreateCall As Func(Of GTA.Math.Vector3) = OriginOp
    Friend Shared CreateHandler As Func(Of GTA.Math.Vector3) = OriginOp
    Friend Shared DefaultVector As Func(Of GTA.Math.Vector3) = OriginOp
    Friend Shared NoRotation As Func(Of GTA.Math.Vector3) = OriginOp
    Friend Shared ZeroCall As Func(Of GTA.Math.Vector3) = OriginOp
    Friend Shared ZeroGetter As Func(Of GTA.Math.Vector3) = OriginOp
    Friend Shared ZeroOp As Func(Of GTA.Math.Vector3) = OriginOp
    Friend Shared ZeroTarget As Func(Of GTA.Math.Vector3) = OriginOp
    Friend Shared ZeroVector As Func(Of GTA.Math.Vector3) = OriginOp
    Friend Shared VectorA As Func(Of GTA.Math.Vector3) = OriginOp
    Friend Shared ima As Func(Of GTA.Math.Vector3) = OriginOp
    Friend Shared imf As Func(Of GTA.Math.Vector3) = OriginOp
    Friend Shared img As Func(Of GTA.Math.Vector3) = OriginOp
    ''' <summary>
    ''' Returns the world up vector (0,0,1). RelativeTop, used by Top, is the same value, so
    ''' Up-style and Top-style aliases agree.
    ''' </summary>
    Friend Shared SideOp As Func(Of GTA.Math.Vector3) = Function() GTA.Math.Vector3.WorldUp
    Friend Shared SourceB As Func(Of GTA.Math.Vector3) = SideOp
    Friend Shared Up As Func(Of GTA.Math.Vector3) = SideOp
    Friend Shared UpOp As Func(Of GTA.Math.Vector3) = SideOp
    Friend Shared UpSource As Func(Of GTA.Math.Vector3) = SideOp
    Friend Shared UpVector As Func(Of GTA.Math.Vector3) = SideOp
    Friend Shared Vertical As Func(Of GTA.Math.Vector3) = SideOp
    Friend Shared WorldUp As Func(Of GTA.Math.Vector3) = SideOp
    Friend Shared GetUpHandle As Func(Of GTA.Math.Vector3) = SideOp
    Friend Shared HeadHeight As Func(Of GTA.Math.Vector3) = SideOp
    Friend Shared LiftDirection As Func(Of GTA.Math.Vector3) = SideOp
    Friend Shared ilv As Func(Of GTA.Math.Vector3) = SideOp
    Friend Shared OffsetVector As Func(Of GTA.Math.Vector3) = SideOp
    Friend Shared LabelOffset As Func(Of GTA.Math.Vector3) = SideOp
    Friend Shared VectorD As Func(Of GTA.Math.Vector3) = SideOp
    Friend Shared DirectionGetter As Func(Of GTA.Math.Vector3) = SideOp
    Friend Shared FirstVector As Func(Of GTA.Math.Vector3) = SideOp
    Friend Shared SecondVector As Func(Of GTA.Math.Vector3) = SideOp
    Friend Shared ThirdVector As Func(Of GTA.Math.Vector3) = SideOp
    Friend Shared Slot1 As Func(Of GTA.Math.Vector3) = SideOp
    Friend Shared ilu As Func(Of GTA.Math.Vector3) = SideOp
    ''' <summary>
    ''' Unlike its neighbours, ily is not a constant or a camera read: it calls
    ''' App.PedBehaviorScript.ComputeGroundPoint on every invocation, so its result can differ
    ''' between calls.
    ''' </summary>
    Friend Shared ily As Func(Of GTA.Math.Vector3) = Function() App.PedBehaviorScript.ComputeGroundPoint()
    Friend Shared VecC As Func(Of GTA.Math.Vector3) = SideOp
    ''' <summary>
    ''' Returns (0,0,-1), the opposite of SideOp. The aliases through ilt share it, and ime below
    ''' returns the same value through RelativeBottom.
    ''' </summary>
    Friend Shared Down As Func(Of GTA.Math.Vector3) = Function() GTA.Math.Vector3.WorldDown
    Friend Shared DownOp As Func(Of GTA.Math.Vector3) = Down
    Friend Shared ForceDirection As Func(Of GTA.Math.Vector3) = Down
    Friend Shared VerticalAccessor As Func(Of GTA.Math.Vector3) = Down
    Friend Shared VectorC As Func(Of GTA.Math.Vector3) = Down
    Friend Shared ilt As Func(Of GTA.Math.Vector3) = Down
    ''' <summary>
    ''' Returns the unit forward axis (0,1,0). It is a fixed axis, not the camera's facing;
    ''' DirectionAccessor below gives that.
    ''' </summary>
    Friend Shared ForwardAxis As Func(Of GTA.Math.Vector3) = Function() GTA.Math.Vector3.RelativeFront
    Friend Shared ForwardOp As Func(Of GTA.Math.Vector3) = ForwardAxis
    Friend Shared ForwardSource As Func(Of GTA.Math.Vector3) = ForwardAxis
    Friend Shared Front As Func(Of GTA.Math.Vector3) = ForwardAxis
    Friend Shared Primary As Func(Of GTA.Math.Vector3) = ForwardAxis
    Friend Shared SourceA As Func(Of GTA.Math.Vector3) = ForwardAxis
    Friend Shared VecA As Func(Of GTA.Math.Vector3) = ForwardAxis
    Friend Shared VectorB As Func(Of GTA.Math.Vector3) = ForwardAxis
    Friend Shared ils As Func(Of GTA.Math.Vector3) = ForwardAxis
    Friend Shared Key As Func(Of GTA.Math.Vector3) = ForwardAxis
    Friend Shared FirstSlot As Func(Of GTA.Math.Vector3) = ForwardAxis
    Friend Shared ThirdSlot As Func(Of GTA.Math.Vector3) = ForwardAxis
    Friend Shared FirstSource As Func(Of GTA.Math.Vector3) = ForwardAxis
    Friend Shared VecB As Func(Of GTA.Math.Vector3) = ForwardAxis
    Friend Shared VecD As Func(Of GTA.Math.Vector3) = ForwardAxis
    ''' <summary>
    ''' Secondary is the back axis (0,-1,0), the negation of ForwardAxis.
    ''' </summary>
    Friend Shared Secondary As Func(Of GTA.Math.Vector3) = Function() GTA.Math.Vector3.RelativeBack
    ''' <summary>
    ''' Returns the right axis (1,0,0). Axis, SpinX and imd share it.
    ''' </summary>
    Friend Shared RightAxis As Func(Of GTA.Math.Vector3) = Function() GTA.Math.Vector3.RelativeRight
    Friend Shared Axis As Func(Of GTA.Math.Vector3) = RightAxis
    Friend Shared SpinX As Func(Of GTA.Math.Vector3) = RightAxis
    Friend Shared imd As Func(Of GTA.Math.Vector3) = RightAxis
    ''' <summary>
    ''' Offset returns the left axis (-1,0,0), and imb copies it.
    ''' </summary>
    Friend Shared Offset As Func(Of GTA.Math.Vector3) = Function() GTA.Math.Vector3.RelativeLeft
    Friend Shared imb As Func(Of GTA.Math.Vector3) = Offset
    ''' <summary>
    ''' Top returns (0,0,1), the same vector as SideOp, but through a separate delegate instance.
    ''' </summary>
    Friend Shared Top As Func(Of GTA.Math.Vector3) = Function() GTA.Math.Vector3.RelativeTop
    Friend Shared UpAxis As Func(Of GTA.Math.Vector3) = Top
    Friend Shared SecondSlot As Func(Of GTA.Math.Vector3) = Top
    Friend Shared SecondSource As Func(Of GTA.Math.Vector3) = Top
    Friend Shared SpinZ As Func(Of GTA.Math.Vector3) = Top
    Friend Shared VecE As Func(Of GTA.Math.Vector3) = Top
    Friend Shared ime As Func(Of GTA.Math.Vector3) = Function() GTA.Math.Vector3.RelativeBottom
    ''' <summary>
    ''' Reads the gameplay camera's position at each call, so two calls on different frames can
    ''' return different points. The aliases down to ilw copy this delegate, not a stored position.
    ''' </summary>
    Friend Shared BasePosition As Func(Of GTA.Math.Vector3) = Function() GTA.GameplayCamera.Position
    Friend Shared Origin As Func(Of GTA.Math.Vector3) = BasePosition
    Friend Shared OriginAccessor As Func(Of GTA.Math.Vector3) = BasePosition
    Friend Shared ReferenceVector As Func(Of GTA.Math.Vector3) = BasePosition
    Friend Shared SearchCenter As Func(Of GTA.Math.Vector3) = BasePosition
    Friend Shared SearchOrigin As Func(Of GTA.Math.Vector3) = BasePosition
    Friend Shared PositionRef As Func(Of GTA.Math.Vector3) = BasePosition
    Friend Shared ilr As Func(Of GTA.Math.Vector3) = BasePosition
    Friend Shared Source As Func(Of GTA.Math.Vector3) = BasePosition
    Friend Shared ilw As Func(Of GTA.Math.Vector3) = BasePosition
    ''' <summary>
    ''' The camera's current facing direction, read on each call. Forward, ForwardVector and
    ''' SpawnDirection follow the camera, while Front and ForwardOp above stay fixed.
    ''' </summary>
    Friend Shared DirectionAccessor As Func(Of GTA.Math.Vector3) = Function() GTA.GameplayCamera.Direction
    Friend Shared ForwardVector As Func(Of GTA.Math.Vector3) = DirectionAccessor
    Friend Shared SpawnDirection As Func(Of GTA.Math.Vector3) = DirectionAccessor
    Friend Shared Forward As Func(Of GTA.Math.Vector3) = DirectionAccessor
    ''' <summary>
    ''' The camera's current rotation, read on each call. The value is rotation angles, not a
    ''' direction vector.
    ''' </summary>
    Friend Shared RotationAccessor As Func(Of GTA.Math.Vector3) = Function() GTA.GameplayCamera.Rotation
    Friend Shared ilx As Func(Of GTA.Math.Vector3) = RotationAccessor

    ''' <summary>
    ''' Create, Get, GetPosition, GetUp, GetVector, Invoke, Run, Zero(slot) and imi each just invoke
    ''' the slot. GetUp with BasePosition, for example, returns the camera position.
    ''' </summary>
    Friend Shared Function Create(slot As Func(Of GTA.Math.Vector3)) As GTA.Math.Vector3
        Return slot()
    End Function

    Friend Shared Function [Get](slot As Func(Of GTA.Math.Vector3)) As GTA.Math.Vector3
        Return slot()
    End Function

    Friend Shared Function GetPosition(slot As Func(Of GTA.Math.Vector3)) As GTA.Math.Vector3
        Return slot()
    End Function

    Friend Shared Function GetUp(slot As Func(Of GTA.Math.Vector3)) As GTA.Math.Vector3
        Return slot()
    End Function

    Friend Shared Function GetVector(slot As Func(Of GTA.Math.Vector3)) As GTA.Math.Vector3
        Return slot()
    End Function

    Friend Shared Function Invoke(slot As Func(Of GTA.Math.Vector3)) As GTA.Math.Vector3
        Return slot()
    End Function

    Friend Shared Function Run(slot As Func(Of GTA.Math.Vector3)) As GTA.Math.Vector3
        Return slot()
    End Function

    Friend Shared Function Zero(slot As Func(Of GTA.Math.Vector3)) As GTA.Math.Vector3
        Return slot()
    End Function

    Friend Shared Function imi(slot As Func(Of GTA.Math.Vector3)) As GTA.Math.Vector3
        Return slot()
    End Function
End Class
