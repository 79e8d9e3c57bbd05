' Runs Diagnostics2 Prepare then Start in both constructors, and sets ModuleHandle once in the
' shared constructor. BindDelegates then uses ModuleHandle to turn typemdt into a type. For each
' of that type's fields it finds a method and stores a delegate built from it. Current is only
' read here.
Imports System.Reflection

Namespace Binding
Friend Class MemberBinder

    Friend Shared ModuleHandle As Object
    Friend Shared Current As Object

    Friend Delegate Sub Handler(value As Object)

    Friend Shared Sub BindDelegates(typemdt As Integer)
        ' Adds a fixed offset to typemdt and passes it with ModuleHandle to Holder50; the result
        ' is used as a Type.
        Dim type As Type = Holder50.Invoke(ModuleHandle, 33554432 + typemdt, Holder50.Holder50Slot01)

        Dim fields() As FieldInfo = Holder51.Invoke(type, Holder51.Holder51Slot01)
        Dim i As Integer = 0
        Do While (i < fields.Length)
            Dim field As FieldInfo = fields(i)
            ' Each field's Holder05 integer plus a second fixed offset picks the method through
            ' Holder52.
            Dim method As MethodInfo = CType(Holder52.Invoke(ModuleHandle, Holder05.Invoke(field, Holder05.Holder05Slot02) + 100663296, Holder52.Holder52Slot01), MethodInfo)
            ' Nothing stands in for the instance argument.
            Holder54.Invoke(field, Nothing, CType(Holder53.Invoke(type, method, Holder53.Holder53Slot01), MulticastDelegate), Holder54.Holder54Slot01)
            i += 1
        Loop
    End Sub

    Public Sub New()
        Diagnostics2.Invoke(Diagnostics2.PrepareSlot)
        Diagnostics2.Invoke(Diagnostics2.StartSlot)
    End Sub

    Shared Sub New()
        Diagnostics2.Invoke(Diagnostics2.PrepareSlot)
        Diagnostics2.Invoke(Diagnostics2.StartSlot)
        ' BindDelegates needs this value, and the shared constructor sets it before any shared
        ' member runs.
        ModuleHandle = Holder55.Invoke(TypeInfoReader.Invoke(GetType(MemberBinder), TypeInfoReader.Slot), Holder55.Holder55Slot01)
    End Sub

    Friend Shared Function IsCurrentNull() As Boolean
        Return Current Is Nothing
    End Function

    Friend Shared Function GetCurrent() As MemberBinder
        ' Returns Nothing while Current is Nothing.
        Return CType(Current, MemberBinder)
    End Function

End Class
End Namespace
