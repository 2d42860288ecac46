/*
 * Keeps a set of series records keyed by generated GUID strings and exposes each record's fields
 * through per-key getters and setters. Records come in through the long Add, which builds a new
 * SimpleSeriesDataClass and returns the key it made, or through the two-argument Add, which stores
 * the given object under a key the caller supplies. Callers keep the key and pass it to every
 * accessor. Each accessor indexes the private dictionary directly, so a key that was removed or
 * never added throws. The dictionary constructor and GetACopyOfPrivateDictionary both rebuild
 * every record, so neither side ends up holding the other's record objects.
 */
using System;
using System.Collections.Generic;
using System.Linq;

using System.Drawing;
using System.Windows.Forms;

using ElneTix;

namespace ZentaRio {
    public class SeriesDataClass {
        /// <summary>
        /// Key string to record; the per-field accessors below read and write these stored objects
        /// in place.
        /// </summary>
        private Dictionary<string, SimpleSeriesDataClass> SeriesDataList;

        /// <summary>
        /// Starts with an empty collection; records are added later through Add.
        /// </summary>
        public SeriesDataClass() {
            SeriesDataList = new Dictionary<string, SimpleSeriesDataClass>();
            SeriesDataList = new Dictionary<string, SimpleSeriesDataClass>();
        }


        /// <summary>
        /// Fills the collection with rebuilt copies of each entry of InSeriesDataList under the
        /// same keys, so later edits to the caller's records do not reach this instance. A null
        /// argument makes the foreach in the copy method throw.
        /// </summary>
        public SeriesDataClass(Dictionary<string, SimpleSeriesDataClass> InSeriesDataList) {
            SeriesDataList = new Dictionary<string, SimpleSeriesDataClass>();
            SeriesDataList = CopyTheDictionaryInAProperWayBecauseOtherwiseItIsNot(InSeriesDataList);
        }

        /// <summary>
        /// Every parameter is handed unchanged to the SimpleSeriesDataClass constructor in the same
        /// order. The caller gets back the new key and needs it for every later Get/Set call on
        /// this record.
        /// </summary>
        public string Add(int OriginalPartIndex, CommonEnums.SIDE Side, int Segment, string ChannelName, string ChannelDisplayName, string DeviceName, string IDSymbol, string Unit, string Format, int EFIID, int Size, double G1, double O1, double G2, double O2, double G3, double O3, bool Signed, bool IsFloat, double Minimum, double Maximum, double MinimumValue, double MaximumValue, bool VariableSamplingRate, double AverageSamplingRate, double MinimumSamplingRate, double MaximumSamplingRate, double xValues_First, double xValues_Last, int xValues_Count, int LinePenWidth, int LineType, bool Managed, bool SeriesVisible, bool AxisVisible, Color SeriesColor, string formula, double CurrentValues1, int CurrentValues1XIndex, double CurrentValues2, int CurrentValues2XIndex, double MinimumBetweenCursors, int MinimumBetweenCursorsIndex, double MaximumBetweenCursors, int MaximumBetweenCursorsIndex, double AverageBetweenCursors, double DifferenceBetweenCursors) {

            SimpleSeriesDataClass ssdc = new SimpleSeriesDataClass(OriginalPartIndex, Side, Segment, ChannelName, ChannelDisplayName, DeviceName, IDSymbol,
                                Unit, Format, EFIID, Size, G1, O1, G2, O2, G3, O3, Signed, IsFloat, Minimum, Maximum, MinimumValue,
                                MaximumValue, VariableSamplingRate, AverageSamplingRate, MinimumSamplingRate, MaximumSamplingRate, xValues_First,
                                xValues_Last, xValues_Count, LinePenWidth, LineType, Managed, SeriesVisible, AxisVisible, SeriesColor, formula,
                                CurrentValues1, CurrentValues1XIndex, CurrentValues2, CurrentValues2XIndex, MinimumBetweenCursors,
                                MinimumBetweenCursorsIndex, MaximumBetweenCursors, MaximumBetweenCursorsIndex,
                                AverageBetweenCursors, DifferenceBetweenCursors);
            
            // Guid.ToString() yields the hyphenated form of 32 hex digits, 36 characters in all.
            string GUIDs = Guid.NewGuid().ToString();

            // Dictionary.Add throws ArgumentException if the key is already present, so a key is
            // never silently overwritten here.
            SeriesDataList.Add(GUIDs, ssdc);

            return GUIDs;
        }

