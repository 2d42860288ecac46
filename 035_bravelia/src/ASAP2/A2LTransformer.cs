/*
 * Models a transformer entry: seven values are read from a parser's parameter list in a fixed
 * order and written back in the same order. The inverse transformer is stored as a name and
 * resolved on demand to the matching transformer in the enclosing project's dictionary. That
 * resolved node is cached until the name changes, and it is what getRefNodes reports as this
 * node's only possible reference.
 */
using bravelia.Helpers;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.IO;
using System.Xml.Serialization;

namespace bravelia.ASAP2 {
	[TypeConverter(typeof(ExpandableObjectConverter))]
	public sealed class A2LTRANSFORMER : A2LNAMEDNODE
	{
		// Properties
		[XmlAttribute]
		[Category("Data")]
		public string Version { get; set; }
		[XmlAttribute]
		[Category("Data")]
		public string Executable32 { get; set; }
		[XmlAttribute]
		[Category("Data")]
		public string Executable64 { get; set; }
		[XmlAttribute]
		[Category("Data")]
		[DefaultValue(typeof(uint), "0")]
		public uint Timeout { get; set; } = 0;
		[XmlAttribute]
		[Category("Data")]
		public TriggerType Trigger { get; set; }
		[XmlAttribute]
		[Category("Data")]
		[TypeConverter(typeof(bravelia.ASAP2.Helpers.TCTransformerRef))]
		public string InverseTransformer
        {
			get => mInverseTransformer;
            set
            {
				mInverseTransformer = value;
				// Clears the cached reference so the next read of RefInverseTransormer looks the
				// new name up again.
				mRefInverseTransformer = null;
            }
        }
		[Category("Data")]
		[ReadOnly(true)]
		[XmlIgnore]
		public A2LTRANSFORMER RefInverseTransormer
		{
			get
			{
				// The keyword NO_INVERSE_TRANSFORMER is treated like an empty name, meaning no
				// inverse exists.
				if (string.IsNullOrEmpty(InverseTransformer) || InverseTransformer == "NO_INVERSE_TRANSFORMER")
					return null;

				if (mRefInverseTransformer == null)
					getParent<A2LPROJECT>().TransformerDict.TryGetValue(InverseTransformer, out mRefInverseTransformer);

				return mRefInverseTransformer;
			}
		}

		// Constructors
		public A2LTRANSFORMER() : base() => Type = A2LType.TRANSFORMER;
		internal A2LTRANSFORMER(int startLine) : base(startLine) { }

		// Methods
		internal override void writeNode(StreamWriter wr, int major, int minor, HashSet<string> filteredNodes)
		{
			try
			{
				var ga = getContextIndent(this, true);
				wr.WriteLine();
				write(wr, ga, true, null, Version);
				write(wr, ga, true, null, Executable32);
				write(wr, ga, true, null, Executable64);
				write(wr, ga, false, null, Timeout.ToString());
				write(wr, ga, false, null, Trigger.ToString());
				// An empty name is written as NO_INVERSE_TRANSFORMER, so the output always carries
				// a value in this position.
				write(wr, ga, false, null, string.IsNullOrEmpty(InverseTransformer) ? "NO_INVERSE_TRANSFORMER" : InverseTransformer);
			}
			catch (Exception ex)
			{
				throw new WriterException(this, string.Empty, ex);
			}
			finally
			{
				// Runs in finally, so the base class still writes its part even when a value above
				// fails to write.
				base.writeNode(wr, major, minor, filteredNodes);
			}
		}
		internal override bool parseParameterList(A2LParser parser, ref List<string> parameterList, int startIndex)
		{
			int argIdx = startIndex;
			// The order here must match the write order in writeNode: name, version, both
			// executables, timeout, trigger, inverse name.
			Name = parameterList[argIdx++];
			Version = parameterList[argIdx++];
			Executable32 = parameterList[argIdx++];
			Executable64 = parameterList[argIdx++];
			Timeout = (uint)parameterList[argIdx++].parse2IntVal();
			Trigger = bravelia.ASAP2.Helpers.Extensions.parseEnum<TriggerType>(parameterList[argIdx++], parser, this, false);
			InverseTransformer = parameterList[argIdx++];
			return true;
		}
		public override IEnumerable<A2LNODE> getRefNodes()
		{
			var refs = new List<A2LNODE>();
			var ba = RefInverseTransormer;
			if(ba!= null)
				refs.Add(ba);
			return refs;
		}

		// Private fields
		private string mInverseTransformer;
		private A2LTRANSFORMER mRefInverseTransformer;
	}
}
