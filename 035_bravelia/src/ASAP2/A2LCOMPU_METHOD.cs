/*
 * Represents one COMPU_METHOD block. parseParameterList reads name, description, conversion type,
 * format and unit by position, then optional keyword entries, and writeNode emits them again in
 * that order. toPhysical and toRaw pick the coefficient set, a referenced table or a project
 * formula according to ConversionType. The referenced table, the displayed unit and the formula
 * are looked up through getParent<A2LPROJECT>() and kept in private fields, so those members need
 * the node to sit under a project. tryOptimize and equals let a caller fold duplicate methods onto
 * an earlier equal entry, and getRefNodes finds the characteristics and measurements that use this
 * method.
 */
using bravelia.ASAP2.Formulas;
using bravelia.ASAP2.Helpers;
using bravelia.Helpers;
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Drawing.Design;
using System.IO;
using System.Linq;
using System.Text.RegularExpressions;
using System.Xml.Serialization;


namespace bravelia.ASAP2
{
    /// <summary>
    /// ASAP2 Block: Conversion from physical to integer values
    /// </summary>
    [TypeConverter(typeof(ExpandableObjectConverter))]
    public sealed class A2LCOMPU_METHOD : A2LNAMEDNODE, IA2LDescription
    {
        /// <summary>
        /// Unit text exactly as read from or written to the file; the Unit property may show a
        /// different, resolved string.
        /// </summary>
        private string fUnit = string.Empty;
        private string fCompuTabRef = null;
        /// <summary>
        /// Name of a referenced unit; when it is set and found in the project, Unit shows that
        /// unit's Display text instead of fUnit.
        /// </summary>
        private string fRefUnit = null;
        /// <summary>
        /// Cache for RefCompuTab. It stays null when the lookup fails, so the project dictionaries
        /// are searched again on the next read.
        /// </summary>
        private A2LCOMPU_TAB_BASE fRefCompuTab = null;
        /// <summary>
        /// Formula found by Name in the project's FormulaDict on the first FORM conversion; a
        /// failed lookup leaves it null and is retried on every call.
        /// </summary>
        private A2LFormula fCachedFormula = null;

        #region Constructor

        public A2LCOMPU_METHOD()
        {
            this.Type = A2LType.COMPU_METHOD;
        }

        /// <summary>
        /// Copies all settings and gives the copy its own RationalCoeffs. The table and unit caches
        /// are not copied, so both are resolved again against the copy's own parent project.
        /// </summary>
        public A2LCOMPU_METHOD(A2LCOMPU_METHOD node, A2LNODE parent) : base(node, parent) // copy
        {
            this.fUnit = node.fUnit;
            this.fRefUnit = node.fRefUnit;
            this.Description = node.Description;
            this.Format = node.Format;
            this.ConversionType = node.ConversionType;
            this.Coeffs = new RationalCoeffs(node.Coeffs);
            this.CompuTabRef = node.CompuTabRef;
            this.StatusStringRef = node.StatusStringRef;
        }

