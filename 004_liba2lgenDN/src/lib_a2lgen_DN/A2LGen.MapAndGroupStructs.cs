/*
 * Declares the value-type records used by A2LGen: calibration characteristics with one or two
 * breakpoint axes, single calibration values, groups, scaling entries, and two small private
 * holders. Group is the record filled by GroupLoader. Because these are structs, they are copied
 * on assignment: changing a copy taken from a dictionary leaves the stored entry unchanged unless
 * the copy is written back. Their List<string> fields, however, are shared by all copies.
 */
using System;
using System.Collections.Generic;
using System.Text.RegularExpressions;

namespace lib_a2lgen_DN
{
    public partial class A2LGen
    {
        /// <summary>
        /// Carries limits, counts, formats, scaling IDs and labels for two breakpoint axes,
        /// BreakPoint1 and BreakPoint2, beside the value's own data, plus Reference and Ect fields.
        /// Being this large, each copy duplicates every field.
        /// </summary>
        internal struct Characteristic
        {
            internal uint ByteSize;
            internal uint ElementSize;
            internal uint Address;
            internal uint Type;
            internal bool IsSigned;
            internal bool IsFloat;
            internal double MinValue;
            internal double MaxValue;
            internal double MinEditValue;
            internal double MaxEditValue;
            internal double BreakPoint1Min;
            internal double BreakPoint1Max;
            internal double BreakPoint1MinEdit;
            internal double BreakPoint1MaxEdit;
            internal int BreakPoint1Count;
            internal double BreakPoint2Min;
            internal double BreakPoint2Max;
            internal double Factor;
            internal double BreakPoint2MaxEdit;
            internal int BreakPoint2Count;
            internal bool IsEquiSpaced;
            internal uint BreakPoint1Monotonicity;
            internal uint BreakPoint2Monotonicity;
            internal string FactoryName;
            internal string VarUnit;
            internal string VarName;
            internal string Description;
            internal string VarFormat;
            internal string VarScalingId;
            internal string GroupId;
            /// <summary>
            /// A reference type inside a struct: all copies of one Characteristic share this list,
            /// so an ID added through any copy shows in all of them.
            /// </summary>
            internal List<string> GroupIds;
            internal string BreakPoint1ScalingId;
            internal string BreakPoint2ScalingId;
            internal string BreakPoint1Unit;
            internal string BreakPoint2Unit;
            internal string BreakPoint1Format;
            internal string BreakPoint2Format;
            internal string VarReferenceChannel;
            internal string BreakPointIncrementId;
            internal string BreakPoint2ReferenceChannel;
            internal string BreakPoint1FactoryName;
            internal string BreakPoint2FactoryName;
            internal string BreakPoint1Label;
            internal string BreakPoint2Label;
            internal string VarLabel;
            internal string VarIncrementId;
            internal string VarFormulaId;
            internal string ReferenceFormat;
            internal string BreakPoint2FormulaId;
            internal bool IsExportable;
            internal bool IsOpen;
            internal string ReferenceChannel;
            internal string ReferenceFactoryName;
            internal string ReferenceVarName0;
            internal string ReferenceVarName1;
            internal string ReferenceDescription0;
            internal string ReferenceDescription1;
            internal string ReferenceAsapName;
            internal bool AsapUsesElfAddress;
            internal bool IsArray;
            internal bool UseMaxSize;
            internal string ReferenceVarChannel;
            internal string ReferenceBreakPoint1Channel;
            internal string ReferenceBreakPoint2Channel;
            internal string BreakPoint1FormulaId;
            internal string BreakPoint1ReferenceChannel;
            internal double BreakPoint2MinEdit;
            internal string Notes;
            internal double EctBreakPoint2MinEdit;
            internal string EctBreakPoint1FormulaId;
            internal string EctNotes;
        }

        /// <summary>
        /// Holds one calibration value as loaded from the CalibrationValues table: address, sizes,
        /// limits, texts, reference data and group membership.
        /// </summary>
        internal struct Characteristic2
        {
            internal uint ByteSize;
            internal uint Address;
            internal uint Type;
            internal bool IsSigned;
            internal bool IsFloat;
            internal double MinValue;
            internal double MaxValue;
            internal double MinEditValue;
            internal double MaxEditValue;
            internal string FactoryName;
            internal string VarUnit;
            internal string VarName;
            internal string Description;
            internal string VarFormat;
            internal string VarScalingId;
            internal string GroupId;
            /// <summary>
            /// Shared between copies of the struct in the same way as the list in Characteristic.
            /// </summary>
            internal List<string> GroupIds;
            internal string VarFormulaId;
            internal bool IsExportable;
            internal bool IsOpen;
            internal int SubType;
            internal string Notes;
            internal string ReferenceFactoryName;
            internal string ReferenceVarName0;
            internal string ReferenceVarName1;
            internal string ReferenceDescription0;
            internal string ReferenceDescription1;
            internal string ReferenceAsapName;
            internal bool AsapUsesElfAddress;
            internal bool IsArray;
            internal bool UseMaxSize;
            internal uint ElementSize;
            /// <summary>
            /// Nullable, so an absent representation type can be told apart from 0.
            /// </summary>
            internal uint? RepresentationType;
        }

        /// <summary>
        /// Filled by GroupLoader and stored by value in its Groups dictionary, keyed by Id.
        /// </summary>
        internal struct Group
        {
            internal string Id;
            /// <summary>
            /// Copy of Label0 for language 0 or of Label1 for language 1; null for any other
            /// language.
            /// </summary>
            internal string SelectedLabel;
            /// <summary>
            /// Label0 and Label1 come from the VarNameL0 and VarNameL1 columns with line breaks
            /// turned into spaces and quotes escaped. They are empty when those columns are
            /// missing.
            /// </summary>
            internal string Label0;
            internal string Label1;
            /// <summary>
            /// Read from the Visible column; false when that column is absent.
            /// </summary>
            internal bool IsVisible;
            /// <summary>
            /// Quotes escaped, line breaks kept; null when the table has no Notes column.
            /// </summary>
            internal string Notes;
        }

        /// <summary>
        /// Holds a scaling name with two gain and offset pairs.
        /// </summary>
        internal struct ScalingEntry
        {
            internal string Name;
            internal double Gain1;
            internal double Offset1;
            internal double Gain2;
            internal double Offset2;
        }

        /// <summary>
        /// Private to A2LGen: a string key paired with a string value. ChannelHolder below wraps a
        /// single channel name.
        /// </summary>
        private struct ElfDataRecord
        {
            internal string Key;
            internal string Value;
        }

        private struct ChannelHolder
        {
            internal string ChannelName;
        }
    }
}
