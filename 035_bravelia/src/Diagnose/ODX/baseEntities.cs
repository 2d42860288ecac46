/*
 * Models ODX communication parameters, units, coded types and computation scales as classes that
 * XmlSerializer maps from hyphenated element and attribute names. Deserializing fills the public
 * members, including raw IdRef and SnRef references. Separate buildRefs methods then pass those
 * references to an ODXRoot and store the results in XmlIgnore properties, so those properties stay
 * null until buildRefs runs on a loaded root. ExpandableObjectConverter and the Browsable and
 * ReadOnly attributes shape how objects show in a property grid. CompuRationalCoeffs.toPhysical
 * turns a raw number into a physical one from the stored coefficients.
 */
using System.Collections.Generic;

using System.Xml.Serialization;
using System;
using System.Reflection;
using System.Xml;
using System.ComponentModel;

namespace bravelia.Diagnose.ODX
{
    /// <summary>
    /// Top-level container of protocol stacks, parameters, data object properties and units; an
    /// array stays null when its XML wrapper element is absent.
    /// </summary>
    [TypeConverter(typeof(ExpandableObjectConverter))]
    public sealed class ComParamSpec : BaseDocInfoContainer
    {
        private ProtStack[] m_PROT_STACKS;
        private ComParam[] m_COMPARAMS;
        private DataObjectProp[] m_DATA_OBJECT_PROPS;
        private UnitSpec m_UNIT_SPEC;
        

        [XmlArray("PROT-STACKS")]
        [XmlArrayItem("PROT-STACK")]
        public ProtStack[] PROT_STACKS { get { return m_PROT_STACKS; } set { m_PROT_STACKS = value; } }

        /// <summary>
        /// With no XmlArray attribute the wrapper element takes the property name, so the COMPARAM
        /// items must sit inside an element named COMPARAMS.
        /// </summary>
        [XmlArrayItem("COMPARAM")]
        public ComParam[] COMPARAMS { get { return m_COMPARAMS; } set { m_COMPARAMS = value; } }

        [XmlArray("DATA-OBJECT-PROPS")]
        [XmlArrayItem("DATA-OBJECT-PROP")]
        public DataObjectProp[] DATA_OBJECT_PROPS { get { return m_DATA_OBJECT_PROPS; } set { m_DATA_OBJECT_PROPS = value; } }

        [XmlElement("UNIT-SPEC")]
        public UnitSpec UNIT_SPEC { get { return m_UNIT_SPEC; } set { m_UNIT_SPEC = value; } }
    }
    
    /// <summary>
    /// Attributes shared by simple and complex parameters; CPTYPE, CPUSAGE and PARAM_CLASS are kept
    /// as plain strings with no parsing.
    /// </summary>
    public abstract class ComParamBase : NamedDescId
    {
        private string m_CPTYPE;
        private string m_CPUSAGE;
        private int m_DISPLAY_LEVEL = 0;
        private string m_PARAM_CLASS;

        [XmlAttribute]
        public string CPTYPE { get { return m_CPTYPE; } set { m_CPTYPE = value; } }
        
        [XmlAttribute]
        public string CPUSAGE { get { return m_CPUSAGE; } set { m_CPUSAGE = value; } }

        /// <summary>
        /// DefaultValue 0 matches the field initializer, so a missing attribute reads as 0 and a
        /// level of 0 is left out when writing.
        /// </summary>
        [XmlAttribute("DISPLAY-LEVEL")]
        [DefaultValue(0)]
        public int DISPLAY_LEVEL { get { return m_DISPLAY_LEVEL; } set { m_DISPLAY_LEVEL = value; } }

        [XmlAttribute("PARAM-CLASS")]
        public string PARAM_CLASS { get { return m_PARAM_CLASS; } set { m_PARAM_CLASS = value; } }
    }

    [TypeConverter(typeof(ExpandableObjectConverter))]
    public sealed class ComParam : ComParamBase, ODXInterfaces.IODXRefBuilder
    {
        private string m_PHYSICAL_DEFAULT_VALUE;
        /// <summary>
        /// Reference as read from XML; buildRefs stores what it resolves to in DataObjectPropRef.
        /// </summary>
        [XmlElement("DATA-OBJECT-PROP-REF")] public IdRef DATA_OBJECT_PROP_REF;
        
