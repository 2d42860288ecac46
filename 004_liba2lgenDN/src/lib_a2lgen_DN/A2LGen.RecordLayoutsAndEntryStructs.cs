using System;
using System.Collections.Generic;
using System.Text;
using lib_a2lgen_DN;

namespace lib_a2lgen_DN {
    public partial class A2LGen {
        // There is a blank line after each section
        private void WriteRecordLayouts() {
            // Writes a fixed block of text to output that depends on no input, so every call
            // appends the same record layouts and conversion method again. Each block is a /begin
            // line, its member lines, an /end line, then one extra NewLine that leaves the blank
            // separator. Every line starts with the prefix indent, and member lines add one tab so they
            // sit inside their block. Keep the layout names as written, because A2L objects refer
            // to a record layout by its name.
            string indent = Indent(0); // indent level 0
            // Each Value* layout describes a single value at position 1. There is one layout for
            // each data type, from UBYTE through FLOAT64_IEEE.
            output.Append(indent).Append("/begin RECORD_LAYOUT ValueUnsignedByte");
            output.Append(StaticClass.NewLine); // this defines a new line
            output.Append(indent).Append("\t").Append("FNC_VALUES 1 UBYTE ROW_DIR DIRECT");
            output.Append(StaticClass.NewLine);
            output.Append(indent).Append("/end RECORD_LAYOUT");
            output.Append(StaticClass.NewLine);
            output.Append(StaticClass.NewLine); // add this blank line.

            output.Append(indent).Append("/begin RECORD_LAYOUT ValueSignedByte");
            output.Append(StaticClass.NewLine); // this defines a new line
            output.Append(indent).Append("\t").Append("FNC_VALUES 1 SBYTE ROW_DIR DIRECT");
            output.Append(StaticClass.NewLine);
            output.Append(indent).Append("/end RECORD_LAYOUT");
            output.Append(StaticClass.NewLine);
            output.Append(StaticClass.NewLine); // add this blank line.

            output.Append(indent).Append("/begin RECORD_LAYOUT ValueUnsignedWord");
            output.Append(StaticClass.NewLine); // this defines a new line
            output.Append(indent).Append("\t").Append("FNC_VALUES 1 UWORD ROW_DIR DIRECT");
            output.Append(StaticClass.NewLine);
            output.Append(indent).Append("/end RECORD_LAYOUT");
            output.Append(StaticClass.NewLine);
            output.Append(StaticClass.NewLine); // add this blank line.

            output.Append(indent).Append("/begin RECORD_LAYOUT ValueSignedWord");
            output.Append(StaticClass.NewLine); // this defines a new line
            output.Append(indent).Append("\t").Append("FNC_VALUES 1 SWORD ROW_DIR DIRECT");
            output.Append(StaticClass.NewLine);
            output.Append(indent).Append("/end RECORD_LAYOUT");
            output.Append(StaticClass.NewLine);
            output.Append(StaticClass.NewLine); // add this blank line.

            output.Append(indent).Append("/begin RECORD_LAYOUT ValueUnsignedLong");
            output.Append(StaticClass.NewLine); // this defines a new line
            output.Append(indent).Append("\t").Append("FNC_VALUES 1 ULONG ROW_DIR DIRECT");
            output.Append(StaticClass.NewLine);
            output.Append(indent).Append("/end RECORD_LAYOUT");
            output.Append(StaticClass.NewLine);
            output.Append(StaticClass.NewLine); // add this blank line.

            output.Append(indent).Append("/begin RECORD_LAYOUT ValueSignedLong");
            output.Append(StaticClass.NewLine); // this defines a new line
            output.Append(indent).Append("\t").Append("FNC_VALUES 1 SLONG ROW_DIR DIRECT");
            output.Append(StaticClass.NewLine);
            output.Append(indent).Append("/end RECORD_LAYOUT");
            output.Append(StaticClass.NewLine);
            output.Append(StaticClass.NewLine); // add this blank line.

            output.Append(indent).Append("/begin RECORD_LAYOUT ValueFLOAT32_IEEE");
            output.Append(StaticClass.NewLine); // this defines a new line
            output.Append(indent).Append("\t").Append("FNC_VALUES 1 FLOAT32_IEEE ROW_DIR DIRECT");
            output.Append(StaticClass.NewLine);
            output.Append(indent).Append("/end RECORD_LAYOUT");
            output.Append(StaticClass.NewLine);
            output.Append(StaticClass.NewLine); // add this blank line.

            output.Append(indent).Append("/begin RECORD_LAYOUT ValueFLOAT64_IEEE");
            output.Append(StaticClass.NewLine); // this defines a new line
            output.Append(indent).Append("\t").Append("FNC_VALUES 1 FLOAT64_IEEE ROW_DIR DIRECT");
            output.Append(StaticClass.NewLine);
            output.Append(indent).Append("/end RECORD_LAYOUT");
            output.Append(StaticClass.NewLine);
            output.Append(StaticClass.NewLine); // add this blank line.

            // The number after AXIS_PTS_X and FNC_VALUES is the position of that item in the
            // record. This layout therefore has the axis points at position 1 and the values at
            // position 2. INDEX_INCR stores axis points in increasing index order, and ROW_DIR
            // stores values row by row.
            output.Append(indent).Append("/begin RECORD_LAYOUT CurveByte");
            output.Append(StaticClass.NewLine); // this defines a new line
            output.Append(indent).Append("\t").Append("AXIS_PTS_X 1 UBYTE INDEX_INCR DIRECT");
            output.Append(StaticClass.NewLine);
            output.Append(indent).Append("\t").Append("FNC_VALUES 2 UBYTE ROW_DIR DIRECT");
            output.Append(StaticClass.NewLine);
            output.Append(indent).Append("/end RECORD_LAYOUT");
            output.Append(StaticClass.NewLine);
            output.Append(StaticClass.NewLine); // add this blank line.

            output.Append(indent).Append("/begin RECORD_LAYOUT CurveSignedByte");
            output.Append(StaticClass.NewLine); // this defines a new line
            output.Append(indent).Append("\t").Append("AXIS_PTS_X 1 SBYTE INDEX_INCR DIRECT");
            output.Append(StaticClass.NewLine);
            output.Append(indent).Append("\t").Append("FNC_VALUES 2 SBYTE ROW_DIR DIRECT");
            output.Append(StaticClass.NewLine);
            output.Append(indent).Append("/end RECORD_LAYOUT");
            output.Append(StaticClass.NewLine);
            output.Append(StaticClass.NewLine); // add this blank line.

            // Unlike CurveByte, this layout has only FNC_VALUES, so the axis points are not part
            // of this record.
            output.Append(indent).Append("/begin RECORD_LAYOUT CurveByteEqui");
            output.Append(StaticClass.NewLine); // this defines a new line
            output.Append(indent).Append("\t").Append("FNC_VALUES 1 UBYTE ROW_DIR DIRECT");
            output.Append(StaticClass.NewLine);
            output.Append(indent).Append("/end RECORD_LAYOUT");
            output.Append(StaticClass.NewLine);
            output.Append(StaticClass.NewLine); // add this blank line.

            output.Append(indent).Append("/begin RECORD_LAYOUT CurveWord");
            output.Append(StaticClass.NewLine); // this defines a new line
            output.Append(indent).Append("\t").Append("AXIS_PTS_X 1 UWORD INDEX_INCR DIRECT");
            output.Append(StaticClass.NewLine);
            output.Append(indent).Append("\t").Append("FNC_VALUES 2 UWORD ROW_DIR DIRECT");
            output.Append(StaticClass.NewLine);
            output.Append(indent).Append("/end RECORD_LAYOUT");
            output.Append(StaticClass.NewLine);
            output.Append(StaticClass.NewLine); // add this blank line.

            output.Append(indent).Append("/begin RECORD_LAYOUT CurveSignedWord");
            output.Append(StaticClass.NewLine); // this defines a new line
            output.Append(indent).Append("\t").Append("AXIS_PTS_X 1 SWORD INDEX_INCR DIRECT");
            output.Append(StaticClass.NewLine);
            output.Append(indent).Append("\t").Append("FNC_VALUES 2 SWORD ROW_DIR DIRECT");
            output.Append(StaticClass.NewLine);
            output.Append(indent).Append("/end RECORD_LAYOUT");
            output.Append(StaticClass.NewLine);
            output.Append(StaticClass.NewLine); // add this blank line.

            // Map layouts hold three items: X axis points at position 1, Y axis points at position
            // 2 and values at position 3. Changing these numbers changes where each item is
            // expected in memory.
            output.Append(indent).Append("/begin RECORD_LAYOUT MapByte");
            output.Append(StaticClass.NewLine); // this defines a new line
            output.Append(indent).Append("\t").Append("AXIS_PTS_X 1 UBYTE INDEX_INCR DIRECT");
            output.Append(StaticClass.NewLine);
            output.Append(indent).Append("\t").Append("AXIS_PTS_Y 2 UBYTE INDEX_INCR DIRECT");
            output.Append(StaticClass.NewLine);
            output.Append(indent).Append("\t").Append("FNC_VALUES 3 UBYTE ROW_DIR DIRECT");
            output.Append(StaticClass.NewLine);
            output.Append(indent).Append("/end RECORD_LAYOUT");
            output.Append(StaticClass.NewLine);
            output.Append(StaticClass.NewLine); // add this blank line.

            output.Append(indent).Append("/begin RECORD_LAYOUT MapSignedByte");
            output.Append(StaticClass.NewLine); // this defines a new line
            output.Append(indent).Append("\t").Append("AXIS_PTS_X 1 SBYTE INDEX_INCR DIRECT");
            output.Append(StaticClass.NewLine);
            output.Append(indent).Append("\t").Append("AXIS_PTS_Y 2 SBYTE INDEX_INCR DIRECT");
            output.Append(StaticClass.NewLine);
            output.Append(indent).Append("\t").Append("FNC_VALUES 3 SBYTE ROW_DIR DIRECT");
            output.Append(StaticClass.NewLine);
            output.Append(indent).Append("/end RECORD_LAYOUT");
            output.Append(StaticClass.NewLine);
            output.Append(StaticClass.NewLine); // add this blank line.

            output.Append(indent).Append("/begin RECORD_LAYOUT MapByteEqui");
            output.Append(StaticClass.NewLine); // this defines a new line
            output.Append(indent).Append("\t").Append("FNC_VALUES 1 UBYTE ROW_DIR DIRECT");
            output.Append(StaticClass.NewLine);
            output.Append(indent).Append("/end RECORD_LAYOUT");
            output.Append(StaticClass.NewLine);
            output.Append(StaticClass.NewLine); // add this blank line.

            output.Append(indent).Append("/begin RECORD_LAYOUT MapWord");
            output.Append(StaticClass.NewLine); // this defines a new line
            output.Append(indent).Append("\t").Append("AXIS_PTS_X 1 UWORD INDEX_INCR DIRECT");
            output.Append(StaticClass.NewLine);
            output.Append(indent).Append("\t").Append("AXIS_PTS_Y 2 UWORD INDEX_INCR DIRECT");
            output.Append(StaticClass.NewLine);
            output.Append(indent).Append("\t").Append("FNC_VALUES 3 UWORD ROW_DIR DIRECT");
            output.Append(StaticClass.NewLine);
            output.Append(indent).Append("/end RECORD_LAYOUT");
            output.Append(StaticClass.NewLine);
            output.Append(StaticClass.NewLine); // add this blank line.

            output.Append(indent).Append("/begin RECORD_LAYOUT MapSignedWord");
            output.Append(StaticClass.NewLine); // this defines a new line
            output.Append(indent).Append("\t").Append("AXIS_PTS_X 1 SWORD INDEX_INCR DIRECT");
            output.Append(StaticClass.NewLine);
            output.Append(indent).Append("\t").Append("AXIS_PTS_Y 2 SWORD INDEX_INCR DIRECT");
            output.Append(StaticClass.NewLine);
            output.Append(indent).Append("\t").Append("FNC_VALUES 3 SWORD ROW_DIR DIRECT");
            output.Append(StaticClass.NewLine);
            output.Append(indent).Append("/end RECORD_LAYOUT");
            output.Append(StaticClass.NewLine);
            output.Append(StaticClass.NewLine); // add this blank line.

            // This block is a conversion method, not a record layout, although it is written among
            // them. RAT_FUNC with COEFFS a b c d e f computes (a*x*x + b*x + c) / (d*x*x + e*x +
            // f). The values 0 1 0 0 0 1 reduce this to x / 1, so raw and physical values are
            // equal, and 65 stays 65. "%6.2" is the display format with width 6 and 2 decimals.
            // The first empty string is the long identifier and the last one is the unit.
            output.Append(indent).Append("/begin COMPU_METHOD ASCII_COMPU_METHOD \"\"");
            output.Append(StaticClass.NewLine); // this defines a new line
            output.Append(indent).Append("\t").Append("RAT_FUNC \"%6.2\" \"\"");
            output.Append(StaticClass.NewLine);
            output.Append(indent).Append("\t").Append("COEFFS 0 1 0 0 0 1");
            output.Append(StaticClass.NewLine);
            output.Append(indent).Append("/end COMPU_METHOD");
            output.Append(StaticClass.NewLine);
            output.Append(StaticClass.NewLine); // add this blank line.

            // Values with this layout are read as UBYTE elements, one byte per character of the
            // string.
            output.Append(indent).Append("/begin RECORD_LAYOUT ValueStringRecordLayout");
            output.Append(StaticClass.NewLine); // this defines a new line
            output.Append(indent).Append("\t").Append("FNC_VALUES 1 UBYTE ROW_DIR DIRECT");
            output.Append(StaticClass.NewLine);
            output.Append(indent).Append("/end RECORD_LAYOUT");
            output.Append(StaticClass.NewLine);
            output.Append(StaticClass.NewLine); // add this blank line.

            // The *_Com_Ax layouts hold only the values at position 1, with no axis points in the
            // record. The axis data is laid out separately by the Com_Axis_* layouts further down.
            output.Append(indent).Append("/begin RECORD_LAYOUT Curve_Byte_Com_Ax");
            output.Append(StaticClass.NewLine); // this defines a new line
            output.Append(indent).Append("\t").Append("FNC_VALUES 1 UBYTE ROW_DIR DIRECT");
            output.Append(StaticClass.NewLine);
            output.Append(indent).Append("/end RECORD_LAYOUT");
            output.Append(StaticClass.NewLine);
            output.Append(StaticClass.NewLine); // add this blank line.

            output.Append(indent).Append("/begin RECORD_LAYOUT Curve_Word_Com_Ax");
            output.Append(StaticClass.NewLine); // this defines a new line
            output.Append(indent).Append("\t").Append("FNC_VALUES 1 UWORD ROW_DIR DIRECT");
            output.Append(StaticClass.NewLine);
            output.Append(indent).Append("/end RECORD_LAYOUT");
            output.Append(StaticClass.NewLine);
            output.Append(StaticClass.NewLine); // add this blank line.

            output.Append(indent).Append("/begin RECORD_LAYOUT Curve_SignedByte_Com_Ax");
            output.Append(StaticClass.NewLine); // this defines a new line
            output.Append(indent).Append("\t").Append("FNC_VALUES 1 SBYTE ROW_DIR DIRECT");
            output.Append(StaticClass.NewLine);
            output.Append(indent).Append("/end RECORD_LAYOUT");
            output.Append(StaticClass.NewLine);
            output.Append(StaticClass.NewLine); // add this blank line.

            output.Append(indent).Append("/begin RECORD_LAYOUT Curve_SignedWord_Com_Ax");
            output.Append(StaticClass.NewLine); // this defines a new line
            output.Append(indent).Append("\t").Append("FNC_VALUES 1 SWORD ROW_DIR DIRECT");
            output.Append(StaticClass.NewLine);
            output.Append(indent).Append("/end RECORD_LAYOUT");
            output.Append(StaticClass.NewLine);
            output.Append(StaticClass.NewLine); // add this blank line.

            output.Append(indent).Append("/begin RECORD_LAYOUT Map_Byte_Com_Ax");
            output.Append(StaticClass.NewLine); // this defines a new line
            output.Append(indent).Append("\t").Append("FNC_VALUES 1 UBYTE ROW_DIR DIRECT");
            output.Append(StaticClass.NewLine);
            output.Append(indent).Append("/end RECORD_LAYOUT");
            output.Append(StaticClass.NewLine);
            output.Append(StaticClass.NewLine); // add this blank line.

            output.Append(indent).Append("/begin RECORD_LAYOUT Map_Word_Com_Ax");
            output.Append(StaticClass.NewLine); // this defines a new line
            output.Append(indent).Append("\t").Append("FNC_VALUES 1 UWORD ROW_DIR DIRECT");
            output.Append(StaticClass.NewLine);
            output.Append(indent).Append("/end RECORD_LAYOUT");
            output.Append(StaticClass.NewLine);
            output.Append(StaticClass.NewLine); // add this blank line.

            output.Append(indent).Append("/begin RECORD_LAYOUT Map_SignedByte_Com_Ax");
            output.Append(StaticClass.NewLine); // this defines a new line
            output.Append(indent).Append("\t").Append("FNC_VALUES 1 SBYTE ROW_DIR DIRECT");
            output.Append(StaticClass.NewLine);
            output.Append(indent).Append("/end RECORD_LAYOUT");
            output.Append(StaticClass.NewLine);
            output.Append(StaticClass.NewLine); // add this blank line.

            output.Append(indent).Append("/begin RECORD_LAYOUT Map_SignedWord_Com_Ax");
            output.Append(StaticClass.NewLine); // this defines a new line
            output.Append(indent).Append("\t").Append("FNC_VALUES 1 SWORD ROW_DIR DIRECT");
            output.Append(StaticClass.NewLine);
            output.Append(indent).Append("/end RECORD_LAYOUT");
            output.Append(StaticClass.NewLine);
            output.Append(StaticClass.NewLine); // add this blank line.

            // Each Com_Axis_* layout holds only AXIS_PTS_X at position 1. There is one for each of
            // the four data types used by the *_Com_Ax value layouts above.
            output.Append(indent).Append("/begin RECORD_LAYOUT Com_Axis_Byte");
            output.Append(StaticClass.NewLine); // this defines a new line
            output.Append(indent).Append("\t").Append("AXIS_PTS_X 1 UBYTE INDEX_INCR DIRECT");
            output.Append(StaticClass.NewLine);
            output.Append(indent).Append("/end RECORD_LAYOUT");
            output.Append(StaticClass.NewLine);
            output.Append(StaticClass.NewLine); // add this blank line.

            output.Append(indent).Append("/begin RECORD_LAYOUT Com_Axis_Word");
            output.Append(StaticClass.NewLine); // this defines a new line
            output.Append(indent).Append("\t").Append("AXIS_PTS_X 1 UWORD INDEX_INCR DIRECT");
            output.Append(StaticClass.NewLine);
            output.Append(indent).Append("/end RECORD_LAYOUT");
            output.Append(StaticClass.NewLine);
            output.Append(StaticClass.NewLine); // add this blank line.

            output.Append(indent).Append("/begin RECORD_LAYOUT Com_Axis_SignedByte");
            output.Append(StaticClass.NewLine); // this defines a new line
            output.Append(indent).Append("\t").Append("AXIS_PTS_X 1 SBYTE INDEX_INCR DIRECT");
            output.Append(StaticClass.NewLine);
            output.Append(indent).Append("/end RECORD_LAYOUT");
            output.Append(StaticClass.NewLine);
            output.Append(StaticClass.NewLine); // add this blank line.

            output.Append(indent).Append("/begin RECORD_LAYOUT Com_Axis_SignedWord");
            output.Append(StaticClass.NewLine); // this defines a new line
            output.Append(indent).Append("\t").Append("AXIS_PTS_X 1 SWORD INDEX_INCR DIRECT");
            output.Append(StaticClass.NewLine);
            output.Append(indent).Append("/end RECORD_LAYOUT");
            output.Append(StaticClass.NewLine);
            output.Append(StaticClass.NewLine); // add this blank line.
        }
        /// <summary>
        /// This function takes in a string and makes sure it's A2L conform.
        /// Every char that is not one of the following is replaced by an underscore:
        /// QWERTYUIOPASDFGHJKLZXCVBNM
        /// qwertyuiopasdfghjklzxcvbnm
        /// 1234567890_
        /// </summary>
        /// <param name="s">string to be made A2L compliant</param>
        /// <returns>the A2L compliant string</returns>
        private string MakeA2LCompliant(string s) {
            if (s == null) { s = ""; } // make sure whe have a valid string to perform the operations on.
            // Empty input, and null turned into empty above, is returned as "" without the digit
            // check, which would throw on Substring(0, 1) of an empty string. The result can
            // therefore be empty.
            if (!string.IsNullOrEmpty(s)) {
                // Only ASCII letters, digits and underscore pass. Accented letters, spaces, dots
                // and symbols all become underscores, so "Temp °C" gives "Temp__C" and then
                // "Temp_C".
                string allowed = "QWERTYUIOPASDFGHJKLZXCVBNMqwertyuiopasdfghjklzxcvbnm1234567890_";
                // Filtering must run before the underscore collapse below, because each rejected
                // character becomes its own underscore. For example "a - b" filters to "a___b".
                // The loop then shrinks it in passes, first to "a__b" and then to "a_b". A single
                // Replace is not enough, since it only works on non-overlapping pairs, so "___"
                // only drops to "__".
                s = FilterChars(s, allowed, "_");
                // loop to remove all the consecutive underscores, if any.
                while (s.Contains("__")) { s = s.Replace("__", "_"); }
                // A2L syntax expects all names to start with a char so precede this by an I if there is a number in the first position
                if ("0123456789".Contains(s.Substring(0, 1))) { s = "I" + s; }
                // Here s is never empty: filtering keeps one character for each input character,
                // and the collapse never shortens a run below one underscore, so the
                // first-character test above always has a character to read. For example "3 kW/h"
                // becomes "3_kW_h" and then "I3_kW_h". Leading and trailing underscores stay, so "
                // x" gives "_x". Different inputs can also give the same name: "a b" and "a-b"
                // both give "a_b".
                return s;
            } else {
                return s;
            }
        }
        /// <summary>
        /// replaces chars of a string that are not covered by the look up string.
        /// </summary>
        /// <param name="s">the string to be modified.</param>
        /// <param name="l">the look up string</param>
        /// <param name="r">replacement string</param>
        /// <returns></returns>
        private string FilterChars(string s, string l, string r = "") {
            // define variables.
            string sub; // hold a substring whilst processing
            StringBuilder result = new StringBuilder("");
            // An empty or null lookup string returns s unchanged rather than removing every
            // character. With a non-empty lookup, s must not be null, because s.Length is read.
            // Each character is tested with an ordinal, case-sensitive Contains. Each rejected
            // character is replaced by the whole of r: r = "" deletes it, and r = "_" keeps the
            // length, so "a.b" with lookup "ab" gives "a_b".
            if (!string.IsNullOrEmpty(l)) {
                // Characters are handled one UTF-16 unit at a time. A character outside the basic
                // plane is therefore two units, and if rejected it yields r twice.
                for (Int32 i = 0; i <= s.Length - 1; i++) {
                    sub = s.Substring(i, 1);
                    if (l.Contains(sub)) {
                        result.Append(sub);
                    } else {
                        // add a replacement marker.
                        result.Append(r);
                    }
                }
                // return the modified string
                return result.ToString();
            } else {
                return s;
            }
        }
        /// <summary>
        /// Assigning or passing this struct copies every field, but Lines is a reference, so all
        /// copies share one list. In a default instance Lines and every string are null, and the
        /// numbers and flags are zero or false.
        /// </summary>
        internal struct AxisInfo {
            internal uint MajorVersion;
            internal uint MinorVersion;
            internal uint PatchVersion;
            internal uint BuildNumber;
            internal bool IsReadOnly;
            internal bool IsBigEndian;
            internal double Scale;
            internal double Offset;
            internal double MinValue;
            internal double MaxValue;
            internal int Position;
            internal uint AddressOffset;
            internal string Comment;
            internal string Unit;
            internal string Format;
            internal string Prefix;
            internal List<string> Lines;
            internal string Description;
            internal string Identifier;
            internal string Category;
            internal string Group;
            internal string Section;
            internal string Alias;
            internal string Source;
            internal string Suffix;
            internal bool IsEnabled;
            internal bool IsHidden;
            internal string Text;
            internal string Target;
            internal string Tag;
            internal string Owner;
            internal string Label;
            internal string Note;
            internal string Reference;
            internal bool IsDirty;
            internal bool IsSigned;
            internal bool IsLocked;
            internal string Revision;
            internal string Timestamp;
            internal uint Address;
            internal string ArrayName;
            internal bool AsapFlag;
            internal string AsapName;
            internal bool AsapUsesElfAddress;
            internal int BreakPointCount;
            internal string BreakPointFactoryName;
            internal string BreakPointFormat;
            internal string BreakPointFormulaId;
            internal string BreakPointLabel;
            internal double BreakPointMax;
            internal double BreakPointMaxEdit;
            internal double BreakPointMin;
            internal double BreakPointMinEdit;
            internal string BreakPointReferenceChannel;
            internal string BreakPointScalingId;
            internal string BreakPointUnit;
            internal string CalibrationTypeId;
            internal List<string> ContainedInGroups;
            internal string DescriptionDetail;
            internal string DisplayIdentifier;
            internal string DisplayIdentifierExtra;
            internal uint ElementSize;
            internal bool ExportFlagA;
            internal bool ExportFlagB;
            internal double ExtendedLowerLimit;
            internal double ExtendedUpperLimit;
            internal string FactoryName;
            internal string FormatText;
            internal string FormulaName;
            internal string GroupId;
            internal List<string> GroupIds;
            internal string InputQuantity;
            internal string InputVariable;
            internal bool IsArray;
            internal bool IsElfVarType3;
            internal bool IsExportable;
            internal bool IsOpen;
            internal string LongIdentifier;
            internal double LowerLimit;
            internal uint MaxAxisPoints;
            internal uint Monotonicity;
            internal string Name;
            internal string Notes;
            internal uint PointCount;
            internal string ReferenceAsapName;
            internal string ReferenceBreakPointChannel;
            internal string ReferenceDescription0;
            internal string ReferenceDescription1;
            internal string ReferenceFactoryName;
            internal string ReferenceVarChannel;
            internal string ReferenceVarName0;
            internal string ReferenceVarName1;
            internal string ScalingId;
            internal string ScalingName;
            internal uint SingleValueSize;
            internal uint Size;
            internal bool StructureFlagA;
            internal bool StructureFlagB;
            internal uint StructureKind;
            internal uint StructureValue;
            internal uint Type;
            internal double UpperLimit;
            internal bool UseMaxSize;
            internal string VarName;
            internal string EctBreakPointReferenceChannel;
            internal string EctBreakPointLabel;
        }
        /// <summary>
        /// Copies of this struct share the same Entries list, because only the reference is copied.
        /// A default instance has Entries and every string null.
        /// </summary>
        internal struct Measurement {
            internal uint Width;
            internal uint Height;
            internal uint Depth;
            internal uint Stride;
            internal bool IsSparse;
            internal bool IsPacked;
            internal double Gain;
            internal double Bias;
            internal double Minimum;
            internal double Maximum;
            internal double Step;
            internal bool IsRelative;
            internal double Ratio;
            internal bool IsAbsolute;
            internal double Precision;
            internal double Tolerance;
            internal string Caption;
            internal string Formula;
            internal string Header;
            internal string Footer;
            internal string Display;
            internal string Scope;
            internal string Access;
            internal List<string> Entries;
            internal string Encoding;
            internal string Modifier;
            internal string Qualifier;
            internal string Kind;
            internal string Mode;
            internal uint DataType;
            internal string Path;
            internal int Index;
            internal double Weight;
            internal bool IsVisible;
            internal bool IsOptional;
            internal int Order;
            internal int Rank;
            internal bool IsInverted;
            internal bool IsCached;
            internal bool IsExported;
            internal bool IsImported;
            internal uint Address;
            internal string AsapVariable;
            internal uint BitCount;
            internal uint ByteCount;
            internal uint ByteLength;
            internal string CalibSysCode;
            internal List<string> ContainedInGroups;
            internal int CorrectionType;
            internal uint DataKind;
            internal uint Datatype;
            internal double DefaultValue;
            internal string Description;
            internal string DisplayIdentifier;
            internal double DisplayMaximum;
            internal double DisplayMinimum;
            internal string EctAsapName;
            internal string EctDescription;
            internal string EctDescription0;
            internal string EctDescription1;
            internal string EctDisplayGroup;
            internal string EctDisplayMask;
            internal string EctDisplayName;
            internal string EctFactoryName;
            internal string EctLabel;
            internal string EctLongDescription;
            internal string EctNotes;
            internal string EctVarName0;
            internal string EctVarName1;
            internal bool ExportPrimary;
            internal bool ExportSecondary;
            internal double ExtendedLowerLimit;
            internal double ExtendedUpperLimit;
            internal string FactoryName;
            internal string Format;
            internal string FormatString;
            internal string FormatText;
            internal double Gain1;
            internal double Gain2;
            internal string GroupId;
            internal List<string> Groups;
            internal bool HasMax;
            internal bool HasMin;
            internal bool IsArray;
            internal bool IsEcuCalib;
            internal bool IsElfVarType3;
            internal bool IsEnabled;
            internal bool IsExportable;
            internal bool IsExternal;
            internal bool IsFloat;
            internal bool IsOpen;
            internal bool IsSigned;
            internal bool IsValid;
            internal bool Logger;
            internal int LoggerByteCount;
            internal bool LoggerEnabled;
            internal int LoggerMaxPeriod;
            internal uint LoggerPriority;
            internal uint LoggerRate;
            internal double LowerLimit;
            internal double Max;
            internal double MaxGraph;
            internal string MeasInformalname;
            internal double Min;
            internal double MinGraph;
            internal string Name;
            internal string Notes;
            internal string NumberMask;
            internal double Offset1;
            internal double Offset2;
            internal double PhysicalMaximum;
            internal double PhysicalMinimum;
            internal uint RepresentationType;
            internal string Revision;
            internal double ScaleMaximum;
            internal double ScaleMinimum;
            internal double ScaleResolution;
            internal double ScaleStep;
            internal string ScalingId;
            internal string ScalingName;
            internal uint SingleValueByteCount;
            internal uint Size;
            internal uint StructureCount;
            internal bool StructureFlag;
            internal bool StructureOption;
            internal string Target;
            internal uint Timeout;
            internal bool TuningEnabled;
            internal uint TuningMode;
            internal double TuningStep;
            internal string Unit;
            internal double UpperLimit;
            internal bool UseMaxSize;
            internal string UserDefineScalingId;
            internal string VarName;
            internal bool WriteDefaultValueIfDisabled;