        /// <summary>
        /// Counts the stored records, whatever their visibility or managed state.
        /// </summary>
        public Int32 Count() {
            return SeriesDataList.Count;
        }

        /// <summary>
        /// Stores ssdc_in itself, not a copy, so the caller's object and this collection share
        /// state. A key that is already present throws ArgumentException, and a null key throws
        /// ArgumentNullException.
        /// </summary>
        public void Add(SimpleSeriesDataClass ssdc_in, string GUIDs) {
            SeriesDataList.Add(GUIDs, ssdc_in);
        }

        /// <summary>
        /// Returns the stored object itself, so changes made through it show up in later Get calls.
        /// A missing key gives null instead of the exception the per-field accessors throw.
        /// </summary>
        public SimpleSeriesDataClass GetItem(string GUIDs) {
            if (SeriesDataList.TryGetValue(GUIDs, out SimpleSeriesDataClass ssdc)) {
                return ssdc;
            } else {
                return null;
            }
        }

        /// <summary>
        /// Returns a new dictionary with new record objects under the same keys. Setting fields on
        /// the result leaves this collection untouched, and keys added to or removed from it do not
        /// affect this instance.
        /// </summary>
        public Dictionary<string, SimpleSeriesDataClass> GetACopyOfPrivateDictionary() {
            return CopyTheDictionaryInAProperWayBecauseOtherwiseItIsNot(SeriesDataList);
        }

        /// <summary>
        /// Builds one new record per entry by reading each field of the source and passing it back
        /// through the constructor. Only values in that argument list carry over.
        /// temporarySeriesIndex is not passed, so each copy holds whatever the constructor gives it
        /// rather than the source's value.
        /// </summary>
        private Dictionary<string, SimpleSeriesDataClass> CopyTheDictionaryInAProperWayBecauseOtherwiseItIsNot(Dictionary<string, SimpleSeriesDataClass> dict_in) {
            Dictionary<string, SimpleSeriesDataClass> copy = new Dictionary<string, SimpleSeriesDataClass>();

            foreach (var element in dict_in) {
                // The argument order must match the constructor exactly: ZeroBasedSegment fills
                // the Segment slot, ChannelFactoryName the channel name, and
                // SamplingRateIsVariable the variable-rate flag.
                SimpleSeriesDataClass ssdc = new SimpleSeriesDataClass(element.Value.OriginalPartIndex, element.Value.Side, element.Value.ZeroBasedSegment, element.Value.ChannelFactoryName,
                                element.Value.ChannelDisplayName, element.Value.DeviceName, element.Value.IDSymbol,
                                element.Value.Unit, element.Value.Format, element.Value.EFIID, element.Value.Size, element.Value.Gain1, element.Value.Offset1, element.Value.Gain2, element.Value.Offset2, element.Value.Gain3, element.Value.Offset3, element.Value.Signed, element.Value.IsFloat, element.Value.Minimum, element.Value.Maximum, element.Value.MinimumValue,
                                element.Value.MaximumValue, element.Value.SamplingRateIsVariable, element.Value.AverageSamplingRate, element.Value.MinimumSamplingRate, element.Value.MaximumSamplingRate, element.Value.xValues_First,
                                element.Value.xValues_Last, element.Value.xValues_Count, element.Value.LinePenWidth, element.Value.LineType, element.Value.Managed, element.Value.SeriesVisible, element.Value.AxisVisible, element.Value.SeriesColor, element.Value.formula,
                                element.Value.CurrentValues1, element.Value.CurrentValues1XIndex, element.Value.CurrentValues2, element.Value.CurrentValues2XIndex, element.Value.MinimumBetweenCursors,
                                element.Value.MinimumBetweenCursorsIndex, element.Value.MaximumBetweenCursors, element.Value.MaximumBetweenCursorsIndex,
                                element.Value.AverageBetweenCursors, element.Value.DifferenceBetweenCursors);

                // Keys are kept as they are, so a key valid for the source also resolves in the
                // copy.
                copy.Add(element.Key, ssdc);
            }

            return copy;
        }


        /// <summary>
        /// A key that is not present is ignored, because Dictionary.Remove simply returns false.
        /// </summary>
        public void Remove(string GUIDs) {
            SeriesDataList.Remove(GUIDs);
        }

        /// <summary>
        /// Drops every record; keys handed out earlier then throw in the indexer-based accessors.
        /// </summary>
        public void Clear() {
            SeriesDataList.Clear();
        }

