/*
 * Represents a KWP K-line entry holding a stimulation mode and the ECU and tester addresses. These
 * are parsed from three A2L tokens and written back in the same order.
 */
using System.Collections.Generic;
using System.IO;
using System.ComponentModel;
using System.Xml.Serialization;
using bravelia.Helpers;
using bravelia.ASAP2.Helpers;

namespace bravelia.ASAP2.KWP
{
    public sealed class A2LKWP_K_LINE : A2LKWP_NODE
    {
        #region Ctors
        public A2LKWP_K_LINE()
        {
            Type = A2LType.K_LINE;
        }
		#endregion

        #region A2LNODE
        /// <summary>
        /// Writes the addresses in hex. Failures are wrapped in a WriterException, and the base
        /// part is written in the finally block regardless.
        /// </summary>
        internal override void writeNode(StreamWriter wr, int major, int minor, HashSet<string> filteredNodes)
        {
            try
            {
                string tab = getContextIndent(this, true);
                wr.WriteLine();
                // <stimulation mode>
                writeValue(wr, tab, null, StimulationMode.ToString().Substring(1));
                // <ECU address>
                writeValue(wr, tab, null, toHex(ECUAddress));
                // <tester address>
                writeValue(wr, tab, null, toHex(TesterAddress));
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

        #region A2LKWP_K_LINE Ctors
        internal A2LKWP_K_LINE(int startLine) : base(startLine)
        {
        }
        #endregion

        #region A2LKWP_K_LINE Properties
		/// <summary>
        /// <p>The stimulation mode.</p>
		/// <p>v1.31: BCP Table A.13<br/>&nbsp;</p>
		/// </summary>
		[XmlAttribute, DefaultValue(KWP_STIMULATION_MODE._WuP), Category("Data")]
		public KWP_STIMULATION_MODE StimulationMode
		{
			get { return _stimulationMode; }
			set { _stimulationMode = value; }
		}
		KWP_STIMULATION_MODE _stimulationMode;
		
		/// <summary>
        /// <p>Carries the ECU address.</p>
		/// <p>v1.31: BCP Table A.13<br/>&nbsp;</p>
		/// </summary>
		[XmlAttribute, TypeConverter(typeof(TCHexType)), Category("Data")]
		public ushort ECUAddress
		{
			get { return _ecuAddress; }
			set { _ecuAddress = value; }
		}
        ushort _ecuAddress;
		
		/// <summary>
        /// <p>Carries the tester address.</p>
		/// <p>v1.31: BCP Table A.13<br/>&nbsp;</p>
		/// </summary>
		[XmlAttribute, TypeConverter(typeof(TCHexType)), Category("Data")]
		public ushort TesterAddress
		{
			get { return _testerAddress; }
			set { _testerAddress = value; }
		}
		ushort _testerAddress;
		#endregion
		
		#region A2LNODE
		/// <summary>
		/// Reads exactly three tokens from startIndex and ignores any after them; with fewer, the
		/// list indexer throws. Always reports success.
		/// </summary>
		internal override bool parseParameterList(A2LParser parser, ref List<string> parameterList, int startIndex)
		{
			int i = startIndex;
			// Prepends the underscore carried by the enum member names, so the token WuP parses as
			// _WuP.
			StimulationMode = ("_" + parameterList[i++]).parseEnum<KWP_STIMULATION_MODE>(parser, this, false);
			ECUAddress = (ushort)parameterList[i++].parse2IntVal();
			TesterAddress = (ushort)parameterList[i++].parse2IntVal();
            return true;
		}
		#endregion
    }
}
