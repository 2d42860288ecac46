/*
 * Decodes a data identifier's response into per-parameter values. IdentifierRecord pairs an
 * identifier with a list of ParamDataInfo, and toPhysical passes the same response buffer to each
 * one in list order. Each ParamDataInfo fixes its bit length, mask, byte order and base type once
 * in its constructor, from the parameter's coded type. toValue then cuts its bits out of the
 * buffer and turns them into a number, string or byte array. When there is a computation method,
 * numbers can become a physical value or text. The result stays in Value, and toStringValue
 * formats it.
 */
using System;
using bravelia.Helpers;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Numerics;
using System.Text;

namespace bravelia.Diagnose.ODX
{
    [TypeConverterAttribute(typeof(System.ComponentModel.ExpandableObjectConverter))]
    public sealed class ParamDataInfo
    {
        /// <summary>
        /// Set only for standard-length coded types; while it is zero, toValue masks with BitLength
        /// one-bits instead.
        /// </summary>
        public readonly ulong Bitmask;
        public readonly bool ChangeEndianess;

        private readonly string _Name;
        public string Name
        {
            get { return _Name; }
        }

        /// <summary>
        /// Empty when DopRef is not a DataObjectProp or has no unit reference.
        /// </summary>
        public string Unit => (ParValue.DopRef as DataObjectProp)?.UnitRef?.ToString() ?? string.Empty;

        private readonly BaseDataType _DataType;
        public BaseDataType DataType
        {
            get { return _DataType; }
        }

        private readonly ParValue _ParValue;
        public ParValue ParValue
        {
            get { return _ParValue; }
        }

        private readonly int _BitLength;
        public int BitLength
        {
            get { return _BitLength; }
        }

        public int ByteLength => Extensions.getByteLenFromBitLen(BitLength);

        private readonly int _ByteOffset;
        public int ByteOffset
        {
            get { return _ByteOffset; }
        }

        private object _Value;
        public object Value
        {
            get { return _Value; }
            private set { _Value = value; }
        }

        /// <summary>
        /// pv.DopRef must be a DataObjectProp with a coded type, since dop is dereferenced without
        /// a check.
        /// </summary>
        internal ParamDataInfo(string name, ParValue pv, int byteOffset)
        {
            _Name = name;
            _ParValue = pv;
            _ByteOffset = byteOffset;
            
            DataObjectProp dop = _ParValue.DopRef as DataObjectProp;
            BaseDataType type = dop.DIAG_CODED_TYPE.BASE_DATA_TYPE;

            switch(dop.DIAG_CODED_TYPE)
            {
                case DiagCodedTypeStd std:
                    // A swap is needed for low-high data, since toValue reads the field with the
                    // first byte most significant whatever the host order.
                    ChangeEndianess = !std.IS_HIGHLOW_BYTE_ORDER;
                    _BitLength = (int)std.BIT_LENGTH;
                    Bitmask = Extensions.buildBitmask(BitLength);
                    int byteLength = Extensions.getByteLenFromBitLen(BitLength);
                    // One- or two-byte fields are narrowed to the 8- or 16-bit type, and the
                    // parity of the enum value picks unsigned (even) or signed (odd). Wider fields
                    // keep the declared type.
                    switch (byteLength)
                    {
                        case 1:
                            type = (BaseDataType)(((byte)type % 2 == 0) ? BaseDataType.A_UINT8 : BaseDataType.A_INT8);
                            break;
                        case 2:
                            type = (BaseDataType)(((byte)type % 2 == 0) ? BaseDataType.A_UINT16 : BaseDataType.A_INT16);
                            break;
                    }
                    break;
                // Min-max fields keep the declared type, a zero Bitmask and no swap; e.g.
                // MAX_LENGTH 4 gives BitLength 32. Other coded types leave BitLength zero.
                case DiagCodedTypeMinMax minmax:
                    _BitLength = (int)minmax.MAX_LENGTH * 8;
                    break;
            }
            _DataType = type;
        }