        /// <summary>
        /// Sets temporarySeriesIndex to -1 on every stored record, discarding all values written
        /// earlier through SetTemporarySeriesIndex.
        /// </summary>
        public void ResetTemporarySeriesIndexes() {
            foreach (var ssdc in SeriesDataList) {
                ssdc.Value.temporarySeriesIndex = -1;
            }
        }


        /// <summary>
        /// Lets callers check a key before using the accessors below, which throw
        /// KeyNotFoundException for unknown keys.
        /// </summary>
        public bool KeyExists(string GUIDs) {

            return (SeriesDataList.Keys.Contains(GUIDs));
        }




        /// <summary>
        /// From here on each accessor uses the dictionary indexer: an unknown key throws
        /// KeyNotFoundException and a null key throws ArgumentNullException. Setters change the
        /// shared stored record, so a reference returned by GetItem sees the new value at once.
        /// </summary>
        public String GetChannelFactoryName(String GUIDs) {
            return SeriesDataList[GUIDs].ChannelFactoryName;
        }

        /// <summary>
        /// Writes to ChannelFactoryName, the same field the constructor fills from its ChannelName
        /// argument.
        /// </summary>
        public void SetChannelFactoryName(String GUIDs, String ChannelName) {
            SeriesDataList[GUIDs].ChannelFactoryName = ChannelName;
        }

        public String GetChannelDisplayName(String GUIDs) {
            return SeriesDataList[GUIDs].ChannelDisplayName;
        }

        public void SetChannelDisplayName(String GUIDs, String ChannelDisplayName) {
            SeriesDataList[GUIDs].ChannelDisplayName = ChannelDisplayName;
        }

        public String GetDeviceName(String GUIDs) {
            return SeriesDataList[GUIDs].DeviceName;
        }

        public void SetDeviceName(String GUIDs, String DeviceName) {
            SeriesDataList[GUIDs].DeviceName = DeviceName;
        }

        public String GetIDSymbol(String GUIDs) {
            return SeriesDataList[GUIDs].IDSymbol;
        }

        public void SetIDSymbol(String GUIDs, String IDSymbol) {
            SeriesDataList[GUIDs].IDSymbol = IDSymbol;
        }

        /// <summary>
        /// Returns the stored text unchanged; nothing in this class evaluates it.
        /// </summary>
        public String GetFormula(String GUIDs) {
            return SeriesDataList[GUIDs].formula;
        }

        public void SetFormula(String GUIDs, String formula) {
            SeriesDataList[GUIDs].formula = formula;
        }

        public String GetUnit(String GUIDs) {
            return SeriesDataList[GUIDs].Unit;
        }

        public void SetUnit(String GUIDs, String Unit) {
            SeriesDataList[GUIDs].Unit = Unit;
        }

        /// <summary>
        /// Normalizes the stored format on read. Null or "" gives "0.###", a value beginning with
        /// "B" or "T" gives "0", and anything else is returned as stored. For example, "B8" returns
        /// "0", "" returns "0.###", and "0.00" returns "0.00".
        /// </summary>
        public String GetFormat(String GUIDs) {
            if (SeriesDataList[GUIDs].Format == null) {
            	return "0.###";
            } else {
                if (SeriesDataList[GUIDs].Format != "") {
                    // StartsWith is case-sensitive here, so a lowercase "b" or "t" prefix falls
                    // through and is returned as stored.
                    if (SeriesDataList[GUIDs].Format.StartsWith("B") || SeriesDataList[GUIDs].Format.StartsWith("T")) {
                        return "0";
                    } else {
                        return SeriesDataList[GUIDs].Format;
                    }
                } else {
                    return "0.###";
                }
            }
        }
        
        /// <summary>
        /// Stores the raw value with no normalization; GetFormat applies the defaults only when the
        /// value is read back.
        /// </summary>
        public void SetFormat(String GUIDs, String Format) {
            SeriesDataList[GUIDs].Format = Format;
        }

        /// <summary>
        /// Gain1/Offset1 through Gain3/Offset3 are plain stored pairs; no arithmetic is applied to
        /// them in this class.
        /// </summary>
        public Double GetG1(String GUIDs) {
            return SeriesDataList[GUIDs].Gain1;
        }

        public void SetG1(String GUIDs, Double G1) {
            SeriesDataList[GUIDs].Gain1 = G1;
        }

