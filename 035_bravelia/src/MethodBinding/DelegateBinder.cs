/*
 * Fills static fields with delegates at run time, using metadata tokens of the assembly's manifest
 * module. BindDelegates resolves a type from a fixed offset plus the given number. For each public
 * field of that type, it resolves a method whose token is the field's token plus a second offset.
 * It then stores a delegate of that type, bound to the method, in the field.
 */
namespace MethodBinding {
    using System;
    using System.Reflection;
    
    
    internal class DelegateBinder {
        
        internal static System.Reflection.Module sModule;
        
        internal static void BindDelegates(int typemdt) {
            System.Type type = sModule.ResolveType((33554432 + typemdt));
            foreach (System.Reflection.FieldInfo fldInfo in type.GetFields()) {
                System.Reflection.MethodInfo meth = ((System.Reflection.MethodInfo)(sModule.ResolveMethod((fldInfo.MetadataToken + 100663296))));
                fldInfo.SetValue(null, System.Delegate.CreateDelegate(type, meth));
            }
        }

        internal delegate void ObjectCallback(object o);

        static DelegateBinder() {
            // Caches the manifest module before any BindDelegates call needs it.
            sModule = typeof(DelegateBinder).Assembly.ManifestModule;
        }
    }
}
