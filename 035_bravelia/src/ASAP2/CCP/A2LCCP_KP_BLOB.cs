/*
 * Represents a CCP KP_BLOB entry: the DP_BLOB fields plus an optional set of raster numbers.
 * Parsing first lets the base class read its parameters, then scans the later tokens for RASTER
 * keywords. Writing emits address extension, address and size, then one RASTER pair for each
 * stored raster, which is the same shape the parser reads.
 */
using bravelia.Helpers;
using System.ComponentModel;
using System;
using System.Collections.Generic;
using System.Text;
using System.IO;

namespace bravelia.ASAP2.CCP
{
    /// <summary>
    /// Contains a CCP KP_BLOB definition.
    /// </summary>
    public sealed class A2LCCP_KP_BLOB : A2LCCP_DP_BLOB
    {
        /// <summary>
        /// Stays null until a parse finds at least one RASTER pair or a caller assigns it;
        /// writeNode then adds no RASTER pairs.
        /// </summary>
        ushort[] _rasters;

        public A2LCCP_KP_BLOB()
        {
            Type = A2LType.KP_BLOB;
        }

        public A2LCCP_KP_BLOB(A2LCCP_KP_BLOB node, A2LNODE parent) : base((A2LCCP_DP_BLOB)node, parent)
        {
            if (node.Rasters != null)
            {
                // Cloned so the copy and the source node do not share one array.
                Rasters = (ushort[])node.Rasters.Clone();
            }
        }

        /// <summary>
        /// Writes the node details.
        /// </summary>
        internal override void writeNode(StreamWriter wr, int major, int minor,
            HashSet<string> filteredNodes)
        {
            try
            {
                var builder = new StringBuilder();
                builder.Append(string.Format(" {0} {1} {2}", toHex(AddressExt), toHex(Address), Size));
                if (Rasters != null && Rasters.Length > 0)
                {
                    foreach (var item in Rasters)
                    {
                        builder.Append(" RASTER " + toDec(item));
                    }
                }
                builder.Append(' ');
                wr.Write(builder.ToString());
            }
            catch (Exception ex)
            {
                throw new WriterException(this, string.Empty, ex);
            }
            finally
            {
                // endWrite runs in finally, so it is called even when the write fails and the
                // error is rethrown as a WriterException.
                endWrite(wr);
            }
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="A2LCCP_KP_BLOB"/> class.
        /// </summary>
        internal A2LCCP_KP_BLOB(A2LNODE parent, int startLine, int endLine, A2LType subType) : 
            base(parent, startLine, endLine, subType)
        {
        }

        [Category("Data")]
        public ushort[] Rasters
        {
            get { return _rasters; }
            set { _rasters = value; }
        }
        
        /// <summary>
        /// Parses the specified parser.
        /// </summary>
        internal override bool parseParameterList(A2LParser parser, ref List<string> parameterList, int startIndex)
        {
            base.parseParameterList(parser, ref parameterList, startIndex);
            // Skips the three tokens after startIndex, which match the three values writeNode puts
            // before the RASTER pairs.
            int i = startIndex + 3;
            // The set drops repeats: the tokens RASTER 1 RASTER 1 RASTER 2 give two rasters, 1 and
            // 2.
            var set = new HashSet<ushort>();
            // Stopping one token short of the end means a RASTER keyword is never read without a
            // value after it; any other token is skipped one at a time.
            while (i < parameterList.Count - 1)
            {
                if (parameterList[i++] == A2LC_RASTER)
                {
                    set.Add((ushort)parameterList[i++].parse2IntVal());
                }
            }
            if (set.Count > 0)
            {
                Rasters = new ushort[set.Count];
                set.CopyTo(Rasters);
            }
            return true;
        }
    }
}