        public Double GetG2(String GUIDs) {
            return SeriesDataList[GUIDs].Gain2;
        }

        public void SetG2(String GUIDs, Double G2) {
            SeriesDataList[GUIDs].Gain2 = G2;
        }

        public Double GetG3(String GUIDs) {
            return SeriesDataList[GUIDs].Gain3;
        }

        public void SetG3(String GUIDs, Double G3) {
            SeriesDataList[GUIDs].Gain3 = G3;
        }

        public Double GetO1(String GUIDs) {
            return SeriesDataList[GUIDs].Offset1;
        }

        public void SetO1(String GUIDs, Double O1) {
            SeriesDataList[GUIDs].Offset1 = O1;
        }

        public Double GetO2(String GUIDs) {
            return SeriesDataList[GUIDs].Offset2;
        }

        public void SetO2(String GUIDs, Double O2) {
            SeriesDataList[GUIDs].Offset2 = O2;
        }

        public Double GetO3(String GUIDs) {
            return SeriesDataList[GUIDs].Offset3;
        }

        public void SetO3(String GUIDs, Double O3) {
            SeriesDataList[GUIDs].Offset3 = O3;
        }

        public Boolean GetSigned(String GUIDs) {
            return SeriesDataList[GUIDs].Signed;
        }

        public void SetSigned(String GUIDs, Boolean Signed) {
            SeriesDataList[GUIDs].Signed = Signed;
        }

        public Int32 GetSize(String GUIDs) {
            return SeriesDataList[GUIDs].Size;
        }

        public void SetSize(String GUIDs, Int32 Size) {
            SeriesDataList[GUIDs].Size = Size;
        }

        /// <summary>
        /// OriginalPartIndex has no setter, so it keeps the value given to the constructor for the
        /// record's whole life.
        /// </summary>
        public Int32 GetOriginalPartIndex(String GUIDs) {
            return SeriesDataList[GUIDs].OriginalPartIndex;
        }

        /// <summary>
        /// Thickness is stored in the record's LinePenWidth field.
        /// </summary>
        public Int32 GetThickness(String GUIDs) {
            return SeriesDataList[GUIDs].LinePenWidth;
        }

        public void SetThickness(String GUIDs, Int32 Thickness) {
            SeriesDataList[GUIDs].LinePenWidth = Thickness;
        }

        public Int32 GetLineType(String GUIDs) {
            return SeriesDataList[GUIDs].LineType;
        }

        public void SetLineType(String GUIDs, Int32 LineType) {
            SeriesDataList[GUIDs].LineType = LineType;
        }

        /// <summary>
        /// Reads ZeroBasedSegment, the field the constructor fills from its Segment argument; the
        /// value is returned with no offset.
        /// </summary>
        public Int32 GetSegment(String GUIDs) {
            return SeriesDataList[GUIDs].ZeroBasedSegment;
        }

        public void SetSegment(String GUIDs, Int32 Segment) {
            SeriesDataList[GUIDs].ZeroBasedSegment = Segment;
        }

        /// <summary>
        /// An empty key returns false without any lookup. A null key is not caught by this check
        /// and still throws in the indexer.
        /// </summary>
        public Boolean GetSeriesVisible(String GUIDs) {
            if (GUIDs == "") {
                return false;
            }
            return SeriesDataList[GUIDs].SeriesVisible;
        }

        /// <summary>
        /// An empty key makes the call a no-op, while any other unknown key still throws.
        /// </summary>
        public void SetSeriesVisible(String GUIDs, Boolean SeriesVisible) {
            if (GUIDs == "") {
                return;
            }
            SeriesDataList[GUIDs].SeriesVisible = SeriesVisible;
        }

        public Boolean GetAxisVisible(String GUIDs) {
            return SeriesDataList[GUIDs].AxisVisible;
        }

        public void SetAxisVisible(String GUIDs, Boolean AxisVisible) {
            SeriesDataList[GUIDs].AxisVisible = AxisVisible;
        }

        public Boolean GetManaged(String GUIDs) {
            return SeriesDataList[GUIDs].Managed;
        }

        public void SetManaged(String GUIDs, Boolean Managed) {
            SeriesDataList[GUIDs].Managed = Managed;
        }

        public Boolean GetIsFloat(String GUIDs) {
            return SeriesDataList[GUIDs].IsFloat;
        }

        public void SetIsFloat(String GUIDs, Boolean IsFloat) {
            SeriesDataList[GUIDs].IsFloat = IsFloat;
        }