        [XmlElement("PHYSICAL-DEFAULT-VALUE")]
        public string PHYSICAL_DEFAULT_VALUE { get { return m_PHYSICAL_DEFAULT_VALUE; } set { m_PHYSICAL_DEFAULT_VALUE = value; } }

        private DataObjectProp m_DataObjectPropRef;
        [XmlIgnore] public DataObjectProp DataObjectPropRef { get { return m_DataObjectPropRef; } set { m_DataObjectPropRef = value; } }
        /// <summary>
        /// Overwrites DataObjectPropRef with whatever resolveID returns for the stored reference,
        /// so call it on a root that already holds the target objects.
        /// </summary>
        public void buildRefs(ODXRoot odx)
        {
            this.DataObjectPropRef = odx.resolveID<DataObjectProp>(this.DATA_OBJECT_PROP_REF);
        }
    }

    /// <summary>
    /// XmlElement on COMPARAMS reads the COMPARAM items directly under this element, with no
    /// wrapper, unlike the container classes.
    /// </summary>
    [TypeConverter(typeof(ExpandableObjectConverter))]
    public sealed class ComplexComParam : ComParamBase
    {
        private bool m_ALLOW_MULTIPLE_VALUES;
        private ComParam[] m_COMPARAMS;


        [XmlAttribute("ALLOW-MULTIPLE-VALUES")]
        public bool ALLOW_MULTIPLE_VALUES { get { return m_ALLOW_MULTIPLE_VALUES; } set { m_ALLOW_MULTIPLE_VALUES = value; } }
        
        [XmlElement("COMPARAM")]
        public ComParam[] COMPARAMS { get { return m_COMPARAMS; } set { m_COMPARAMS = value; } }

    }

    /// <summary>
    /// Like ComParamSpec but adds a category and complex parameters; the same wrapper rules apply
    /// to its arrays.
    /// </summary>
    [TypeConverter(typeof(ExpandableObjectConverter))]
    public sealed class ComParamSubset : BaseDocInfoContainer
    {
        private string m_CATEGORY;
        private ComParam[] m_COMPARAMS;
        private ComplexComParam[] m_COMPLEX_COMPARAMS;
        private DataObjectProp[] m_DATA_OBJECT_PROPS;
        private UnitSpec m_UNIT_SPEC;

        /// <summary>
        /// ReadOnly only blocks editing in a property grid; the serializer still sets CATEGORY from
        /// XML.
        /// </summary>
        [XmlAttribute]
        [ReadOnly(true)]
        public string CATEGORY { get { return m_CATEGORY; } set { m_CATEGORY = value; } }

        

        /// <summary>
        /// As in ComParamSpec, the wrapper element is named COMPARAMS after the property.
        /// </summary>
        [XmlArrayItem("COMPARAM")]
        public ComParam[] COMPARAMS { get { return m_COMPARAMS; } set { m_COMPARAMS = value; } }

        /// <summary>
        /// The singular property name holds the whole array read from the COMPLEX-COMPARAMS
        /// wrapper.
        /// </summary>
        [XmlArray("COMPLEX-COMPARAMS")]
        [XmlArrayItem("COMPLEX-COMPARAM")]
        public ComplexComParam[] COMPLEX_COMPARAM { get { return m_COMPLEX_COMPARAMS; } set { m_COMPLEX_COMPARAMS = value; } }

        [XmlArray("DATA-OBJECT-PROPS")]
        [XmlArrayItem("DATA-OBJECT-PROP")]
        public DataObjectProp[] DATA_OBJECT_PROPS { get { return m_DATA_OBJECT_PROPS; } set { m_DATA_OBJECT_PROPS = value; } }

        [XmlElement("UNIT-SPEC")]
        public UnitSpec UNIT_SPEC { get { return m_UNIT_SPEC; } set { m_UNIT_SPEC = value; } }

    }

