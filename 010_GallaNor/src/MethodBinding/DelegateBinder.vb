' Binds static delegate fields by metadata token. BindDelegateFields resolves a type in this
' assembly's manifest module, then gives each of that type's public fields a delegate to the
' method found from that field's own token.
Imports GallaNor
Imports System.Reflection

Namespace Global.MethodBinding
Class DelegateBinder
    Friend Shared ManifestModule As System.Reflection.Module

    Friend Delegate Sub ObjectHandler(ByVal o As Object)

    Shared Sub New()
        ManifestModule = GetType(DelegateBinder).Assembly.ManifestModule
    End Sub

    Friend Shared Sub BindDelegateFields(ByVal typeToken As Integer)
        Dim delegateType As Type = ManifestModule.ResolveType(&H2000000 + typeToken)

        For Each f As FieldInfo In delegateType.GetFields()
            Dim targetMethod As MethodInfo = ManifestModule.ResolveMethod(f.MetadataToken + &H6000000)
            ' SetValue with Nothing needs Shared fields.
            f.SetValue(Nothing, System.Delegate.CreateDelegate(delegateType, targetMethod))
        Next
    End Sub
End Class
End Namespace
