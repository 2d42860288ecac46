// Stands in for the NetSerializer package, which is not served here. A small binary serializer:
// the value's type must be one of the types given to the constructor; fields (public and private,
// in name order) of structs and classes, arrays, strings, enums and primitive types are written.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Text;

namespace NetSerializer
{
    public class Serializer
    {
        private readonly List<Type> mRootTypes;

        public Serializer(IEnumerable<Type> rootTypes)
        {
            mRootTypes = rootTypes.Distinct().OrderBy(t => t.FullName, StringComparer.Ordinal).ToList();
        }

        public void Serialize(Stream stream, object ob)
        {
            var w = new BinaryWriter(stream, Encoding.UTF8);
            int id = ob == null ? -1 : mRootTypes.IndexOf(ob.GetType());
            if (ob != null && id < 0)
                throw new ArgumentException("Type not registered: " + ob.GetType().FullName);
            w.Write(id);
            if (ob != null)
                write(w, ob.GetType(), ob);
            w.Flush();
        }

        public object Deserialize(Stream stream)
        {
            var r = new BinaryReader(stream, Encoding.UTF8);
            int id = r.ReadInt32();
            return id < 0 ? null : read(r, mRootTypes[id]);
        }

        /// <summary>
        /// Every instance field is taken, including fields marked [NonSerialized], which
        /// NetSerializer leaves out.
        /// </summary>
        private static IEnumerable<FieldInfo> fields(Type t) =>
            t.GetFields(BindingFlags.Instance | BindingFlags.Public | BindingFlags.NonPublic).OrderBy(f => f.Name, StringComparer.Ordinal);

        private static void write(BinaryWriter w, Type t, object v)
        {
            if (t.IsEnum)
                t = Enum.GetUnderlyingType(t);
            if (t == typeof(string) || t.IsArray || !t.IsValueType)
            {
                w.Write(v != null);
                if (v == null)
                    return;
            }
            switch (Type.GetTypeCode(t))
            {
                case TypeCode.Boolean: w.Write(Convert.ToBoolean(v)); return;
                case TypeCode.Byte: w.Write(Convert.ToByte(v)); return;
                case TypeCode.SByte: w.Write(Convert.ToSByte(v)); return;
                case TypeCode.Char: w.Write(Convert.ToChar(v)); return;
                case TypeCode.Int16: w.Write(Convert.ToInt16(v)); return;
                case TypeCode.UInt16: w.Write(Convert.ToUInt16(v)); return;
                case TypeCode.Int32: w.Write(Convert.ToInt32(v)); return;
                case TypeCode.UInt32: w.Write(Convert.ToUInt32(v)); return;
                case TypeCode.Int64: w.Write(Convert.ToInt64(v)); return;
                case TypeCode.UInt64: w.Write(Convert.ToUInt64(v)); return;
                case TypeCode.Single: w.Write(Convert.ToSingle(v)); return;
                case TypeCode.Double: w.Write(Convert.ToDouble(v)); return;
                case TypeCode.String: w.Write((string)v); return;
            }
            if (t.IsArray)
            {
                var a = (Array)v;
                w.Write(a.Length);
                foreach (var e in a)
                    write(w, t.GetElementType(), e);
                return;
            }
            // A class-typed field is written with the fields of its declared type only, so a
            // subclass instance loses its extra fields and is read back as the declared type;
            // NetSerializer writes a type id for such a field instead.
            foreach (var f in fields(t))
                write(w, f.FieldType, f.GetValue(v));
        }

        private static object read(BinaryReader r, Type t)
        {
            Type type = t.IsEnum ? Enum.GetUnderlyingType(t) : t;
            if ((type == typeof(string) || type.IsArray || !type.IsValueType) && !r.ReadBoolean())
                return null;
            object v;
            switch (Type.GetTypeCode(type))
            {
                case TypeCode.Boolean: v = r.ReadBoolean(); break;
                case TypeCode.Byte: v = r.ReadByte(); break;
                case TypeCode.SByte: v = r.ReadSByte(); break;
                case TypeCode.Char: v = r.ReadChar(); break;
                case TypeCode.Int16: v = r.ReadInt16(); break;
                case TypeCode.UInt16: v = r.ReadUInt16(); break;
                case TypeCode.Int32: v = r.ReadInt32(); break;
                case TypeCode.UInt32: v = r.ReadUInt32(); break;
                case TypeCode.Int64: v = r.ReadInt64(); break;
                case TypeCode.UInt64: v = r.ReadUInt64(); break;
                case TypeCode.Single: v = r.ReadSingle(); break;
                case TypeCode.Double: v = r.ReadDouble(); break;
                case TypeCode.String: return r.ReadString();
                default:
                    if (type.IsArray)
                    {
                        var a = Array.CreateInstance(type.GetElementType(), r.ReadInt32());
                        for (int i = 0; i < a.Length; i++)
                            a.SetValue(read(r, type.GetElementType()), i);
                        return a;
                    }
                    object o = Activator.CreateInstance(type, true);
                    foreach (var f in fields(type))
                        f.SetValue(o, read(r, f.FieldType));
                    return o;
            }
            return t.IsEnum ? Enum.ToObject(t, v) : v;
        }
    }
}
