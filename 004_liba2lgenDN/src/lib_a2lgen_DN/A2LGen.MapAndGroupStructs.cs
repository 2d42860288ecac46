using System;
using System.Collections.Generic;
using System.Text.RegularExpressions;

namespace lib_a2lgen_DN
{
    public partial class A2LGen
    {
        /// <summary>
        /// Holds one calibration entry with its value and break point scaling, texts, reference
        /// data and group membership, as loaded from the data set.
        /// </summary>
        internal struct Characteristic
        {
            internal uint StartAddress;
            internal uint EndAddress;
            internal uint ByteSize;
            internal uint ElementSize;
            internal bool IsSigned;
            internal bool IsEquiSpaced;
            internal double MinValue;
            internal double MaxValue;
            internal double MinEditValue;
            internal double MaxEditValue;
            internal double BreakPointMin;
            internal double BreakPointMax;
            internal double BreakPointMinEdit;
            internal double BreakPointMaxEdit;
            internal int BreakPointCount;
            internal double Resolution;
            internal double Offset;
            internal double Factor;
            internal double Scale;
            internal int Layout;
            internal bool IsArray;
            internal uint Flags;
            internal uint Monotonicity;
            internal string FactoryName;
            internal string VarName;
            internal string VarUnit;
            internal string VarFormat;
            internal string VarLabel;
            internal string VarScalingId;
            internal string VarFormulaId;
            /// <summary>
            /// One entry can belong to several groups, so the ids are kept as a list rather than
            /// the single group name below.
            /// </summary>
            internal List<string> GroupIds;
            internal string BreakPointLabel;
            internal string BreakPointUnit;
            internal string BreakPointFormat;
            internal string BreakPointFactoryName;
            internal string BreakPointScalingId;
            internal string BreakPointFormulaId;
            internal string VarIncrementId;
            internal string BreakPointIncrementId;
            internal string BreakPointReferenceChannel;
            internal string Description;
            internal string Notes;
            internal string AsapName;
            internal string ElfAddressName;
            internal string Comment;
            internal string ReferenceName;
            internal string ReferenceUnit;
            internal string ReferenceFormat;
            internal string ReferenceLabel;
            internal bool IsMonotone;
            internal bool IsExportable;
            internal string ReferenceChannel;
            internal string ReferenceScalingId;
            internal string ReferenceFormulaId;
            internal string ReferenceIncrementId;
            internal string ReferenceVarName;
            internal string ReferenceDescription;
            internal string ReferenceNotes;
            internal bool IsOpen;
            internal bool IsGrouped;
            internal bool IsVisible;
            internal string GroupName;
            internal string GroupLabel;
            internal string GroupNotes;
            internal string BreakPoint1FormulaId;
            internal string BreakPoint1ReferenceChannel;
            internal double BreakPoint2MinEdit;
            internal string NotesText;
            internal double EctBreakPoint2MinEdit;
            internal string EctBreakPoint1FormulaId;
            internal string EctNotes;
        }

        /// <summary>
        /// Describes a value block by its row and column count plus edit limits, labels and
        /// bookkeeping flags.
        /// </summary>
        internal struct Characteristic2
        {
            internal uint RowCount;
            internal uint ColumnCount;
            internal uint Index;
            internal bool IsFixed;
            internal bool IsReadOnly;
            internal double Min;
            internal double Max;
            internal double Step;
            internal double DefaultValue;
            internal string Name;
            internal string Label;
            internal string Unit;
            internal string Format2;
            internal string Alias;
            internal string Source;
            internal string Target;
            internal List<string> Tags;
            internal string Owner;
            internal bool IsDerived;
            internal bool IsHidden;
            internal int Precision;
            internal string Category;
            internal string Group;
            internal string Comment;
            internal string Reference;
            internal string Version;
            internal string Author;
            internal string Revision;
            internal bool IsLocked;
            internal bool IsEnabled;
            internal bool IsValid;
            internal uint Timeout;
            /// <summary>
            /// Nullable so that "no limit" can be told apart from a limit of zero.
            /// </summary>
            internal uint? Limit;
        }

        /// <summary>
        /// A group with a text for each of the two languages; SelectedLabel holds the one picked
        /// for the chosen language.
        /// </summary>
        internal struct Group
        {
            internal string Id;
            internal string SelectedLabel;
            internal string Label0;
            internal string Label1;
            internal bool IsVisible;
            internal string Notes;
        }

        /// <summary>
        /// Range, step and resolution tied to a scaling name.
        /// </summary>
        internal struct ScalingEntry
        {
            internal string Name;
            internal double Minimum;
            internal double Maximum;
            internal double Step;
            internal double Resolution;
        }

        /// <summary>
        /// A key and value pair read from the ELF data.
        /// </summary>
        private struct ElfDataRecord
        {
            internal string Key;
            internal string Value;
        }

        /// <summary>
        /// Wraps a single channel name.
        /// </summary>
        private struct ChannelHolder
        {
            internal string ChannelName;
        }
    }
}