    /// <summary>
    /// These subclasses add no members; they differ from IdRef only in the XML type name they
    /// carry.
    /// </summary>
    [XmlType("PROTOCOL-REF")]
    public sealed class ProtocolRef: IdRef
    {

    }
    [XmlType("FUNCTIONAL-GROUP-REF")]
    public sealed class FunctionalGroupRef: IdRef
    {

    }
    [XmlType("ECU-SHARED-DATA-REF")]
    public sealed class EcuSharedDataRef: IdRef
    {

    }

    /// <summary>
    /// Being a struct, buildRefs sets DiagCommRef only on the storage it runs on; an element read
    /// out of a List is a copy, so the result must be written back to the list to persist.
    /// </summary>
    public struct NotInheritedDiagComm : ODXInterfaces.IODXRefBuilder
    {
        [XmlElement("DIAG-COMM-SNREF")] public SnRef DIAG_COMM_SNREF;

        private DiagService m_DiagCommRef;
        [XmlIgnore] public DiagService DiagCommRef { get { return m_DiagCommRef; } private set { m_DiagCommRef = value; } }

        public void buildRefs(ODXRoot odx)
        {
            // Reads odx.BASE_VARIANTS at call time, so it must run after the root's base variants
            // are loaded.
            this.DiagCommRef = odx.lookupService<DiagService>(odx.BASE_VARIANTS, this.DIAG_COMM_SNREF, true);
        }
    }

    /// <summary>
    /// Adds a list of NOT-INHERITED-DIAG-COMM entries, each resolving its own DiagService through
    /// its buildRefs.
    /// </summary>
    [XmlType("BASE-VARIANT-REF")]
    public sealed class BaseVariantRef : IdRef
    {
        private List<NotInheritedDiagComm> m_NOT_INHERITED_DIAG_COMMS;

        [XmlArray("NOT-INHERITED-DIAG-COMMS")]
        [XmlArrayItem("NOT-INHERITED-DIAG-COMM")]
        public List<NotInheritedDiagComm> NOT_INHERITED_DIAG_COMMS { get { return m_NOT_INHERITED_DIAG_COMMS; } set { m_NOT_INHERITED_DIAG_COMMS = value; } }
    }

    public sealed class FunctClass : NamedDescId, IComparable<FunctClass>
    {
        /// <summary>
        /// Orders by the text ToString returns, using string.CompareTo, so the order is
        /// culture-sensitive; a null other throws NullReferenceException.
        /// </summary>
        public int CompareTo(FunctClass other)
        {
            return this.ToString().CompareTo(other.ToString());
        }
    }

    /// <summary>
    /// Holds a unit's name and SI conversion values; PHYSICAL_DIMENSION_REF is resolved into the
    /// dimension object by buildRefs.
    /// </summary>
    [TypeConverter(typeof(ExpandableObjectConverter))]
    public class Unit : NamedDescId, ODXInterfaces.IODXRefBuilder
    {
        private string m_DISPLAY_NAME;
        private double m_FACTOR;
        private double m_OFFSET;
        [XmlElement("PHYSICAL-DIMENSION-REF")] public IdRef PHYSICAL_DIMENSION_REF;
        private PhysicalDimension m_PhysicalDimensionRef;

        #region Properties

        [XmlElement("DISPLAY-NAME")]
        public string DISPLAY_NAME { get { return m_DISPLAY_NAME; } set { m_DISPLAY_NAME = value; } }

        /// <summary>
        /// DefaultValue 0.0 means a factor of 0 is omitted on write, and a missing element reads
        /// back as 0.
        /// </summary>
        [XmlElement("FACTOR-SI-TO-UNIT")]
        [DefaultValue(default(double))]
        public double FACTOR { get { return m_FACTOR; } set { m_FACTOR = value; } }

        [XmlElement("OFFSET-SI-TO-UNIT")]
        [DefaultValue(default(double))]
        public double OFFSET { get { return m_OFFSET; } set { m_OFFSET = value; } }

        [XmlIgnore] public PhysicalDimension PhsyicalDimensionRef { get { return m_PhysicalDimensionRef; } private set { m_PhysicalDimensionRef = value; } }
        #endregion

        /// <summary>
        /// Replaces the dimension link with the result of resolveID, so repeated calls keep the
        /// latest lookup.
        /// </summary>
        public void buildRefs(ODXRoot odx)
        {
            this.PhsyicalDimensionRef = odx.resolveID<PhysicalDimension>(this.PHYSICAL_DIMENSION_REF);
        }