        /// <summary>
        /// Writes the description, conversion type, quoted format and fUnit (the raw unit text, not
        /// the resolved Unit), then the coefficients or table reference for ConversionType, then
        /// the optional status string and reference unit, matching the order parseParameterList
        /// reads.
        /// </summary>
        internal override void writeNode(StreamWriter wr, int major, int minor, HashSet<string> filteredNodes)
        {
            try
            {
                string indent = getContextIndent(this, true);
                wr.WriteLine();
                write(wr, indent, true, null, escapeStr(Description));
                writeValue(wr, indent, null, ConversionType.ToString());
                write(wr, indent, false, null, "\"" + Format + "\" \"" + fUnit + "\"");

                // Only LINEAR, RAT_FUNC and the three table types add an entry here; other
                // conversion types write nothing extra.
                switch (ConversionType)
                {
                    case CONVERSION_TYPE.LINEAR:
                        {
                            write(wr, indent, false, A2LC_CoeffsLinear, toDec(Coeffs.Factor) + " " +
                                                                         toDec(Coeffs.Offset));
                            break;
                        }

                    case CONVERSION_TYPE.RAT_FUNC:
                        {
                            var cs = Coeffs.Coeffs;
                            // RAT_FUNC writes exactly six coefficients, the same number
                            // parseParameterList consumes after A2LC_Coeffs.
                            write(wr, indent, false, A2LC_Coeffs, toDec(cs[0]) + " " + toDec(cs[1]) + " " +
                                                                        toDec(cs[2]) + " " + toDec(cs[3]) + " " +
                                                                        toDec(cs[4]) + " " + toDec(cs[5]));
                            break;
                        }

                    case CONVERSION_TYPE.TAB_INTP:
                    case CONVERSION_TYPE.TAB_NOINTP:
                    case CONVERSION_TYPE.TAB_VERB:
                        {
                            write(wr, indent, false, A2LC_CompuTabRef, CompuTabRef);
                            break;
                        }
                }

                if (!string.IsNullOrEmpty(StatusStringRef))
                {
                    write(wr, indent, false, A2LC_StatStrRef, StatusStringRef);
                }

                if (!string.IsNullOrEmpty(fRefUnit))
                {
                    write(wr, indent, false, A2LC_RefUnit, fRefUnit);
                }
            }
            catch (Exception ex)
            {
                // Any failure while writing is rethrown as a WriterException tied to this node.
                throw new WriterException(this, string.Empty, ex);
            }
            finally
            {
                // Runs even after a failure, so the base part of the block is still written or
                // attempted before the exception propagates.
                base.writeNode(wr, major, minor, filteredNodes);
            }
        }

        /// <summary>
        /// Two methods are equal when conversion type, Format (ignoring case) and fUnit (using
        /// strComp) match. For LINEAR and RAT_FUNC their coefficient sequences must also match
        /// element by element, and IDENTICAL needs nothing more.
        /// </summary>
        private bool equals(A2LCOMPU_METHOD other, StringComparison strComp)
        {
            if (ConversionType != other.ConversionType) { return false; }
            if (string.Compare(Format, other.Format, StringComparison.OrdinalIgnoreCase) != 0) { return false; }
            if (string.Compare(fUnit, other.fUnit, strComp) != 0) { return false; }

            switch (ConversionType)
            {
                case CONVERSION_TYPE.IDENTICAL:
                {
                    return true;
                }
                case CONVERSION_TYPE.LINEAR:
                case CONVERSION_TYPE.RAT_FUNC:
                {
                    return Coeffs.Coeffs.SequenceEqual(other.Coeffs.Coeffs);
                }
            }
            // Table, FORM and any other conversion types never compare equal, so tryOptimize never
            // merges them.
            return false;
        }

        /// <summary>
        /// Walks dict in its enumeration order and returns the key of the first entry before this
        /// node's own entry that equals it, so the earliest of a group of equal methods is kept. If
        /// this node is not in dict, any equal entry counts.
        /// </summary>
        internal bool tryOptimize(IDictionary<string, A2LCOMPU_METHOD> dict, StringComparison strComp, out string equalKey)
        {
            equalKey = null;
            foreach (var eqPair in dict)
            {
                if (eqPair.Value == this)
                {
                    // equalKey is still null here because a match returns at once, so reaching
                    // this node's own entry always returns false.
                    return equalKey != null;
                }
                if (this.equals(eqPair.Value, strComp))
                {
                    equalKey = eqPair.Key;
                    return true;
                }
            }
            return false;
        }

        #endregion

        internal A2LCOMPU_METHOD(Int32 startLine) : base(startLine) 
        {
        }

        /// <summary>
        /// Matches a precision such as "%8.3" or "%.3"; a bare "%8" does not match because a dot
        /// followed by digits is required.
        /// </summary>
        public static readonly Regex FormatMatcher = new Regex(@"%(?:\d+\.\d+|\.\d+)", RegexOptions.CultureInvariant);
        /// <summary>
        /// Shared fallback instances built with the internal line constructor, both with the format
        /// "%8.3".
        /// </summary>
        public static readonly A2LCOMPU_METHOD mDefaultCompuMethod = new A2LCOMPU_METHOD(-2) { Name = NoCompuMethod, Format = "%8.3" };
        internal static readonly A2LCOMPU_METHOD NotFound = new A2LCOMPU_METHOD(-1) { Format = "%8.3" };

