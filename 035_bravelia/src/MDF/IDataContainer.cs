/*
 * Reads raw bytes starting at an offset into the caller's buffer. Implementers must also be
 * disposable.
 */
using System;

namespace bravelia.MDF
{
	public interface IDataContainer : IDisposable
	{
		void readData(long offset, byte[] buffer);
	}
}