        public override string ToString()
        {
            // A display name wins for lists and grids; null or empty falls back to the NamedDescId
            // text.
            if(!string.IsNullOrEmpty(this.DISPLAY_NAME))
                return this.DISPLAY_NAME;
            return base.ToString();
        }
    }

    /// <summary>
    /// Base of the coded-type shapes below; each concrete subclass sets its XML type name, which
    /// ToString reports.
    /// </summary>
    [TypeConverter(typeof(ExpandableObjectConverter))]
    public abstract class DiagCodedTypeBase
    {
        private string m_BASE_TYPE_ENCODING;
        private BaseDataType m_BASE_DATA_TYPE;
      
        #region Properties
        [XmlAttribute("BASE-TYPE-ENCODING")]
        public string BASE_TYPE_ENCODING { get { return m_BASE_TYPE_ENCODING; } set { m_BASE_TYPE_ENCODING = value; } }

        [XmlAttribute("BASE-DATA-TYPE")]
        public BaseDataType BASE_DATA_TYPE { get { return m_BASE_DATA_TYPE; } set { m_BASE_DATA_TYPE = value; } }

        #endregion

        /// <summary>
        /// Example: a DiagCodedTypeStd returns "STANDARD-LENGTH-TYPE"; sealing keeps every subclass
        /// on this name lookup.
        /// </summary>
        public sealed override string ToString()
        {
            // The concrete type must carry an XmlTypeAttribute; other attributes are skipped.
            return ((XmlTypeAttribute)this.GetType().GetCustomAttributes(typeof(XmlTypeAttribute), false)[0]).TypeName;
        }
    }

    [XmlType("STANDARD-LENGTH-TYPE")]
    [TypeConverter(typeof(ExpandableObjectConverter))]
    public sealed class DiagCodedTypeStd : DiagCodedTypeBase
    {
        /// <summary>
        /// The initializer matches DefaultValue(true), so a missing attribute reads as big-endian
        /// true and true is not written.
        /// </summary>
        private bool m_IS_HIGHLOW_BYTE_ORDER = true;
        private ulong m_BIT_LENGTH = 0;

        [DefaultValue(true)]
        [XmlAttribute("IS-HIGHLOW-BYTE-ORDER")]
        public bool IS_HIGHLOW_BYTE_ORDER { get { return m_IS_HIGHLOW_BYTE_ORDER; } set { m_IS_HIGHLOW_BYTE_ORDER = value; } }

        /// <summary>
        /// The typed DefaultValue form yields a boxed ulong 0; a plain DefaultValue(0) would box an
        /// int, which never equals a ulong, so 0 would still be written.
        /// </summary>
        [DefaultValue(typeof(ulong), "0")]
        [XmlElement("BIT-LENGTH")]
        public ulong BIT_LENGTH { get { return m_BIT_LENGTH; } set { m_BIT_LENGTH = value; } }

    }

    [XmlType("MIN-MAX-LENGTH-TYPE")]
    [TypeConverter(typeof(ExpandableObjectConverter))]
    public sealed class DiagCodedTypeMinMax : DiagCodedTypeBase
    { 
        private TerminationType m_Termination;
        private bool m_IS_HIGHLOW_BYTE_ORDER = true;
        private int m_MAX_LENGTH;
        private int m_MIN_LENGTH;

        #region Properties

        /// <summary>
        /// String view of m_Termination for the XML attribute, hidden from the grid in favour of
        /// Termination.
        /// </summary>
        [XmlAttribute("TERMINATION")]
        [Browsable(false)]
        public string TERMINATION_ 
        {
            // Example: END_OF_PDU becomes "END-OF-PDU" and ZERO stays "ZERO".
            get { return this.m_Termination.ToString().Replace('_', '-'); }
            // TryParse is case-sensitive and on an unknown name sets the field to the default
            // member HEX_FF; a null value throws in Replace.
            set { Enum.TryParse<TerminationType>(value.Replace('-', '_'), out m_Termination); }
        }