        /// <summary>
        /// Side is a CommonEnums.SIDE value, stored and returned as given.
        /// </summary>
        public CommonEnums.SIDE GetSide(String GUIDs) {
            return SeriesDataList[GUIDs].Side;
        }

        public void SetSide(String GUIDs, CommonEnums.SIDE Side) {
            SeriesDataList[GUIDs].Side = Side;
        }

        public Int32 GetEFIID(String GUIDs) {
            return SeriesDataList[GUIDs].EFIID;
        }

        public void SetEFIID(String GUIDs, Int32 EFIID) {
            SeriesDataList[GUIDs].EFIID = EFIID;
        }

        public Double GetAverageSamplingRate(String GUIDs) {
            return SeriesDataList[GUIDs].AverageSamplingRate;
        }

        public void SetAverageSamplingRate(String GUIDs, Double AverageSamplingRate) {
            SeriesDataList[GUIDs].AverageSamplingRate = AverageSamplingRate;
        }

        public Double GetMaximumSamplingRate(String GUIDs) {
            return SeriesDataList[GUIDs].MaximumSamplingRate;
        }

        public void SetMaximumSamplingRate(String GUIDs, Double MaximumSamplingRate) {
            SeriesDataList[GUIDs].MaximumSamplingRate = MaximumSamplingRate;
        }

        public Double GetMinimumSamplingRate(String GUIDs) {
            return SeriesDataList[GUIDs].MinimumSamplingRate;
        }

        public void SetMinimumSamplingRate(String GUIDs, Double MinimumSamplingRate) {
            SeriesDataList[GUIDs].MinimumSamplingRate = MinimumSamplingRate;
        }

        /// <summary>
        /// Maps to SamplingRateIsVariable, the field the constructor fills from its
        /// VariableSamplingRate argument.
        /// </summary>
        public Boolean GetSamplingRateIsVariable(String GUIDs) {
            return SeriesDataList[GUIDs].SamplingRateIsVariable;
        }

        public void SetSamplingRateIsVariable(String GUIDs, Boolean VariableSamplingRate) {
            SeriesDataList[GUIDs].SamplingRateIsVariable = VariableSamplingRate;
        }

        /// <summary>
        /// Only the stored count is read here; no x-value array is consulted.
        /// </summary>
        public Int32 GetXValuesCount(String GUIDs) {
            return SeriesDataList[GUIDs].xValues_Count;
        }

        public void SetXValuesCount(String GUIDs, Int32 XValuesCount) {
            SeriesDataList[GUIDs].xValues_Count = XValuesCount;
        }

        /// <summary>
        /// Minimum/Maximum and MinimumValue/MaximumValue are separate stored fields, and setting
        /// one pair does not change the other.
        /// </summary>
        public Double GetMaximum(String GUIDs) {
            return SeriesDataList[GUIDs].Maximum;
        }

        public void SetMaximum(String GUIDs, Double Maximum) {
            SeriesDataList[GUIDs].Maximum = Maximum;
        }

        public Double GetMinimum(String GUIDs) {
            return SeriesDataList[GUIDs].Minimum;
        }

        public void SetMinimum(String GUIDs, Double Minimum) {
            SeriesDataList[GUIDs].Minimum = Minimum;
        }

        public Double GetMaximumValue(String GUIDs) {
            return SeriesDataList[GUIDs].MaximumValue;
        }

        public void SetMaximumValue(String GUIDs, Double MaximumValue) {
            SeriesDataList[GUIDs].MaximumValue = MaximumValue;
        }

        public Double GetMinimumValue(String GUIDs) {
            return SeriesDataList[GUIDs].MinimumValue;
        }

        public void SetMinimumValue(String GUIDs, Double MinimumValue) {
            SeriesDataList[GUIDs].MinimumValue = MinimumValue;
        }

        public Color GetColor(String GUIDs) {
            return SeriesDataList[GUIDs].SeriesColor;
        }

        public void SetColor(String GUIDs, Color SeriesColor) {
            SeriesDataList[GUIDs].SeriesColor = SeriesColor;
        }

        /// <summary>
        /// The cursor values and their X indexes are only stored here. They are computed elsewhere
        /// and written back through these setters.
        /// </summary>
        public Double GetCurrentValues1(String GUIDs) {
            return SeriesDataList[GUIDs].CurrentValues1;
        }

