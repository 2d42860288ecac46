using System.ComponentModel;
using System.IO;

namespace bravelia.MDF
{
	/// <summary>
	/// ExpandableObjectConverter lets a Windows Forms PropertyGrid expand a block to show its
	/// properties.
	/// </summary>
	[TypeConverter(typeof(ExpandableObjectConverter))]
	public interface IMDFBlock
	{
		/// <summary>
		/// writeBlock returns the bytes it wrote. isLast defaults to true.
		/// </summary>
		long BlockSize { get; }
		object Tag { get; set; }
		IMDFBlock Parent { get; }
		string Name { get; }

		/// <summary>
		/// Writes block to stream and returns number of written bytes
		/// </summary>
		long writeBlock(BinaryWriter bw, bool isLast = true);
	}
}
