/*
 * Represents a KWP diagnostic baud rate entry: a baud rate, a diagnostic mode and an optional
 * block of parameter bytes. parseParameterList reads these from A2L tokens, and writeNode writes
 * them back in the same order.
 */
using System.Collections.Generic;
using System.IO;
using System.ComponentModel;
using System.Xml.Serialization;
using bravelia.Helpers;
using bravelia.ASAP2.Helpers;

namespace bravelia.ASAP2.KWP
{
    public sealed class A2LKWP_DIAG_BAUD : A2LKWP_NODE
    {
        #region Ctors
        public A2LKWP_DIAG_BAUD()
        {
            Type = A2LType.DIAG_BAUD;
        }
        #endregion

        #region A2LNODE
        /// <summary>
        /// Writes the baud rate in decimal, the mode in hex and then the BD_PARA byte block. Any
        /// failure is wrapped in a WriterException, and the base class still writes its part in the
        /// finally block.
        /// </summary>
        internal override void writeNode(StreamWriter wr, int major, int minor, HashSet<string> filteredNodes)
        {
            try
            {
                string tab = getContextIndent(this, true);
                wr.WriteLine();
                // <baudrate>
                writeValue(wr, tab, null, Baudrate.ToString());
                // <diagmode>
                writeValue(wr, tab, null, toHex(DiagMode));
                // data block with name BD_PARA
                writeArray(wr, tab, A2LC_BD_PARA, BD_PARA, true);
            }
            catch (System.Exception ex)
            {
                throw new WriterException(this, string.Empty, ex);
            }
            finally
            {
                base.writeNode(wr, major, minor, filteredNodes);
            }
        }
        #endregion

        #region A2LKWP_DIAG_BAUD Ctors
        internal A2LKWP_DIAG_BAUD(int startLine) : base(startLine)
        {
        }
        #endregion

        #region A2LKWP_DIAG_BAUD Properties
		/// <summary>
        /// <p>The baudrate.</p>
		/// <p>v1.31: BCP Table A.13<br/>&nbsp;</p>
		/// </summary>
		[XmlAttribute, Category("Data")]
		public uint Baudrate
		{
			get { return _baudrate; }
			set { _baudrate = value; }
		}
		uint _baudrate;
		
		/// <summary>
        /// <p>The diagnostic mode.</p>
		/// <p>v1.31: BCP Table A.13<br/>&nbsp;</p>
		/// </summary>
		[XmlAttribute, Category("Data"), TypeConverter(typeof(TCHexType))]
		public ushort DiagMode
		{
			get { return _diagMode; }
			set { _diagMode = value; }
		}
		ushort _diagMode;
		
		/// <summary>
        /// <p>Carry information</p>
		/// <p>v1.31: BCP Table A.13<br/>&nbsp;</p>
		/// </summary>
		[Category("Data")]
		public byte[] BD_PARA
		{
			get { return _bdPara; }
			set { _bdPara = value; }
		}
		byte[] _bdPara;
		#endregion
		
		#region A2LNODE
		/// <summary>
		/// Takes the baud rate and mode from the first two tokens. After them, tokens are ignored
		/// until the A2LC_BD_PARA marker, and each later token other than the marker becomes one
		/// byte. With no such bytes, BD_PARA is left unassigned. Always reports success.
		/// </summary>
		internal override bool parseParameterList(A2LParser parser, ref List<string> parameterList, int startIndex)
		{
			int i = startIndex;
			// With fewer than two tokens from startIndex, the list indexer throws.
			Baudrate = (uint)parameterList[i++].parse2IntVal();
			DiagMode = (ushort)parameterList[i++].parse2IntVal();
            var bddata = new List<byte>();
            List<byte> data = null;
			while (i < parameterList.Count)
			{
				string p = parameterList[i++];
				if (p == A2LC_BD_PARA)
                    data = bddata;
                else if (data != null)
                    data.Add((byte)p.parse2IntVal());
			}
            if (bddata.Count > 0)
                BD_PARA = bddata.ToArray();
            return true;
		}
		#endregion
	}
}
