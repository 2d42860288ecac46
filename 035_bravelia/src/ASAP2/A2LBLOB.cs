/*
 * Represents a BLOB entry: a block of memory described only by a start address and a byte size. A
 * node is filled either by parseParameterList from a tokenised parameter list or, through the
 * internal constructor, from a typedef blob that an instance refers to. writeNode writes it back
 * with address and size in that same positional order, followed by the optional keywords.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.IO;
using System.Xml.Serialization;

using bravelia.ASAP2.Helpers;
using bravelia.Helpers;

namespace bravelia.ASAP2
{
    public sealed class A2LBLOB : A2LADDRESS
    {
        public A2LBLOB()
        {
            Type = A2LType.BLOB;
        }

        /// <summary>
        /// Writes the description, hex address and hex size by position, then the shared base
        /// values. ADDRESS_TYPE is written only when it differs from DIRECT, which matches the
        /// DefaultValue on AddrType. Any exception is rethrown wrapped in a WriterException that
        /// names this node, and the finally block still runs base.writeNode after a failure.
        /// </summary>
        internal override void writeNode(StreamWriter wr, int major, int minor, HashSet<string> filteredNodes)
        {
            try
            {
                string s = getContextIndent(this, true);

                wr.WriteLine();
                write(wr, s, true, null, escapeStr(Description));
                writeValue(wr, s, null, toHex(Address));
                writeValue(wr, s, null, toHex(Size));
                writeBaseValues(wr, s);
                if (AddrType != ADDR_TYPE.DIRECT) { write(wr, s, false, A2LC_ADDRESS_TYPE, AddrType.ToString()); }
            }
            catch (Exception ex)
            {
                throw new WriterException(this, string.Empty, ex);
            }
            finally
            {
                base.writeNode(wr, major, minor, filteredNodes);
            }
        }

        internal A2LBLOB(int startLine) : base(startLine)
        {
        }

        /// <summary>
        /// Size and address type are copied from the typedef, and the new blob is then stored in
        /// the owning project's BlobDict under its Name.
        /// </summary>
        internal A2LBLOB(A2LMODULE module, A2LINSTANCE instance, A2LTYPEDEF_BLOB tdBlob) : base(module, instance)
        {
            Size = tdBlob.Size;
            AddrType = tdBlob.AddrType;
            addFromInstance(module, A2LType.BLOB, tdBlob);
            module.getParent<A2LPROJECT>().BlobDict[base.Name] = this;
        }

        [TypeConverter(typeof(TCHexType))]
        [XmlAttribute]
        [Category("Data")]
        public uint Size { get; set; }

        [Category("Data")]
        [DefaultValue(ADDR_TYPE.DIRECT)]
        [XmlAttribute]
        public ADDR_TYPE AddrType { get; set; }

        internal override bool parseParameterList(A2LParser parser, ref List<string> parameterList, int startIndex)
        {
            base.parseParameterList(parser, ref parameterList, startIndex);
            // Two tokens from startIndex are not read here, and Address and Size follow at fixed
            // positions before any keywords.
            int i = startIndex + 2;

            Address = (uint)parameterList[i++].parse2IntVal();
            Size = (uint)parameterList[i++].parse2IntVal();

            // Each known keyword consumes its own argument tokens, and the max-refresh and
            // symbol-link cases take two. An unrecognised token is stepped over as one token. A
            // keyword at the end whose argument is missing makes the list index throw.
            while (i < parameterList.Count)
            {
                string token = parameterList[i++];

                switch (token)
                {
                    case A2LC_EcuAdrExt:
                        AddressExtension = (int)parameterList[i++].parse2IntVal();
                        break;
                    case A2LC_DisplayId:
                        mDisplayName = parameterList[i++];
                        break;
                    case A2LC_MaxRefresh:
                        MaxRefreshUnit = (ScalingUnits)(int)parameterList[i++].parse2IntVal();
                        MaxRefreshRate = (int)parameterList[i++].parse2IntVal();
                        break;
                    case A2LC_SymbolLink:
                        SymbolLink = parameterList[i++];
                        SymbolOffset = (int)parameterList[i++].parse2IntVal();
                        break;
                    case A2LC_ModelLink:
                        ModelLink = parameterList[i++];
                        break;
                    case A2LC_CalAccess:
                        CalibAccess = bravelia.ASAP2.Helpers.Extensions.parseEnum<CALIBRATION_ACCESS>(parameterList[i++], parser, this);
                        break;
                    case A2LC_ADDRESS_TYPE:
                        AddrType = bravelia.ASAP2.Helpers.Extensions.parseEnum<ADDR_TYPE>(parameterList[i++], parser, this);
                        break;
                }
            }
            return true;
        }

        public override int getMemorySize()
        {
            // Convert.ToInt32 throws an OverflowException for a Size above int.MaxValue, such as
            // 0x80000000.
            return Convert.ToInt32(Size);
        }
    }
}
