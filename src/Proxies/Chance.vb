''' <summary>Calls of the form (Object) As Double: a random number, or a factor of the character.</summary>
Friend NotInheritable Class Chance
    ''' <summary>
    ''' Casts the argument with DirectCast, so anything other than a Random throws
    ''' InvalidCastException. The result is NextDouble's value, from 0 up to but not including 1.
    ''' </summary>
    Friend Shared iwa As Func(Of Object, Double) = Function(r) DirectCast(r, Random).NextDouble()
    ''' <summary>
    ''' Shared fields initialise in declaration order, so each alias below copies the delegate iwa
    ''' already holds. Reassigning one alias later leaves iwa and the other aliases on the old
    ''' delegate.
    ''' </summary>
    Friend Shared Target As Func(Of Object, Double) = iwa
    Friend Shared NextDoubleHandler As Func(Of Object, Double) = iwa
    Friend Shared NextDoubleHandle As Func(Of Object, Double) = iwa
    Friend Shared NextSlot As Func(Of Object, Double) = iwa
    Friend Shared Source As Func(Of Object, Double) = iwa
    Friend Shared NextValueSource As Func(Of Object, Double) = iwa
    ''' <summary>
    ''' Each of these reads one computed value from a PedContext. Any other object fails the
    ''' DirectCast before the method runs.
    ''' </summary>
    Friend Shared iwg As Func(Of Object, Double) = Function(c) DirectCast(c, App.PedBehaviorScript.PedContext).GetBaseRadius()
    Friend Shared iwh As Func(Of Object, Double) = Function(c) DirectCast(c, App.PedBehaviorScript.PedContext).GetHeightOffset()
    Friend Shared iwj As Func(Of Object, Double) = Function(c) DirectCast(c, App.PedBehaviorScript.PedContext).ComputeDrag()
    Friend Shared ForceRoll As Func(Of Object, Double) = Function(c) DirectCast(c, App.PedBehaviorScript.PedContext).ComputeForce()
    Friend Shared SpreadRoll As Func(Of Object, Double) = Function(c) DirectCast(c, App.PedBehaviorScript.PedContext).GetScale()
    Friend Shared DamageScaleRoll As Func(Of Object, Double) = Function(c) DirectCast(c, App.PedBehaviorScript.PedContext).GetDamageMultiplier()
    Friend Shared RandomFactor As Func(Of Object, Double) = Function(c) DirectCast(c, App.PedBehaviorScript.PedContext).ComputeLift()
    ''' <summary>
    ''' Gives the milliseconds between the host's LastUpdated stamp and the local clock. A stamp 1.5
    ''' seconds old gives 1500, and a stamp ahead of now gives a negative number.
    ''' </summary>
    Friend Shared Target01 As Func(Of Object, Double) = Function(o) DateTime.Now.Subtract(DirectCast(o, Menu.ScriptHost).LastUpdated).TotalMilliseconds

    ''' <summary>
    ''' Every dispatcher in this class only applies slot to source, so the result and any cast
    ''' failure come from the delegate the caller picks.
    ''' </summary>
    Friend Shared Function Invoke(source As Object, slot As Func(Of Object, Double)) As Double
        Return slot(source)
    End Function

    Friend Shared Function iwu(source As Object, slot As Func(Of Object, Double)) As Double
        Return slot(source)
    End Function

    Friend Shared Function NextDouble(source As Object, slot As Func(Of Object, Double)) As Double
        Return slot(source)
    End Function

    Friend Shared Function Roll(source As Object, slot As Func(Of Object, Double)) As Double
        Return slot(source)
    End Function

    Friend Shared Function Run(source As Object, slot As Func(Of Object, Double)) As Double
        Return slot(source)
    End Function

    Friend Shared Function NextValue(source As Object, slot As Func(Of Object, Double)) As Double
        Return slot(source)
    End Function
End Class