        [XmlAttribute("IS-HIGHLOW-BYTE-ORDER")]
        [DefaultValue(true)]
        public bool IS_HIGHLOW_BYTE_ORDER { get { return m_IS_HIGHLOW_BYTE_ORDER; } set { m_IS_HIGHLOW_BYTE_ORDER = value; } }

        [XmlElement("MAX-LENGTH")]
        public int MAX_LENGTH { get { return m_MAX_LENGTH; } set { m_MAX_LENGTH = value; } }

        [XmlElement("MIN-LENGTH")]
        public int MIN_LENGTH { get { return m_MIN_LENGTH; } set { m_MIN_LENGTH = value; } }
        
        /// <summary>
        /// Typed access to the same field that TERMINATION_ reads and writes.
        /// </summary>
        [XmlIgnore] public TerminationType Termination { get { return m_Termination; } set { m_Termination = value; } }

        #endregion
    }

    /// <summary>
    /// Same members as DiagCodedTypeStd; only its XML type name, and so ToString, tells them apart.
    /// </summary>
    [TypeConverter(typeof(ExpandableObjectConverter))]
    [XmlType("LEADING-LENGTH-INFO-TYPE")]
    public sealed class DiagCodedTypeLL : DiagCodedTypeBase
    {
        private bool m_IS_HIGHLOW_BYTE_ORDER = true;
        private ulong m_BIT_LENGTH = 0;

        [DefaultValue(true)]
        [XmlAttribute("IS-HIGHLOW-BYTE-ORDER")]
        public bool IS_HIGHLOW_BYTE_ORDER { get { return m_IS_HIGHLOW_BYTE_ORDER; } set { m_IS_HIGHLOW_BYTE_ORDER = value; } }

        [DefaultValue(typeof(ulong), "0")]
        [XmlElement("BIT-LENGTH")]
        public ulong BIT_LENGTH { get { return m_BIT_LENGTH; } set { m_BIT_LENGTH = value; } }
    }

    [XmlType("PARAM-LENGTH-INFO-TYPE")]
    [TypeConverter(typeof(ExpandableObjectConverter))]
    public sealed class DiagCodedTypePL : DiagCodedTypeBase
    {
        private ParLength m_LengthKeyRef;

        [XmlElement("LENGTH-KEY-REF")] public IdRef LENGTH_KEY_REF;

        [XmlIgnore] public ParLength LengthKeyRef { get { return m_LengthKeyRef; } private set { m_LengthKeyRef = value; } }

        /// <summary>
        /// Stores the ParLength that resolveID finds for LENGTH_KEY_REF.
        /// </summary>
        public void buildRefs(ODXRoot odx)
        {
            this.LengthKeyRef = odx.resolveID<ParLength>(this.LENGTH_KEY_REF);
        }
    }

    #region Compu Base Classes
    /// <summary>
    /// Numerator and denominator coefficient lists used by toPhysical; either may be null when its
    /// element is absent.
    /// </summary>
    [TypeConverter(typeof(ExpandableObjectConverter))]
    public sealed class CompuRationalCoeffs
    {
        private string m_SHORT_LABEL;
        private double[] m_COMPU_NUMERATOR;
        private double[] m_COMPU_DENOMINATOR;

        [XmlElement("SHORT-LABEL")]
        public string SHORT_LABEL { get { return m_SHORT_LABEL; } set { m_SHORT_LABEL = value; } }

        [XmlArray("COMPU-NUMERATOR")]
        [XmlArrayItem("V", typeof(double))]
        public double[] NUMERATOR { get { return m_COMPU_NUMERATOR; } set { m_COMPU_NUMERATOR = value; } }

        [XmlArray("COMPU-DENOMINATOR")]
        [XmlArrayItem("V", typeof(double))]
        public double[] DENOMINATOR { get { return m_COMPU_DENOMINATOR; } set { m_COMPU_DENOMINATOR = value; } }