        private string fDesc = null; // optional
        [Category("Data"), XmlAttribute]
        [DefaultValue(null)]
        [Editor(typeof(MultilineStringEditor), typeof(UITypeEditor))]
        public string Description
        {
            get { return fDesc; }
            set { fDesc = value; }
        }

        [Category("Data"), XmlAttribute]
        [TypeConverter(typeof(TCFormatRef))]
        public string Format { get; set; } 

        /// <summary>
        /// Cache for the Unit getter. Only the Unit setter clears it, so once a value is cached a
        /// later change to fRefUnit or to the project's units is not seen.
        /// </summary>
        string fUnitBB = null; 
        [Category("Data")]
        [TypeConverter(typeof(TCUnitRef))]
        public string Unit
        {
            get
            {
                // Resolved once. A fRefUnit found in the project's UnitDict gives that unit's
                // Display, and in every other case fUnit is used; the project is only consulted
                // when fRefUnit is non-empty.
                if (fUnitBB != null) { return fUnitBB; }
                if (!string.IsNullOrEmpty(fRefUnit))
                {
                    if (this.getParent<A2LPROJECT>().UnitDict.TryGetValue(fRefUnit, out A2LUNIT unit))
                    {
                        fUnitBB = unit.Display;
                    }
                    else
                    {
                        fUnitBB = fUnit;
                    }
                }
                else
                {
                    fUnitBB = fUnit;
                }
                return fUnitBB;
            }
            set
            {
                fUnitBB = null;
                fUnit = value;
            }
        }

        [ReadOnly(true)]
        [Category("Data")]
        [XmlAttribute]
        public CONVERSION_TYPE ConversionType { get; set; }

        [ReadOnly(true)]
        [Category("Data")]
        public RationalCoeffs Coeffs { get; set; } = new RationalCoeffs();

        [Category("Data"), XmlAttribute]
        [ReadOnly(true)]        
        public string CompuTabRef
        {
            get { return fCompuTabRef; }
            // Setting a new reference drops the cached table, so RefCompuTab looks it up again on
            // the next read.
            set
            {
                fCompuTabRef = value;
                fRefCompuTab = null;
            }
        }

        [Category("Data")]
        [ReadOnly(true)]
        [XmlIgnore]
        public A2LCOMPU_TAB_BASE RefCompuTab
        {
            // Resolves CompuTabRef in the parent project according to ConversionType.
            // Interpolating and non-interpolating tables come from CompTabDict and verbal tables
            // from the two verbal dictionaries; any other type yields null.
            get
            {
                if (fRefCompuTab == null)
                {
                    var project = this.getParent<A2LPROJECT>();
                    switch (ConversionType)
                    {
                        case CONVERSION_TYPE.TAB_INTP:
                        case CONVERSION_TYPE.TAB_NOINTP:
                        {
                            if (project.CompTabDict.TryGetValue(CompuTabRef, out A2LCOMPU_TAB compTab))
                            {
                                fRefCompuTab = compTab;
                            }
                            break;
                        }
                        case CONVERSION_TYPE.TAB_VERB:
                        {
                            if (project.CompVTabDict.TryGetValue(CompuTabRef, out A2LCOMPU_VTAB VTab))
                            {
                                fRefCompuTab = VTab;
                            }
                            // The range dictionary is checked second, so if both dictionaries hold
                            // the name, the range table wins.
                            if (project.CompVTabRangeDict.TryGetValue(CompuTabRef, out A2LCOMPU_VTAB_RANGE VTabRange))
                            {
                                fRefCompuTab = VTabRange;
                            }
                            break;
                        }
                    }
                }
                return fRefCompuTab; 
            }
        } 

        string fStatusStringRef = null; // optional
        [XmlAttribute]
        [Category("Data")]
        public string StatusStringRef
        {
            get { return fStatusStringRef; }
            set
            {
                fStatusStringRef = value;
            }
        }

        [XmlIgnore, Browsable(false)]
        public bool IsString
        {
            // True only for a non-empty CompuTabRef whose resolved table is a verbal table or a
            // verbal range table; an unresolved reference gives false.
            get
            {
                if (!string.IsNullOrEmpty(CompuTabRef))
                {
                    return RefCompuTab?.Type == A2LType.COMPU_VTAB ||
                        RefCompuTab?.Type == A2LType.COMPU_VTAB_RANGE;
                }
                return false;
            }
        }