            /// <summary>
            /// ChannelsReader fills the fields named after the device columns, while the writers
            /// read the fields named after the A2L items. This copies the first onto the second,
            /// following WriteMeasurementAsCharacteristic and CalibrationValuesReader, which pair
            /// each writer field with the same column: NByte gives Size, ByteLength and BitCount,
            /// Type gives DataKind and Datatype, the localized name gives DisplayIdentifier,
            /// MinGraph/MaxGraph give the display limits, ELFVarType 3 means float.
            /// </summary>
            internal void JoinReaderFields()
            {
                Name = FactoryName;
                MeasInformalname = FactoryName;
                Size = ByteCount;
                ByteLength = ByteCount;
                BitCount = ByteCount;
                DataKind = DataType;
                Datatype = DataType;
                IsFloat = IsElfVarType3;
                IsEcuCalib = IsExportable;
                IsExternal = IsOpen;
                DisplayIdentifier = VarName ?? "";
                DisplayMinimum = MinGraph;
                DisplayMaximum = MaxGraph;
                LowerLimit = MinGraph;
                UpperLimit = MaxGraph;
                ExtendedLowerLimit = Min;
                ExtendedUpperLimit = Max;
                NumberMask = Unit;
                FormatString = Format;
                FormatText = Format;
                ScalingName = ScalingId;
                Target = GroupId;
                ContainedInGroups = Groups;
                CalibSysCode = EctFactoryName;
                EctLabel = EctFactoryName;
                EctDisplayMask = EctVarName0;
                EctDisplayName = EctVarName0;
                UserDefineScalingId = EctVarName1;
                EctDisplayGroup = EctVarName1;
                EctDescription = EctDescription0;
                EctLongDescription = EctDescription1;
                EctNotes = Notes;
                Revision = EctAsapName;
                AsapVariable = EctAsapName;
                IsEnabled = IsArray;
                IsValid = UseMaxSize;
                Timeout = SingleValueByteCount;
                if (Description == null) Description = "";
            }
        }
        /// <summary>
        /// Copies of this struct share the same Members list, because only the reference is copied.
        /// A default instance has Members and every string null, and every number zero.
        /// </summary>
        internal struct Axis {
            internal uint StartAddress;
            internal uint EndAddress;
            internal uint Length;
            internal uint Alignment;
            internal bool IsAligned;
            internal bool IsWritable;
            internal double Factor;
            internal double Divisor;
            internal double LowerLimit;
            internal double UpperLimit;
            internal double Resolution;
            internal double Accuracy;
            internal double Deviation;
            internal double Threshold;
            internal int Dimension;
            internal bool IsArray;
            internal uint ElementSize;
            internal string Symbol;
            internal string Expression;
            internal string Definition;
            internal string Declaration;
            internal string Mapping;
            internal string Encoder;
            internal string Remarks;
            internal List<string> Members;
            internal string Annotation;
            internal string Heading;
            internal string Subtitle;
            internal string Pattern;
            internal string Template;
            internal string Literal;
            internal string Indicator;
            internal string Marker;
            internal string Flag;
            internal string Caption;
            internal string Origin;
            internal bool IsSymmetric;
            internal bool IsSaved;
            internal string Bounds;
            internal string Range;
            internal string Axis2;
            internal string Slope;
            internal string Intercept;
            internal string Extension;
            internal string Locale;
            internal bool IsShared;
            internal bool IsTransient;
            internal bool IsSerialized;
            internal string Hint;
            internal string Footnote;
            internal uint Address;
            internal bool AsapUsesElfAddress;
            internal string AxisUnit;
            internal int BreakPointCount;
            internal string BreakPointFactoryName;
            internal string BreakPointFormat;
            internal string BreakPointFormulaId;
            internal string BreakPointLabel;
            internal double BreakPointMax;
            internal double BreakPointMaxEdit;
            internal double BreakPointMin;
            internal double BreakPointMinEdit;
            internal string BreakPointReferenceChannel;
            internal string BreakPointScalingId;
            internal string BreakPointUnit;
            internal uint ByteSize;
            internal string CharacteristicName;
            internal List<string> ContainedInGroups;
            internal string ValueDisplayIdentifier;
            internal string EctVarName1;
            internal string EctValueReferenceChannel;
            internal uint DataType;
            internal string Description;
            internal string DisplayIdentifier;
            internal string EctAsapName;
            internal double AxisLowerLimit;
            internal double ExtendedLowerLimit;
            internal double ExtendedUpperLimit;
            internal string FactoryName;
            internal string FormatSpec;
            internal double AxisExtendedLowerLimit;
            internal string GroupId;
            internal List<string> GroupIds;
            internal bool IsEquiSpaced;
            internal bool IsExportable;
            internal bool IsFloat;
            internal bool IsOpen;
            internal bool IsSigned;
            internal uint SingleValueByteCount;
            internal uint Kind;
            internal double AxisMaxPoints;
            internal string EctVarName0;
            internal string LongIdentifier;
            internal double MaxEditValue;
            internal double MaxValue;
            internal double MinEditValue;
            internal double MinValue;
            internal uint Monotonicity;
            internal string Name;
            internal string Notes;
            internal string EctArrayName;
            internal string CharacteristicLongIdentifier;
            internal bool EctStructureIsArray;
            internal string EctValueLabel;
            internal string ReferenceAsapName;
            internal string ReferenceBreakPointChannel;
            internal string ReferenceDescription0;
            internal string ReferenceDescription1;
            internal string ReferenceFactoryName;
            internal string ReferenceVarChannel;
            internal string ReferenceVarName0;
            internal string ReferenceVarName1;
            internal string ScalingId;
            internal string SharedAxisName;
            internal uint Size;
            internal bool EctIsExternal;
            internal uint Type;
            internal string EctValueIncrementId;
            internal string Unit;
            internal bool UseMaxSize;
            internal string AxisFormat;
            internal string VarFormat;
            internal string VarFormulaId;
            internal string VarIncrementId;
            internal string VarLabel;
            internal string VarName;
            internal string VarReferenceChannel;
            internal string VarScalingId;
            internal string VarUnit;
            internal string ValueScalingId;
            internal string EctNotes;
            internal double ValueLowerLimit;
            internal bool IsSignedValue;
            internal uint AxisMonotonicity;
            internal double ValueExtendedUpperLimit;
            internal string EctBreakPointReferenceChannel;
            internal string AxisInputVariable;
            internal double ValueUpperLimit;
            internal bool EctStructureUseMaxSize;
            internal uint CharacteristicAddress;
            internal string ValueUnit;
            internal double AxisUpperLimit;
            internal double AxisExtendedUpperLimit;
            internal string EctValueFormulaId;
            internal string AxisScalingId;
            internal string EctDescription0;
            internal double ValueExtendedLowerLimit;
            internal bool EctIsEcuCalib;
            internal string EctDescription1;
            internal string ValueFormat;
            internal string EctBreakPointFormulaId;
            internal bool IsEquiSpacedAxis;
            internal string AxisInputQuantity;
            internal int CurveTypeCode;
            internal bool EctIsAsapDescriptor;
            internal double TotalByteCount;
        }
        /// <summary>
        /// A default instance has all three flags false and foundTELLARO_Version 0. As a value
        /// type, changing a copy leaves the original unchanged.
        /// </summary>
        public struct SpecialIfDataFlagsStruct {
            public bool hasCANAPE;
            public bool hasASAP1B;
            public bool hasTELLARO;
            public int foundTELLARO_Version;
        }
    }
}