        /// <summary>
        /// If the buffer is too short for the field, this returns early and Value keeps any earlier
        /// result.
        /// </summary>
        internal void toValue(byte[] data)
        {
            // BYTE_POSITION is one-based: with ByteOffset 3 and BYTE_POSITION 1, the field starts
            // at data[3].
            long offset = ByteOffset + ParValue.BYTE_POSITION - 1;
            int len = Extensions.getByteLenFromBitLen(BitLength);
            if (data.Length - offset < len)
                return;

            byte[] bArr = new byte[len];
            Buffer.BlockCopy(data, (int)offset, bArr, 0, len);

            if(DataType == BaseDataType.A_ASCIISTRING)
            {
                Value = Encoding.ASCII.GetString(bArr);
                return;
            }
            else if (DataType == BaseDataType.A_UTF8STRING)
            {
                Value = Encoding.UTF8.GetString(bArr);
                return;
            }
            else if (DataType == BaseDataType.A_UNICODE2STRING)
            {
                Value = Encoding.Unicode.GetString(bArr);
                return;
            }

            // BigInteger reads bytes little-endian, so reversing them makes the first buffer byte
            // the most significant.
            BigInteger big = new BigInteger(bArr.Reverse().ToArray());

            // The shift drops the bits below the field and the mask drops those above it. E.g. a
            // 2-byte slice with BitLength 12 gives offs 4 at BIT_POSITION 0, keeping the top 12
            // bits, and offs 0 at BIT_POSITION 4, keeping the low 12.
            int offs = bArr.Length * 8 - (int)ParValue.BIT_POSITION - BitLength;
            big >>= offs;
            big &= Bitmask != 0 ? Bitmask : (BigInteger.One << BitLength) - 1;

            double? v;
            switch (DataType)
            {
                // Byte fields skip any computation method and are reversed back so the most
                // significant byte comes first.
                case BaseDataType.A_BYTEFIELD:
                    List<byte> l = new List<byte>(big.ToByteArray());
                    l.Reverse();
                    Value = l.ToArray();
                    return;
                case BaseDataType.A_UINT8:
                    v = (byte)big;
                    break;
                case BaseDataType.A_INT8:
                    // Reinterprets the 8 bits as two's complement, so 0xFF becomes -1.
                    v = (sbyte)(byte)big;
                    break;
                case BaseDataType.A_INT16:
                case BaseDataType.A_UINT16:
                    ushort u = (ushort)big;
                    // The swap comes after extraction because the bits were read with the first
                    // byte most significant.
                    if (ChangeEndianess)
                        u = u.changeEndianess();
                    v = DataType == BaseDataType.A_INT16 ? (double)(short)u : u;
                    break;
                case BaseDataType.A_INT32:
                case BaseDataType.A_UINT32:
                    uint ud = (uint)big;
                    if (ChangeEndianess)
                        ud = ud.changeEndianess();
                    v = DataType == BaseDataType.A_INT32 ? (double)(int)ud : ud;
                    break;
                case BaseDataType.A_FLOAT32:
                    ud = (uint)big;
                    if (ChangeEndianess)
                        ud = ud.changeEndianess();
                    // GetBytes and ToSingle both use host order, so ud's bit pattern is
                    // reinterpreted as an IEEE single rather than converted.
                    v = BitConverter.ToSingle(BitConverter.GetBytes(ud), 0);
                    break;
                case BaseDataType.A_FLOAT64:
                    ulong ul = (ulong)big;
                    if (ChangeEndianess)
                        ul = ul.changeEndianess();
                    v = BitConverter.ToDouble(BitConverter.GetBytes(ul), 0);
                    break;
                default:
                    throw new NotSupportedException(DataType.ToString());
            }

            CompuMethod cm = (ParValue.DopRef as DataObjectProp)?.COMPU_METHOD;
            if (cm == null)
            {
                Value = v;
                return;
            }

            switch (cm.Type)
            {
                case CMCategory.LINEAR:
                case CMCategory.RAT_FUNC:
                    // Only the first scale's rational coefficients are applied. A null scale or
                    // null coefficients make Value null.
                    v = cm.COMPU_INTERNAL_TO_PHYS.COMPU_SCALES?[0]?.COMPU_RATIONAL_COEFFS?.toPhysical(v.Value);
                    Value = v;
                    break;
                case CMCategory.TEXTTABLE:
                    // The lookup key is the number converted to long; a number not in the table is
                    // kept as it is.
                    if (cm.TextTable.TryGetValue(Convert.ToInt64(v), out string s))
                        Value = s;
                    else Value = v;
                    break;
                case CMCategory.IDENTICAL:
                case CMCategory.SCALE_LINEAR:
                case CMCategory.SCALE_RAT_FUNC:
                case CMCategory.TAB_INTP:
                    Value = v;
                    return;
            }
        }

        /// <summary>
        /// Byte arrays print as hyphen-separated hex pairs such as 01-A2, other values through
        /// string.Format, and null as an empty string.
        /// </summary>
        public string toStringValue()
        {
            if (Value == null)
                return string.Empty;

            StringBuilder sb = new StringBuilder();
            if (Value is byte[] bytes)
                sb.Append(BitConverter.ToString(bytes) ?? "");
            else
                sb.Append(string.Format("{0}", Value));
            return sb.ToString();
        }
    }

    [TypeConverterAttribute(typeof(System.ComponentModel.ExpandableObjectConverter))]
    public sealed class IdentifierRecord
	{
		private readonly ushort _Identifier;
		public string Name { get; }

        [TypeConverter(typeof(TCHexType))]
        public ushort Identifier { get { return _Identifier; } }

		public List<ParamDataInfo> ResponseParamInfo { get; }

		internal IdentifierRecord(ushort identifier, string name, List<ParamDataInfo> responseParamInfo)
		{
			_Identifier = identifier;
			ResponseParamInfo = responseParamInfo;
			Name = name;
		}
		
		/// <summary>
		/// A parameter that does not fit keeps its old Value while the rest still decode. A
		/// NotSupportedException stops the loop and leaves later parameters unchanged.
		/// </summary>
		public void toPhysical(byte[] data)
		{
            foreach (ParamDataInfo prm in ResponseParamInfo)
            {
                prm.toValue(data);
            }
        }

        /// <summary>
        /// Uppercase hex without prefix or padding: 0xF190 gives F190 and 0x0A gives A.
        /// </summary>
        public override string ToString()
        {
            return $"{Identifier:X}";
        }
    }
}