        /// <summary>
        /// The first five parameters are positional. After that, each keyword consumes its own
        /// number of following parameters, and an unknown token is skipped on its own because the
        /// switch has already advanced i.
        /// </summary>
        internal override bool parseParameterList(A2LParser parser, ref List<string> parameterList, Int32 startIndex)
        {
            int i = startIndex;
            Name = parameterList[i++];
            Description = parameterList[i++].unescapeStr();
            ConversionType = parameterList[i++].parseEnum<CONVERSION_TYPE>(parser, this, false);
            Format = parameterList[i++];
            fUnit = parameterList[i++];
            while (i < parameterList.Count)
            {
                switch (parameterList[i++])
                {
                    case A2LC_Coeffs:
                    {
                        // Six coefficients follow A2LC_Coeffs and two follow A2LC_CoeffsLinear;
                        // once RationalCoeffs has read them starting at i, i is moved past them
                        // here.
                        Coeffs = new RationalCoeffs(parser, this, parameterList, i, 6);
                        i += 6;
                        break;
                    }
                    case A2LC_CoeffsLinear:
                    {
                        Coeffs = new RationalCoeffs(parser, this, parameterList, i, 2);
                        i += 2;
                        break;
                    }
                    case A2LC_CompuTabRef:
                    {
                        CompuTabRef = parameterList[i++];
                        break;
                    }
                    case A2LC_StatStrRef:
                    {
                        StatusStringRef = parameterList[i++];
                        break;
                    }
                    case A2LC_RefUnit:
                    {
                        fRefUnit = parameterList[i++];
                        break;
                    }
                    // In non-strict parsing, the following parameter becomes an A2LFORMULA child
                    // node; under strict parsing only the keyword itself is consumed here.
                    case "FORMULA":
                    {
                        if (!parser.StrictParsing)
                        {
                            if (this.Childs == null) { this.Childs = new List<A2LNODE>(); }
                            var clsFormula = new A2LFORMULA(StartLine, parameterList[i++]);
                            this.Childs.Add(clsFormula);
                        }
                        break;
                    }
                }
            }            
            return true;        
        }

        /// <summary>Converts raw value into physical (with respect to conversion formula).</summary>
        /// <param name="rawValue">A raw value.</param>
        /// <returns>The physical value for specified raw value and formula.</returns>
        /// <exception cref="NotSupportedException"></exception>
        public double toPhysical(double rawValue)
        {
            // IDENTICAL and TAB_VERB both return the raw value unchanged.
            switch (ConversionType)
            {
                case CONVERSION_TYPE.IDENTICAL:
                    {
                        return rawValue;
                    }
                case CONVERSION_TYPE.LINEAR:
                case CONVERSION_TYPE.RAT_FUNC:
                    {
                        return Coeffs.toPhysical(rawValue);
                    }
                case CONVERSION_TYPE.TAB_VERB:
                    {
                        return rawValue;
                    }
                case CONVERSION_TYPE.TAB_INTP:
                case CONVERSION_TYPE.TAB_NOINTP:
                {
                    // RefCompuTab is cast with as, so an unresolved reference or a table that is
                    // not an A2LCOMPU_TAB reaches TabCoeffs as null.
                    return TabCoeffs.toPhysical(ConversionType, this.RefCompuTab as A2LCOMPU_TAB, rawValue);
                }
                case CONVERSION_TYPE.FORM:
                {
                    // The formula is keyed by this method's Name; if none is found, the raw value
                    // is returned unchanged.
                    if (fCachedFormula == null)
                    {
                        this.getParent<A2LPROJECT>().FormulaDict.TryGetValue(Name, out fCachedFormula);
                    }
                    return fCachedFormula?.toPhysical(rawValue) ?? rawValue;
                }
                default:
                {
                    // A conversion type not listed above throws NotSupportedException naming the
                    // type.
                    throw new NotSupportedException(ConversionType.ToString());
                }
            }
        }