        public void SetCurrentValues1(String GUIDs, Double CurrentValues1) {
            SeriesDataList[GUIDs].CurrentValues1 = CurrentValues1;
        }

        public Int32 GetCurrentValues1XIndex(String GUIDs) {
            return SeriesDataList[GUIDs].CurrentValues1XIndex;
        }

        public void SetCurrentValues1XIndex(String GUIDs, Int32 CurrentValues1XIndex) {
            SeriesDataList[GUIDs].CurrentValues1XIndex = CurrentValues1XIndex;
        }

        public Double GetCurrentValues2(String GUIDs) {
            return SeriesDataList[GUIDs].CurrentValues2;
        }

        public void SetCurrentValues2(String GUIDs, Double CurrentValues2) {
            SeriesDataList[GUIDs].CurrentValues2 = CurrentValues2;
        }

        public Int32 GetCurrentValues2XIndex(String GUIDs) {
            return SeriesDataList[GUIDs].CurrentValues2XIndex;
        }

        public void SetCurrentValues2XIndex(String GUIDs, Int32 CurrentValues2XIndex) {
            SeriesDataList[GUIDs].CurrentValues2XIndex = CurrentValues2XIndex;
        }

        /// <summary>
        /// Each between-cursors value has its own index setter, so a value and its index are
        /// updated independently and can be read while out of step.
        /// </summary>
        public Double GetMinimumBetweenCursors(String GUIDs) {
            return SeriesDataList[GUIDs].MinimumBetweenCursors;
        }

        public void SetMinimumBetweenCursors(String GUIDs, Double MinimumBetweenCursors) {
            SeriesDataList[GUIDs].MinimumBetweenCursors = MinimumBetweenCursors;
        }

        public Int32 GetMinimumBetweenCursorsIndex(String GUIDs) {
            return SeriesDataList[GUIDs].MinimumBetweenCursorsIndex;
        }

        public void SetMinimumBetweenCursorsIndex(String GUIDs, Int32 MinimumBetweenCursorsIndex) {
            SeriesDataList[GUIDs].MinimumBetweenCursorsIndex = MinimumBetweenCursorsIndex;
        }

        public Double GetMaximumBetweenCursors(String GUIDs) {
            return SeriesDataList[GUIDs].MaximumBetweenCursors;
        }

        public void SetMaximumBetweenCursors(String GUIDs, Double MaximumBetweenCursors) {
            SeriesDataList[GUIDs].MaximumBetweenCursors = MaximumBetweenCursors;
        }

        public Int32 GetMaximumBetweenCursorsIndex(String GUIDs) {
            return SeriesDataList[GUIDs].MaximumBetweenCursorsIndex;
        }

        public void SetMaximumBetweenCursorsIndex(String GUIDs, Int32 MaximumBetweenCursorsIndex) {
            SeriesDataList[GUIDs].MaximumBetweenCursorsIndex = MaximumBetweenCursorsIndex;
        }

        public Double GetAverageBetweenCursors(String GUIDs) {
            return SeriesDataList[GUIDs].AverageBetweenCursors;
        }

        public void SetAverageBetweenCursors(String GUIDs, Double AverageBetweenCursors) {
            SeriesDataList[GUIDs].AverageBetweenCursors = AverageBetweenCursors;
        }

        /// <summary>
        /// Stored as given; nothing here derives it from CurrentValues1 and CurrentValues2.
        /// </summary>
        public Double GetDifferenceBetweenCursors(String GUIDs) {
            return SeriesDataList[GUIDs].DifferenceBetweenCursors;
        }

        public void SetDifferenceBetweenCursors(String GUIDs, Double DifferenceBetweenCursors) {
            SeriesDataList[GUIDs].DifferenceBetweenCursors = DifferenceBetweenCursors;
        }

        /// <summary>
        /// Returns the last value written by SetTemporarySeriesIndex, or -1 after
        /// ResetTemporarySeriesIndexes.
        /// </summary>
        public Int32 GetTemporarySeriesIndex(String GUIDs) {
            return SeriesDataList[GUIDs].temporarySeriesIndex;
        }

        /// <summary>
        /// Values written here last until the next ResetTemporarySeriesIndexes call, which sets
        /// every record back to -1.
        /// </summary>
        public void SetTemporarySeriesIndex(String GUIDs, Int32 temporarySeriesIndex) {
            SeriesDataList[GUIDs].temporarySeriesIndex = temporarySeriesIndex;
        }
    }
}