        /// <param name="rawValue">internal (decoded) value</param>
        public double toPhysical(double rawValue)
        {
            // A null NUMERATOR makes the length check false and skips this branch. Example:
            // NUMERATOR [10, 0.5], DENOMINATOR [2], raw 4 gives (10 + 0.5·4) / 2 = 6.
            if (this.NUMERATOR?.Length == 2) // linear conversion
            {
                double linear = this.NUMERATOR[0] + this.NUMERATOR[1] * rawValue;
                // With no denominator values the linear result is returned undivided.
                return this.DENOMINATOR?.Length > 0 ? linear / this.DENOMINATOR[0] : linear;
            }
            else if (this.NUMERATOR?.Length == 3 && this.DENOMINATOR?.Length == 3) // quadratic polynomial
            {
                // Builds a, b and c by weighting each denominator term by the raw value and
                // subtracting the matching numerator term.
                try
                {
                    double a = this.DENOMINATOR[0] * rawValue - this.NUMERATOR[0];
                    double b = this.DENOMINATOR[1] * rawValue - this.NUMERATOR[1];
                    double c = this.DENOMINATOR[2] * rawValue - this.NUMERATOR[2];
                    //Calculates the discriminant (b squared - 4 times a times c)
                    if (a != 0 && !double.IsNaN(a) && !double.IsInfinity(a))
                    {
                        // Math.Sqrt of a negative value returns NaN instead of throwing, so a
                        // negative discriminant makes the result NaN.
                        double discriminant = Math.Sqrt(b * b - 4 * a * c);
                        double twoA = 2 * a;
                        double pos = (-b + discriminant) / twoA;
                        return pos;
                    }
                    // Used when a is zero, NaN or infinite; a b of zero gives an infinity or NaN
                    // rather than an exception.
                    return -c / b;
                }
                catch { }
            }
            // Any other coefficient count, including null arrays, returns the raw value unchanged.
            return rawValue;
        }
    }
    #endregion

    /// <summary>
    /// One scale entry; the inherited limits come from LimitBase, with either constant values or
    /// rational coefficients attached.
    /// </summary>
    [TypeConverter(typeof(ExpandableObjectConverter))]
    public sealed class CompuScale : LimitBase
    {
        private string m_SHORT_LABEL;
        private object[] m_COMPU_INVERSE_VALUE;
        private object[] m_COMPU_CONST;
        private CompuRationalCoeffs m_COMPU_RATIONAL_COEFFS;

        #region Properties

        [XmlElement("SHORT-LABEL")]
        public string SHORT_LABEL { get { return m_SHORT_LABEL; } set { m_SHORT_LABEL = value; } }


        /// <summary>
        /// Items may be doubles from V or strings from VT mixed in one array, so readers must check
        /// each element's type.
        /// </summary>
        [XmlArray("COMPU-INVERSE-VALUE")]
        [XmlArrayItem("V", typeof(double))]
        [XmlArrayItem("VT", typeof(string))]
        public object[] COMPU_INVERSE_VALUE { get { return m_COMPU_INVERSE_VALUE; } set { m_COMPU_INVERSE_VALUE = value; } }
        
        [XmlArray("COMPU-CONST")]
        [XmlArrayItem("V", typeof(double))]
        [XmlArrayItem("VT", typeof(string))]
        public object[] COMPU_CONST { get { return m_COMPU_CONST; } set { m_COMPU_CONST = value; } }


        /// <summary>
        /// Null when the scale carries no COMPU-RATIONAL-COEFFS element; toPhysical is called on
        /// this object.
        /// </summary>
        [XmlElement("COMPU-RATIONAL-COEFFS")]
        public CompuRationalCoeffs COMPU_RATIONAL_COEFFS { get { return m_COMPU_RATIONAL_COEFFS; } set { m_COMPU_RATIONAL_COEFFS = value; } }

        #endregion
    }

    /// <summary>
    /// Wraps the list of scales read from the COMPU-SCALES element; the array is null when that
    /// element is absent.
    /// </summary>
    [TypeConverter(typeof(ExpandableObjectConverter))]
    public sealed class CompuInternalToPhys
    {
        private CompuScale[] m_COMPU_SCALES;

        [Description("Valid for non-identity compu methods.")]
        [XmlArray("COMPU-SCALES")]
        [XmlArrayItem("COMPU-SCALE")]
        public CompuScale[] COMPU_SCALES { get { return m_COMPU_SCALES; } set { m_COMPU_SCALES = value; } } 
    }
}