        public double toPhysical(double rawValue, int decimalCount)
        {
            // Math.Round uses rounding to even by default, so a physical value of 2.5 with
            // decimalCount 0 becomes 2. A decimalCount outside 0 to 15 throws
            // ArgumentOutOfRangeException.
            return Math.Round(toPhysical(rawValue), decimalCount);
        }

        public double toRaw(DATA_TYPE dataType, double physicalValue)
        {
            // Mirrors toPhysical case by case, passing dataType on to the coefficient, table and
            // formula conversions. A FORM method with no formula found likewise returns its input
            // unchanged.
            switch (ConversionType)
            {
                case CONVERSION_TYPE.IDENTICAL:
                {
                    return physicalValue;
                }
                case CONVERSION_TYPE.LINEAR:
                case CONVERSION_TYPE.RAT_FUNC:
                {
                    return Coeffs.toRaw(physicalValue, dataType);
                }
                case CONVERSION_TYPE.TAB_VERB:
                {
                    return physicalValue; // identical
                }
                case CONVERSION_TYPE.TAB_INTP:
                case CONVERSION_TYPE.TAB_NOINTP:
                {
                    return TabCoeffs.toRaw(ConversionType, this.RefCompuTab as A2LCOMPU_TAB, dataType, physicalValue);
                }
                case CONVERSION_TYPE.FORM:
                {
                    if (fCachedFormula == null)
                    {
                        this.getParent<A2LPROJECT>().FormulaDict.TryGetValue(Name, out fCachedFormula);
                    }
                    return fCachedFormula?.toRaw(dataType, physicalValue) ?? physicalValue;
                }
                default:
                {
                    throw new NotSupportedException(ConversionType.ToString());
                }
            }
        }

        public double getMinIncrement(double physLower, double physUpper, int decimalCount, DATA_TYPE dataType)
        {
            // Non-interpolating and verbal tables are rejected up front with an ArgumentException.
            switch (ConversionType)
            {
                case CONVERSION_TYPE.TAB_NOINTP:
                case CONVERSION_TYPE.TAB_VERB:
                {
                    throw new ArgumentException("Wrong method called for this conversion type", "compuMethod");
                }
            }     
            
            // Divides 1.0 by ten decimalCount times. For example, decimalCount 3 gives 0.001, and
            // decimalCount 0 or less gives 1.0.
            double out_val = 1.0;
            for (int i = decimalCount - 1; i >= 0; i--)
            {
                out_val /= 10.0f;
            }

            // Only ULONG and SLONG return that decimal step. Every other data type returns the
            // physical distance between raw 1 and raw 0, which is 1 for IDENTICAL.
            switch (dataType)
            {
                case DATA_TYPE.ULONG:
                case DATA_TYPE.SLONG:
                {
                    return out_val;
                }
                default:
                {
                    return Math.Abs(toPhysical(1.0) - toPhysical(0.0));
                }
            }
        }

        public override IEnumerable<A2LNODE> getRefNodes()
        {
            // Collects characteristics whose own RefCompuMethod is this method. It also collects
            // characteristics whose CharType is CURVE or a later enum value and that have an
            // A2LAXIS_DESCR child referring to it. Finally it adds every measurement in MeasDict
            // that refers to it.
            var project = getParent<A2LPROJECT>();
            var result = new List<A2LNODE>();
            foreach (var ch in project.CharDict.Values)
            {
                // continue stops a characteristic that matched directly from being added a second
                // time through its axes.
                if (ch.RefCompuMethod == this) { result.Add(ch); continue; }
                if (ch is A2LCHARACTERISTIC c && ((uint)c.CharType >= (uint)CHAR_TYPE.CURVE))
                {
                    if (ch.enumChildNodes<A2LAXIS_DESCR>().Any(a => a.RefCompuMethod == this))
                    {
                        result.Add(ch);
                    }
                }
            }

            foreach (var m in project.MeasDict.Values)
            {
                if (m.RefCompuMethod == this) { result.Add(m); }
            }
            return result;
        }
     

        public string getDescriptionAndAnnotation(bool addUserObjects, int maxLines)
        {
            // Passes this method's Description to the shared base overload.
            return getDescriptionAndAnnotation(Description, addUserObjects, maxLines);
        }
    }
}
