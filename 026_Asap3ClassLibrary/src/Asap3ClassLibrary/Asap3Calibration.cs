/*
 * Holds the working state of one calibration: start addresses for the e4 and RAM areas, descriptor
 * rows and objects, data buffers, paging settings for downloads, and access flags. The constructor
 * resets everything to a disabled, empty default.
 */
using System;
using System.Collections.Generic;
using System.Data;
using GallaNor;

namespace Asap3ClassLibrary
{
	public class Asap3Calibration
	{
		public AddressS e4startAddress;

		public AddressS ramstartAddress;

		public bool Enabled;

		public List<DataRow> AsapDescriptors;

		public DataRow CalibrationMemoryMapRow;

		public int CalibrationSize;

		public int DescriptorSize;

		public bool Authorized;

		public byte[] e4Data;

		public byte[] ramData;

		public bool PausaFlag;

		public long DD_ByteUpdateDelay;

		public int DD_PageSize;

		public int MaxDownloadBuffer;

		public bool ReadOnlyFlag;

		public int[] indiceOggettoLim;

		public double[] limitiCalcolati;

		public OggettoDescrittoreClassFromDatabase[] OGGETTI_ARRAY;

		public Asap3Calibration()
		{
			Enabled = false;
			AsapDescriptors = new List<DataRow>();
			e4startAddress = new AddressS();
			ramstartAddress = new AddressS();
			CalibrationSize = 0;
			DescriptorSize = 0;
			Authorized = false;
			// Array.Resize on a null reference allocates a new array, so both buffers start as
			// empty arrays rather than null.
			Array.Resize(ref e4Data, 0);
			Array.Resize(ref ramData, 0);
			PausaFlag = false;
			DD_ByteUpdateDelay = 0L;
			DD_PageSize = 1;
			MaxDownloadBuffer = 0;
			ReadOnlyFlag = false;
			// Both limit arrays get 30 slots here, before any descriptors are added.
			Array.Resize(ref indiceOggettoLim, 30);
			Array.Resize(ref limitiCalcolati, 30);
		}
	}
}
