/*
 * Holds the page-switch settings of a KWP node: a mode plus three optional byte sequences, each
 * introduced by its own keyword. parseParameterList reads the mode at startIndex, then gathers the
 * following numbers into whichever sequence the most recent keyword named. writeNode writes the
 * mode and the three sequences, then defers to the base class writer.
 */
namespace bravelia.ASAP2.KWP
{
	using System;

	using System.Collections.Generic;
	using System.IO;
	using System.ComponentModel;
	using System.Xml.Serialization;
	using bravelia.Helpers;
	using bravelia.ASAP2.Helpers;

	public sealed class A2LKWP_PAGE_SWITCH : A2LKWP_NODE
	{
		#region プロパティ

        #region Mode

        private KWP_PAGE_SWITCH_MODE mode;
		[Category("Data"),
		XmlAttribute()]
		public KWP_PAGE_SWITCH_MODE Mode
		{
			get { return this.mode; }
			set { this.mode = value; }
		}
        #endregion

        #region ESCAPE_CODE_PARA_SET

        /// <summary>
        /// The three arrays stay null until parsing finds at least one value for them or they are
        /// assigned.
        /// </summary>
        private byte[] escape_code_para_set;
		[Category("Data"),
		XmlAttribute()]
		public byte[] ESCAPE_CODE_PARA_SET
		{
			get { return this.escape_code_para_set; }
			set { this.escape_code_para_set = value; }
		}
        #endregion

        #region ESCAPE_CODE_PARA_GET

        private byte[] escape_code_para_get;
		[Category("Data")]
		public byte[] ESCAPE_CODE_PARA_GET
		{
			get { return this.escape_code_para_get; }
			set { this.escape_code_para_get = value; }
		}
        #endregion

        #region PAGE_CODE

        private byte[] page_code;
		[Category("Data")]
		public byte[] PAGE_CODE
		{
			get { return this.page_code; }
			set { this.page_code = value; }
		}
        #endregion

        #endregion

        #region コンストラクタ
		/// <summary>
		/// Only this constructor sets Type to A2LType.PAGE_SWITCH.
		/// </summary>
		public A2LKWP_PAGE_SWITCH()
			: base()
		{
			this.Type = A2LType.PAGE_SWITCH;
		}
        internal A2LKWP_PAGE_SWITCH(int startLine)
            : base(startLine)
        { }
        #endregion

        #region

        internal override void writeNode(StreamWriter wr, int major, int minor, HashSet<string> filteredNodes)
		{
			try
			{
				System.String prefix = getContextIndent(this, true);
				wr.WriteLine();

                // The mode is written as its enum name, followed by PAGE_CODE, then the SET and
                // GET sequences; parsing accepts these sections in any order.
                writeValue(wr, prefix, null, this.mode.ToString());
                writeArray(wr, prefix, A2LC_PAGE_CODE, this.page_code, true);
                writeArray(wr, prefix, A2LC_ESCAPE_CODE_PARA_SET, this.escape_code_para_set, true);
                writeArray(wr, prefix, A2LC_ESCAPE_CODE_PARA_GET, this.escape_code_para_get, true);
			}
			catch (Exception e)
			{
				// Any failure is rethrown as a WriterException carrying this node.
				throw new WriterException(this, System.String.Empty, e);
			}
			finally
			{
				// The base writer runs whether or not the values above were written.
				base.writeNode(wr, major, minor, filteredNodes);
			}
			return ;
		}

        internal override bool parseParameterList(A2LParser parser, ref List<System.String> parameterList, int startIndex)
        {
            int pos = startIndex;
            this.Mode = parameterList[pos++].parseEnum<KWP_PAGE_SWITCH_MODE>(parser, this);

            var escape_code_para_get = new List<byte>();
            var escape_code_para_set = new List<byte>();
            var page_code = new List<byte>();
            // target stays null until the first keyword, so numbers that come before any keyword
            // are dropped.
            List<byte> target = null;
            while (pos < parameterList.Count)
            {
                String value;
                // Keyword tokens only switch the target and continue, so they are never added as
                // bytes. For "PAGE_CODE 1 2 ESCAPE_CODE_PARA_GET 5 PAGE_CODE 3", page_code
                // collects 1, 2, 3 and the GET list collects 5.
                switch (value = parameterList[pos++])
                {
                    case A2LC_ESCAPE_CODE_PARA_GET:
                        target = escape_code_para_get;
                        continue;
                    case A2LC_ESCAPE_CODE_PARA_SET:
                        target = escape_code_para_set;
                        continue;
                    case A2LC_PAGE_CODE:
                        target = page_code;
                        continue;
                }
                if (target != null)
                    target.Add((byte)value.parse2IntVal());
            }
            // Only non-empty lists are assigned, so a keyword with no numbers after it leaves that
            // property as it was, which is null on a new node.
            if (escape_code_para_get.Count > 0)
                this.ESCAPE_CODE_PARA_GET = escape_code_para_get.ToArray();
            if (escape_code_para_set.Count > 0)
                this.ESCAPE_CODE_PARA_SET = escape_code_para_set.ToArray();
            if (page_code.Count > 0)
                this.PAGE_CODE = page_code.ToArray();
            return true;
        }
        #endregion
    }
}
