/*
 * Wraps one descriptor object as a calibration item that exposes its address, size, sign, float
 * and unit details, and works out its value range and smallest step once at construction.
 * Addresses are resolved against the e4 start address the caller supplies, unless the descriptor
 * carries its own ELF address.
 */
using GallaNor;

namespace Asap3ClassLibrary
{
	public class Asap3CalibrationItem
	{
		private readonly ulong e4startAddress;

		private readonly OggettoDescrittoreClassFromDatabase descriptorItem;

		private readonly float minimumValue;

		private readonly float maximumValue;

		private readonly float minimumIncrement;

		private readonly int calibrationTypeIndex;

		public OggettoDescrittoreClassFromDatabase DescriptorItem => descriptorItem;

		public int CalibrationTypeIndex => calibrationTypeIndex;

		public string AsapName => descriptorItem.ASAPName;

		public bool ASAP3UsesELFAddress => descriptorItem.ASAP3UsesELFAddress;

		public ulong FullAddress
		{
			get
			{
				// With an e4 start of 0x1000 and a byte_inizio of 0x20, the item sits at 0x1020.
				// When ASAP3UsesELFAddress is set, the descriptor's Address is returned unchanged.
				return ((!descriptorItem.ASAP3UsesELFAddress) ? (e4startAddress + (ulong)descriptorItem.byte_inizio.QByte) : descriptorItem.Address);
			}
		}

		public ulong RelativeAddress => (ulong)descriptorItem.byte_inizio.QByte;

		public int Size => descriptorItem.lunghezza_in_bytes.QByte;

		public int NByteSingleValue => descriptorItem.BytesSingolaVar;

		public bool IsSigned => descriptorItem.Signed;

		public bool IsFloat => descriptorItem.FloatValue;

		public float MinimunValue => minimumValue;

		public float MaximunValue => maximumValue;

		public float MinimumIncrement => minimumIncrement;

		public string Unit => descriptorItem.riga[2].Unita;

		public string Format => descriptorItem.riga[2].Format;

		public Asap3CalibrationItem(int _calibrationTypeIndex, ulong _e4startAddress, OggettoDescrittoreClassFromDatabase _descriptorItem)
		{
			calibrationTypeIndex = _calibrationTypeIndex;
			e4startAddress = _e4startAddress;
			descriptorItem = _descriptorItem;
			double minimum = 0.0;
			double maximum = 0.0;
			// Limits come from row 2 of the descriptor, the same row that supplies Unit and
			// Format, and are narrowed from double to float.
			descriptorItem.riga[2].RigaMinMaxIngCalcolato(descriptorItem.BytesSingolaVar, descriptorItem.lunghezza_in_bytes, descriptorItem.Signed, descriptorItem.FloatValue, ref minimum, ref maximum);
			minimumValue = (float)minimum;
			maximumValue = (float)maximum;
			double scaledZero = descriptorItem.riga[2].Scaling.BintoingDouble_X(0uL, descriptorItem.BytesSingolaVar, descriptorItem.Signed);
			double scaledOne = descriptorItem.riga[2].Scaling.BintoingDouble_X(1uL, descriptorItem.BytesSingolaVar, descriptorItem.Signed);
			// The step is the scaled value of raw 1 minus that of raw 0. If raw 0 scales to 10 and
			// raw 1 to 10.5, the step is 0.5.
			minimumIncrement = (float)(scaledOne - scaledZero);
		}

		public void GetDimensions(ref int xDim, ref int yDim)
		{
			// Type 1 is treated as a single value, and every other type takes its sizes from the
			// two breakpoint counts.
			switch (descriptorItem.tipo)
			{
			case 1:
				xDim = 1;
				yDim = 1;
				break;
			default:
				xDim = descriptorItem.Bp1Count;
				yDim = descriptorItem.Bp2Count;
				break;
			}
		}
	}
}
