using System.Collections.Generic;
using System.ComponentModel;
using System.Windows.Forms;

namespace bravelia.ASAP2
{
    //**********************************************************************

    /// <summary>
    /// Types of A2L records
    /// </summary>
    public enum A2LType
    {
        /// <summary>
        /// Members carry implicit values from 0 upward in declaration order, so UNSUPPORTED is 0
        /// and is what default(A2LType) yields. Inserting a member shifts the value of every later
        /// one, which matters wherever these values are stored or compared as integers. Add new
        /// kinds at the end.
        /// </summary>
        UNSUPPORTED,
        /// <summary>
		/// PROJECT
		/// </summary>
		PROJECT,
        /// <summary>
		/// HEADER
		/// </summary>
		HEADER,
        /// <summary>
		/// MODULE
		/// </summary>
		MODULE,
        /// <summary>
		/// A2ML
		/// </summary>
		A2ML,
        /// <summary>
        /// MOD_PAR
        /// </summary>
        MOD_PAR,
        /// <summary>
		/// MEMORY_LAYOUT
		/// </summary>
		MEMORY_LAYOUT,
        /// <summary>
		/// IF_DATA
		/// </summary>
		IF_DATA,
        /// <summary>
		/// MOD_COMMON
		/// </summary>
		MOD_COMMON,
        /// <summary>
		/// AXIS_PTS
		/// </summary>
		AXIS_PTS,
        /// <summary>
		/// CHARACTERISTIC
		/// </summary>
		CHARACTERISTIC,
        /// <summary>
        /// AXIS_DESCR
        /// </summary>
        AXIS_DESCR,
        /// <summary>
		/// MEASUREMENT
		/// </summary>
		MEASUREMENT,
        /// <summary>
		/// FUNCTION
		/// </summary>
		FUNCTION,
        /// <summary>
		/// GROUP
		/// </summary>
		GROUP,
        /// <summary>
		/// DEF_CHARACTERISTIC
		/// </summary>
		DEF_CHARACTERISTIC,
        /// <summary>
		/// REF_CHARACTERISTIC
		/// </summary>
		REF_CHARACTERISTIC,
        /// <summary>
		/// REF_MEASUREMENT
		/// </summary>
		REF_MEASUREMENT,
        /// <summary>
		/// REF_GROUP
		/// </summary>
		REF_GROUP,
        /// <summary>
		/// IN_MEASUREMENT
		/// </summary>
		IN_MEASUREMENT,
        /// <summary>
		/// OUT_MEASUREMENT
		/// </summary>
		OUT_MEASUREMENT,
        /// <summary>
        /// LOC_MEASUREMENT
        /// </summary>
        LOC_MEASUREMENT,
        /// <summary>
		/// SUB_FUNCTION
		/// </summary>
		SUB_FUNCTION,
        /// <summary>
		/// FUNCTION_LIST
		/// </summary>
		FUNCTION_LIST,
        /// <summary>
		/// SUB_GROUP
		/// </summary>
		SUB_GROUP,
        /// <summary>
		/// COMPU_METHOD
		/// </summary>
		COMPU_METHOD,
        /// <summary>
		/// COMPU_VTAB_RANGE
		/// </summary>
		COMPU_VTAB_RANGE,
        /// <summary>
		/// COMPU_VTAB
		/// </summary>
		COMPU_VTAB,
        /// <summary>
		/// RECORD_LAYOUT
		/// </summary>
		RECORD_LAYOUT,
        /// <summary>
		/// CALIBRATION_METHOD
		/// </summary>
		CALIBRATION_METHOD,
        /// <summary>
		/// CALIBRATION_HANDLE
		/// </summary>
		CALIBRATION_HANDLE,
        /// <summary>
		/// MEMORY_SEGMENT
		/// </summary>
		MEMORY_SEGMENT,
        /// <summary>
		/// ANNOTATION
		/// </summary>
		ANNOTATION,
        /// <summary>
		/// ANNOTATION_TEXT
		/// </summary>
		ANNOTATION_TEXT,
        /// <summary>
		/// COMPU_TAB
		/// </summary>
		COMPU_TAB,
        /// <summary>
		/// FORMULA
		/// </summary>
		FORMULA,
        /// <summary>
		/// FIX_AXIS_PAR_LIST
		/// </summary>
		FIX_AXIS_PAR_LIST,
        /// <summary>
        /// FRAME
        /// </summary>
        FRAME,
        /// <summary>
		/// DEPENDENT_CHARACTERISTIC
		/// </summary>
		DEPENDENT_CHARACTERISTIC,
        /// <summary>
		/// VIRTUAL_CHARACTERISTIC
		/// </summary>
		VIRTUAL_CHARACTERISTIC,
        /// <summary>
		/// UNIT
		/// </summary>
		UNIT,
        /// <summary>
		/// USER_RIGHTS
		/// </summary>
		USER_RIGHTS,
        /// <summary>
		/// VIRTUAL
		/// </summary>
		VIRTUAL,
        /// <summary>
		/// VAR_CRITERION
		/// </summary>
		VAR_CRITERION,
        /// <summary>
		/// VAR_CHARACTERISTIC
		/// </summary>
		VAR_CHARACTERISTIC,
        /// <summary>
		/// VAR_ADDRESS
		/// </summary>
		VAR_ADDRESS,
        /// <summary>
        /// VAR_FORBIDDEN_COMB
        /// </summary>
        VAR_FORBIDDEN_COMB,
        /// <summary>
        /// BIT_OPERATION
        /// </summary>
        BIT_OPERATION,
        /// <summary>
		/// VARIANT_CODING
		/// </summary>
		VARIANT_CODING,
        /// <summary>
		/// BLOB
		/// </summary>
		BLOB,
        /// <summary>
		/// INSTANCE
		/// </summary>
		INSTANCE,
        /// <summary>
		/// TYPEDEF_STRUCTURE
		/// </summary>
		TYPEDEF_STRUCTURE,
        /// <summary>
		/// TYPEDEF_BLOB
		/// </summary>
		TYPEDEF_BLOB,
        /// <summary>
		/// TYPEDEF_MEASUREMENT
		/// </summary>
		TYPEDEF_MEASUREMENT,
        /// <summary>
		/// TYPEDEF_AXIS
		/// </summary>
		TYPEDEF_AXIS,
        /// <summary>
		/// TYPEDEF_CHARACTERISTIC
		/// </summary>
		TYPEDEF_CHARACTERISTIC,
        /// <summary>
		/// STRUCTURE_COMPONENT
		/// </summary>
		STRUCTURE_COMPONENT,
        /// <summary>
		/// OVERWRITE
		/// </summary>
		OVERWRITE,
        /// <summary>
		/// TRANSFORMER
		/// </summary>
		TRANSFORMER,
        /// <summary>
		/// TRANSFORMER_IN_OBJECTS
		/// </summary>
		TRANSFORMER_IN_OBJECTS,
        /// <summary>
		/// TRANSFORMER_OUT_OBJECTS
		/// </summary>
		TRANSFORMER_OUT_OBJECTS,
        /// <summary>
		/// AR_COMPONENT
		/// </summary>
		AR_COMPONENT,
        /// <summary>
        /// DAQ_LIST_CAN_ID
        /// </summary>
        DAQ_LIST_CAN_ID,
        /// <summary>
        /// DEFINED_PAGES
        /// </summary>
        DEFINED_PAGES,
        /// <summary>
        /// CAN_PARAM
        /// </summary>
        CAN_PARAM,
        /// <summary>
		/// CHECKSUM_PARAM
		/// </summary>
		CHECKSUM_PARAM,
        /// <summary>
        /// TP_BLOB
        /// </summary>
        TP_BLOB,
        /// <summary>
        /// SEED_KEY
        /// </summary>
        SEED_KEY,
        /// <summary>
		/// SET_TYPE
		/// </summary>
		SET_TYPE,
        /// <summary>
        /// SOURCE
        /// </summary>
        SOURCE,
        /// <summary>
        /// RASTER
        /// </summary>
        RASTER,
        /// <summary>
        /// EVENT_GROUP
        /// </summary>
        EVENT_GROUP,
        /// <summary>
        /// QP_BLOB
        /// </summary>
        QP_BLOB,
        /// <summary>
        /// DP_BLOB
        /// </summary>
        DP_BLOB,
        /// <summary>
        /// KP_BLOB
        /// </summary>
        KP_BLOB,
        /// <summary>
        /// K_LINE
        /// </summary>
        K_LINE,
        /// <summary>
        /// CAN
        /// </summary>
        CAN,
        /// <summary>
        /// ADDRESS
        /// </summary>
        ADDRESS,
        /// <summary>
        /// NETWORK_LIMITS
        /// </summary>
        NETWORK_LIMITS,
        /// <summary>
        /// TIME_DEF
        /// </summary>
        TIME_DEF,
        /// <summary>
        /// COPY
        /// </summary>
        COPY,
        /// <summary>
        /// FLASH_COPY
        /// </summary>
        FLASH_COPY,
        /// <summary>
        /// FLASH
        /// </summary>
        FLASH,
        /// <summary>
        /// DIAG_BAUD
        /// </summary>
        DIAG_BAUD,
        /// <summary>
        /// PAGE_SWITCH
        /// </summary>
        PAGE_SWITCH,
        /// <summary>
        /// ROUTINE_PARA
        /// </summary>
        ROUTINE_PARA,
        /// <summary>
        /// DATA_ADDRESS
        /// </summary>
        DATA_ADDRESS,
        /// <summary>
        /// EVENT_CAN_ID_LIST
        /// </summary>
        EVENT_CAN_ID_LIST,
        /// <summary>
        /// CAN_FD
        /// </summary>
        CAN_FD,
        /// <summary>
        /// PROTOCOL_LAYER
        /// </summary>
        PROTOCOL_LAYER,
        /// <summary>
        /// SEGMENT
        /// </summary>
        SEGMENT,
        /// <summary>
        /// CHECKSUM
        /// </summary>
        CHECKSUM,
        /// <summary>
        /// PAGE
        /// </summary>
        PAGE,
        /// <summary>
        /// ADDRESS_MAPPING
        /// </summary>
        ADDRESS_MAPPING,
        /// <summary>
        /// DAQ
        /// </summary>
        DAQ,
        /// <summary>
        /// STIM
        /// </summary>
        STIM,
        /// <summary>
        /// DAQ_LIST
        /// </summary>
        DAQ_LIST,
        /// <summary>
        /// EVENT
        /// </summary>
        EVENT,
        /// <summary>
        /// DAQ_EVENT
        /// </summary>
        DAQ_EVENT,
        /// <summary>
        /// AVAILABLE_EVENT_LIST
        /// </summary>
        AVAILABLE_EVENT_LIST,
        /// <summary>
        /// DEFAULT_EVENT_LIST
        /// </summary>
        DEFAULT_EVENT_LIST,
        /// <summary>
        /// CONSISTENCY_EVENT_LIST
        /// </summary>
        CONSISTENCY_EVENT_LIST,
        /// <summary>
        /// TIMESTAMP_SUPPORTED
        /// </summary>
        TIMESTAMP_SUPPORTED,
        /// <summary>
        /// PAG
        /// </summary>
        PAG,
        /// <summary>
        /// PGM
        /// </summary>
        PGM,
        /// <summary>
        /// SECTOR
        /// </summary>
        SECTOR,
        /// <summary>
        /// XCP_ON_UDP_IP
        /// </summary>
        XCP_ON_UDP_IP,
        /// <summary>
        /// XCP_ON_TCP_IP
        /// </summary>
        XCP_ON_TCP_IP,
        /// <summary>
        /// XCP_ON_CAN
        /// </summary>
        XCP_ON_CAN,
        /// <summary>
        /// TIME_CORRELATION
        /// </summary>
        TIME_CORRELATION,
        /// <summary>
        /// CLOCK
        /// </summary>
        CLOCK,
        /// <summary>
        /// TIMESTAMP_CHARACTERIZATION
        /// </summary>
        TIMESTAMP_CHARACTERIZATION,
        /// <summary>
        /// PREDEFINED
        /// </summary>
        PREDEFINED,
        /// <summary>
        /// ODT
        /// </summary>
        ODT,
        /// <summary>
        /// ECU_STATES
        /// </summary>
        ECU_STATES,
        /// <summary>
        /// STATE
        /// </summary>
        STATE,
        /// <summary>
        /// MEMORY_ACCESS
        /// </summary>
        MEMORY_ACCESS,
        /// <summary>
        /// DAQ_MEMORY_CONSUMPTION
        /// </summary>
        DAQ_MEMORY_CONSUMPTION,
        /// <summary>
        /// MIN_CYCLE_TIME
        /// </summary>
        MIN_CYCLE_TIME,
        /// <summary>
        /// BUFFER_RESERVE
        /// </summary>
        BUFFER_RESERVE,
        /// <summary>
        /// BUFFER_RESERVE_EVENT
        /// </summary>
        BUFFER_RESERVE_EVENT,
        /// <summary>
        /// DAQ_PACKED_MODE
        /// </summary>
        DAQ_PACKED_MODE,
        /// <summary>
        /// CPU_LOAD_CONSUMPTION_DAQ
        /// </summary>
        CPU_LOAD_CONSUMPTION_DAQ,
        /// <summary>
        /// CPU_LOAD_CONSUMPTION_STIM
        /// </summary>
        CPU_LOAD_CONSUMPTION_STIM,
        /// <summary>
        /// CPU_LOAD_CONSUMPTION_QUEUE
        /// </summary>
        CPU_LOAD_CONSUMPTION_QUEUE,
        /// <summary>
        /// CPU_LOAD_CONSUMPTION_QUEUE_STIM
        /// </summary>
        CPU_LOAD_CONSUMPTION_QUEUE_STIM,
        /// <summary>
        /// ODT_ENTRY_SIZE_FACTOR_TABLE
        /// </summary>
        ODT_ENTRY_SIZE_FACTOR_TABLE,
        /// <summary>
        /// CORE_LOAD_MAX
        /// </summary>
        CORE_LOAD_MAX,
        /// <summary>
        /// CORE_LOAD_EP
        /// </summary>
        CORE_LOAD_EP,
        /// <summary>
        /// XCP_ON_USB
        /// </summary>
        XCP_ON_USB,
        /// <summary>
        /// DAQ_LIST_USB_ENDPOINT
        /// </summary>
        DAQ_LIST_USB_ENDPOINT,
        /// <summary>
        /// OUT_EP_CMD_STIM
        /// </summary>
        OUT_EP_CMD_STIM,
        /// <summary>
        /// OUT_EP_ONLY_STIM
        /// </summary>
        OUT_EP_ONLY_STIM,
        /// <summary>
        /// IN_EP_ONLY_DAQ
        /// </summary>
        IN_EP_ONLY_DAQ,
        /// <summary>
        /// IN_EP_ONLY_EVSERV
        /// </summary>
        IN_EP_ONLY_EVSERV,
        /// <summary>
        /// IN_EP_RESERR_DAQ_EVSERV
        /// </summary>
        IN_EP_RESERR_DAQ_EVSERV,
        /// <summary>
        /// XCP_ON_SxI
        /// </summary>
        XCP_ON_SxI,
        /// <summary>
        /// FRAMING
        /// </summary>
        FRAMING,
        /// <summary>
        /// CANAPE_EXT
        /// </summary>
        CANAPE_EXT,
        /// <summary>
        /// CANAPE_ADDRESS_UPDATE
        /// </summary>
        CANAPE_ADDRESS_UPDATE,
        /// <summary>
        /// MAP_SYMBOL
        /// </summary>
        MAP_SYMBOL
    }


    //**********************************************************************

    /// <summary>
    /// This enum allows you to specify the endianess of the target CPU:
    /// <list type="bullet">
    /// <listheader>Valid arguments are:</listheader>
    /// <item>DIRECT = Big-Endianness (e.g. Motorola HC08)</item>
    /// <item>PBYTE = Little-Endianness (e.g. Intel 486/Pentium)</item>
    /// <item>PWORD = PowerPC</item>
    /// <item>PLONG = 32 bit CPU </item>
    /// <item>PLONGLONG = Potomac</item>
    /// </list>
    /// </summary>
    public enum ADDR_TYPE
    {
        /// <summary>
        /// DIRECT is 0 and is therefore the value of an unset field. The five members are numbered
        /// 0 to 4 in order, so reordering them changes stored integers.
        /// </summary>
        DIRECT,
        PBYTE,
        PWORD,
        PLONG,
        PLONGLONG
    }
    //**********************************************************************

    /// <summary>
    /// This enum defines the axis type used:
    /// <list type="bullet">
    /// <listheader>Valid arguments are:</listheader>
    /// <item>STD_AXIS = Standard-Input axes, these axes values are fixed in  the ECU</item>
    /// <item>FIX_AXIS = uses algorithm to calculate input values</item>
    /// <item>COM_AXIS = A axis shared with other CHARACTERISTICs (needs the 'AXIS_DESCR')</item>
    /// <item>RES_AXIS = An axis that is currently not needed</item>
    /// <item>CURVE_AXIS = An axis that is shared with other CHARATERISTICs (either 'VAL_BLK', 'MAP', 'CUBOID', 'CUBE_4' or 'CUBE_5')</item>
    /// </list>
    /// </summary>
    public enum AXIS_TYPE
    {
        /// <summary>
        /// STD_AXIS is 0, so an AXIS_TYPE field that was never assigned reads as a standard axis.
        /// There is no NotSet member.
        /// </summary>
        STD_AXIS,
        FIX_AXIS,
        COM_AXIS,
        RES_AXIS,
        CURVE_AXIS
    }
    //**********************************************************************

    /// <summary>
    /// Selects the axis of a characteristic value
    /// </summary>
    public enum AxisValueType
    {
        /// <summary>
        /// The leading underscores are needed because a C# identifier cannot start with a digit.
        /// Values run from XAxis = 0 to _5Axis = 4.
        /// </summary>
        XAxis,
        YAxis,
        ZAxis,
        _4Axis,
        _5Axis
    }
    //**********************************************************************

    /// <summary>
    /// This enum allows you to specify the shift operation:
    /// <list type="bullet">
    /// <listheader>Valid arguments are:</listheader>
    /// <item>RIGHT_SHIFT</item>
    /// <item>LEFT_SHIFT</item>
    /// </list>
    /// </summary>
    public enum BITOPERATION_TYPE
    {
        /// <summary>
        /// NotSet
        /// </summary>
        NotSet,
        /// <summary>
        /// RIGHT_SHIFT
        /// </summary>
        RIGHT_SHIFT,
        /// <summary>
        /// LEFT_SHIFT
        /// </summary>
        LEFT_SHIFT
    }
    //**********************************************************************

    /// <summary>
    /// This enum allows you to specify the calibration access:
    /// <list type="bullet">
    /// <listheader>Valid arguments are:</listheader>
    /// <item>CALIBRATION</item>
    /// <item>NO_CALIBRATION</item>
    /// <item>NOT_IN_MCD_SYSTEM</item>
    /// <item>OFFLINE_CALIBRATION</item>
    /// </list>
    /// </summary>
    public enum CALIBRATION_ACCESS
    {
        /// <summary>
        /// NotSet is 0, so a field left at its default is distinguishable from an explicit
        /// CALIBRATION, which is 1.
        /// </summary>
        NotSet,
        CALIBRATION,
        NO_CALIBRATION,
        NOT_IN_MCD_SYSTEM,
        OFFLINE_CALIBRATION
    }

    //**********************************************************************

    [System.Flags]
    public enum CHAR_TYPE
    {
        /// <summary>
        /// NotSet
        /// </summary>
        NotSet = 0,
        /// <summary>
        /// VALUE
        /// </summary>
        [Description("Single value")]
        VALUE = 1,
        /// <summary>
        /// ASCII
        /// </summary>
        [Description("ASCII value")]
        ASCII = 2,
        /// <summary>
        /// VAL_BLK
        /// </summary>
        [Description("Value block")]
        VAL_BLK = 4,
        /// <summary>
        /// CURVE
        /// </summary>
        [Description("Curve value")]
        CURVE = 8,
        /// <summary>
        /// MAP
        /// </summary>
        [Description("Map value")]
        MAP = 16,
        /// <summary>
        /// CUBOID
        /// </summary>
        [Description("Cuboid value")]
        CUBOID = 32,
        /// <summary>
        /// CUBE_4
        /// </summary>
        [Description("Cube (4 axes) value")]
        CUBE_4 = 64,
        /// <summary>
        /// CUBE_5
        /// </summary>
        [Description("Cube (5 axes) value")]
        CUBE_5 = 128
    }

    //**********************************************************************

    /// <summary>
    /// This enum allows you to specify the computation method type(s):
    /// <list type="bullet">
    /// <listheader>Valid arguments are:</listheader>
    /// <item>IDENTICAL</item>
    /// <item>FORM = formula (computed by 2 parameters)</item>
    /// <item>LINEAR = Value = Gradient * Int + Offset</item>
    /// <item>RAT_FUNC = Rational function with parameters a, b, c, d, e and f</item>
    /// <item>TAB_INTP = interpolated numeric table</item>
    /// <item>TAB_NOINTP = non interpolated numeric table</item>
    /// <item>TAB_VERB = verbal table</item>
    /// </list>
    /// </summary>
    public enum CONVERSION_TYPE
    {
        /// <summary>
        /// IDENTICAL
        /// </summary>
        [Description("No conversion")]
        IDENTICAL,
        /// <summary>
        /// FORM
        /// </summary>
        [Description("Formula")]
        FORM,
        /// <summary>
        /// LINEAR
        /// </summary>
        [Description("Linear function")]
        LINEAR,
        /// <summary>
        /// RAT_FUNC
        /// </summary>
        [Description("Rational function")]
        RAT_FUNC,
        /// <summary>
        /// TAB_INTP
        /// </summary>
        [Description("Numeric table (interpolated)")]
        TAB_INTP,
        /// <summary>
        /// TAB_NOINTP
        /// </summary>
        [Description("Numeric table")]
        TAB_NOINTP,
        /// <summary>
        /// TAB_VERB
        /// </summary>
        [Description("String table")]
        TAB_VERB
    }

    //**********************************************************************

    /// <summary>
    /// Checksum calculation types
    /// </summary>
    public enum ChecksumType : byte
    {
        /// <summary>
        /// The enum is byte-backed, so every member must stay within 0 to 255; the thirteen members
        /// use 0 to 12. NotSet at 0 marks a checksum that was not configured.
        /// </summary>
        NotSet,
        ADD_11,
        ADD_12,
        ADD_14,
        CRC_8,
        CRC_16,
        CRC_32,
        CRC_2_16,
        ADD_22,
        ADD_24,
        ADD_44,
        USER_DEFINED,
        /// <summary>
        /// Enum.Parse and ToString use the identifier, so renaming this member changes any text
        /// form already written. The stored number, 12, stays the same.
        /// </summary>
        CRC_16_CITT
    }



    //**********************************************************************

    /// <summary>
    /// This enum allows you to specify the DAQ/Event type(s):
    /// <list type="bullet">
    /// <listheader>Valid arguments are:</listheader>
    /// <item>XCP = XCP on any network</item>
    /// <item>CCP = CCP, also for XCP==CCP</item>
    /// <item>None = ignore this DAQ/EVENT</item>
    /// </list>
    /// </summary>
    public enum DAQEventType
    {
        /// <summary>
        /// None
        /// </summary>
        None,
        /// <summary>
        /// XCP
        /// </summary>
        XCP,
        /// <summary>
        /// CCP
        /// </summary>
        CCP,
    }
    //**********************************************************************

    /// <summary>
    /// This enum defines the data size
    /// <list type="bullet">
    /// <listheader>Valid arguments are:</listheader>
    /// <item>BYTE = 8 bit data</item>
    /// <item>WORD = 16 bit data</item>
    /// <item>LONG = 32 bit data</item>
    /// </list>
    /// </summary>
    public enum DATA_SIZE
    {
        /// <summary>
        /// BYTE is 0, so a DATA_SIZE field that was never set reads as 8-bit data.
        /// </summary>
        BYTE,
        WORD,
        LONG
    }
    //**********************************************************************

    /// <summary>
    /// This enum allows you to specify the deposit mode:
    /// <list type="bullet">
    /// <listheader>Valid arguments are:</listheader>
    /// <item>ABSOLUTE = values are deposited with absolute addresses</item>
    /// <item>DIFFERENCE = values are deposited by deltas to previous address</item>
    /// </list>
    /// </summary>
    public enum DEPOSIT_TYPE
    {
        /// <summary>
        /// NotSet
        /// </summary>
        NotSet,
        /// <summary>
        /// ABSOLUTE
        /// </summary>
        ABSOLUTE,
        /// <summary>
        /// DIFFERENCE
        /// </summary>
        DIFFERENCE
    }

    /// <summary>
    /// This enum allows you to specify ECUPage:
    /// <list type="bullet">
    /// <listheader>Valid arguments are:</listheader>
    /// <item>FLASH = 0x00 flash/eeprom page</item>
    /// <item>RAM = 0x01 ram page</item>
    /// </list>
    /// </summary>
    public enum ECUPage : byte
    {
        /// <summary>
        /// FLASH
        /// </summary>
        [Description("FLASH page")]
        Flash = 0x00,
        /// <summary>
        /// RAM (0x01)
        /// </summary>
        [Description("RAM page")]
        RAM = 0x01,
        /// <summary>
        /// NotSet
        /// </summary>
        NotSet = 0xff
    };

    /// <summary>
    /// There is no NotSet member: ASCII is 0 and is what an unassigned field holds. The trailing
    /// comma after UTF32 is allowed by C# and adds no member.
    /// </summary>
    public enum EncodingType
    {
        ASCII,
        UTF8,
        UTF16,
        UTF32,

    }

    //**********************************************************************

    /// <summary>
    /// Object with a name, a description and a display name
    /// </summary>
    public interface IA2LDescription
    {
        string Name { get; }
        string Description { get; }
        string DisplayName { get; }
        string getDescriptionAndAnnotation(bool addUserObjects, int maxLines);
    }

    /// <summary>
    /// Object located in ECU memory
    /// </summary>
    public interface IA2LMemory
    {
        /// <summary>
        /// Address and Size are 32-bit unsigned, so an object must lie within the 4 GiB address
        /// space. Address + Size wraps past 0xFFFFFFFF in unchecked arithmetic for an object ending
        /// at the top of memory.
        /// </summary>
        uint Address { get; }
        uint Size { get; }
        /// <summary>
        /// Offsets is the only member here with a setter. Address and Size cannot be changed
        /// through this interface.
        /// </summary>
        int[] Offsets { get; set; }
        string toUserDescriptrion();
        bool contains(uint address);
        bool IsReadOnly { get; }
    }

    /// <summary>
    /// Value of a characteristic
    /// </summary>
    public interface ICharValue : System.IComparable<ICharValue>
    {
        /// <summary>
        /// Characteristic is settable, so one value object can be rebound to another layout
        /// reference. CompareTo comes from IComparable&lt;ICharValue&gt; and lets List.Sort order
        /// values.
        /// </summary>
        A2LRECORD_LAYOUT_REF Characteristic { get; set; }
        CHAR_TYPE CharType { get; }
        bravelia.Helpers.ValueObjectFormat ValueFormat { get; set; }
        /// <summary>
        /// Value is typed object, so callers must cast it. The concrete type is chosen by the
        /// implementation, not by this interface.
        /// </summary>
        object Value { get; set; }
        /// <summary>
        /// AxisValue is a jagged array, so each inner array is a separate object that may differ in
        /// length or be null.
        /// </summary>
        double[][] AxisValue { get; set; }
        int[] DecimalCountAxis { get; set; }
        string[] UnitAxis { get; set; }
        int DecimalCount { get; set; }
        string Unit { get; set; }
        /// <summary>
        /// The increment methods come in three shapes: the whole value, a set of positions given as
        /// int[] (one int[] per position), and positions along one axis given as plain ints.
        /// criterionValues is optional and arrives as null when omitted.
        /// </summary>
        bool increment(IDataFile dataFile, int count, IList<string> criterionValues = null);
        bool increment(IDataFile dataFile, int count, IEnumerable<int[]> indexes, IList<string> criterionValues = null);
        /// <summary>
        /// The axis overload takes IEnumerable&lt;int&gt; because a position on a single axis needs
        /// only one index. The AxisValueType argument picks which axis.
        /// </summary>
        bool increment(IDataFile dataFile, AxisValueType axis, int count, IEnumerable<int> indexes, IList<string> criterionValues = null);
        /// <summary>
        /// The decrement overloads mirror the increment overloads one for one. Keep the two sets in
        /// step when a signature changes.
        /// </summary>
        bool decrement(IDataFile dataFile, int count, IList<string> criterionValues = null);
        bool decrement(IDataFile dataFile, int count, IEnumerable<int[]> indexes, IList<string> criterionValues = null);
        bool decrement(IDataFile dataFile, AxisValueType axis, int count, IEnumerable<int> indexes, IList<string> criterionValues = null);
        string toSingleValue(bool forceFmt = true);
        string toSingleValue(int x, int y, int z, bool forceFmt = true);
        T getFncValue<T>();
        double getFncValue();
        double getFncValue(int x, int y, int z);
        /// <summary>
        /// setFncValue has the same two shapes as getFncValue, so a value written at (x, y, z) is
        /// read back with the same three indexes.
        /// </summary>
        void setFncValue(double value);
        void setFncValue(double value, int x, int y, int z);
        /// <summary>
        /// The result is an IEnumerable, so enumerating it twice may run the enumeration twice.
        /// Call ToList when it is needed more than once.
        /// </summary>
        IEnumerable<double> GetFncValuesEnumerator();
        /// <summary>
        /// The clipboard methods take WinForms DataGridViewSelectedCellCollection, which ties this
        /// interface to System.Windows.Forms.
        /// </summary>
        string toClipboardFormat(DataGridViewSelectedCellCollection srcCells);
        /// <summary>
        /// pasteClipboardStringTest takes no IDataFile, so it returns a PasteResult without any
        /// data file involved. The real paste receives the file.
        /// </summary>
        PasteResult pasteClipboardString(string cbString, IDataFile dataFile, DataGridViewSelectedCellCollection targetCells);
        PasteResult pasteClipboardStringTest(string cbString, DataGridViewSelectedCellCollection targetCells);
        /// <summary>
        /// There are two delegate shapes. ModifyFuncByValue gets an operand and a percent flag;
        /// ModifyFunc gets the layout reference. Each shape comes with and without an index list.
        /// </summary>
        void modifyValue(double newValue, bool treatValueAsPercent, ModifyFuncByValue modifyFunc);
        void modifyValue(double newValue, bool treatValueAsPercent, ModifyFuncByValue modifyFunc, IEnumerable<int[]> indexes);
        void modifyValue(ModifyFunc modifyFunc);
        void modifyValue(ModifyFunc modifyFunc, IEnumerable<int[]> indexes);
    }

    /// <summary>
    /// Data file holding memory segments
    /// </summary>
    public interface IDataFile : System.ICloneable
    {
        /// <summary>
        /// Clone comes from ICloneable and returns object, so callers must cast back to IDataFile.
        /// </summary>
        string SourceFilename { get; }
        bool IsDirty { get; set; }
        MemorySegmentList SegmentList { get; }
        /// <summary>
        /// onlyDataSegments and dataBytesPerLine are optional, and their defaults are compiled into
        /// each call site. Changing a default here affects existing callers only after they are
        /// recompiled.
        /// </summary>
        bool save(string fileName, bool onlyDataSegments = true, int dataBytesPerLine = 0);
        MemorySegment findMemSeg(uint address);
        bool checkEPK(uint epkAddress, string expectedEPK);
        bool setEPK(uint epkAddress, string epkToSet);
        void setSegmentsData(MemorySegmentList segments);
        void import(IEnumerable<ICharValue> values);
        void reLoad();
        /// <summary>
        /// ChangedValues is a HashSet, so each layout reference is listed at most once however
        /// often it changes. Membership relies on the Equals and GetHashCode of
        /// A2LRECORD_LAYOUT_REF.
        /// </summary>
        HashSet<A2LRECORD_LAYOUT_REF> ChangedValues { get; }
    }

    //**********************************************************************

    /// <summary>
    /// This enum allows you to specify the index mode:
    /// <list type="bullet">
    /// <listheader>Valid arguments are:</listheader>
    /// <item>ROW_DIR</item>
    /// <item>COLUMN_DIR</item>
    /// <item>ALTERNATE_WITH_X</item>
    /// <item>ALTERNATE_WITH_Y</item>
    /// <item>ALTERNATE_CURVES</item>
    /// </list>
    /// </summary>
    public enum INDEX_MODE
    {
        /// <summary>
        /// NotSet
        /// </summary>
        NotSet,
        /// <summary>
        /// ROW_DIR
        /// </summary>
        [Description("Row direction")]   ROW_DIR,
        /// <summary>
        /// COLUMN_DIR
        /// </summary>
        [Description("Column direction")]  COLUMN_DIR,
        /// <summary>
        /// ALTERNATE_WITH_X
        /// </summary>
        [Description("Alternate with X")]   ALTERNATE_WITH_X,
        /// <summary>
        /// ALTERNATE_WITH_Y
        /// </summary>
        [Description("Alternate with Y")]   ALTERNATE_WITH_Y,
        /// <summary>
        /// ALTERNATE_CURVES
        /// </summary>
        [Description("Alternate curves")]   ALTERNATE_CURVES
    }

    /// <summary>
    /// This enum allows you to specify the index mode:
    /// <list type="bullet">
    /// <listheader>Valid arguments are:</listheader>
    /// <item>INDEX_INCR</item>
    /// <item>INDEX_DECR</item>
    /// </list>
    /// </summary>
    public enum INDEX_ORDER
    {
        INDEX_INCR,
        INDEX_DECR
    }


    //**********************************************************************

    /// <summary>
    /// This enum allows you to specify the program memory type:
    /// <list type="bullet">
    /// <listheader>Valid arguments are:</listheader>
    /// <item>UNKNOWN</item>
    /// <item>CODE = code</item>
    /// <item>DATA = program sequence and parameters</item>
    /// <item>OFFLINE_DATA = off-line calibration data</item>
    /// <item>VARIABLES = variables</item>
    /// <item>SERAM = SERAM mirror</item>
    /// <item>RESERVED = these addresses are reserved</item>
    /// <item>CALIBRATION_VARIABLES = calibration variables</item>
    /// <item>EXCLUDE_FROM_FLASH = calibration area to be initialized by calibration tool</item>
    /// </list>
    /// </summary>
    public enum MEMORYPRG_TYPE
    {
        /// <summary>
        /// UNKNOWN is 0 and is what an unset field holds.
        /// </summary>
        UNKNOWN,
        CODE,
        DATA,
        OFFLINE_DATA,
        VARIABLES,
        SERAM,
        RESERVED,
        CALIBRATION_VARIABLES,
        EXCLUDE_FROM_FLASH
    }
    //**********************************************************************

    /// <summary>
    /// This enum allows you to specify the memory attribute:
    /// <list type="bullet">
    /// <listheader>Valid arguments are:</listheader>
    /// <item>INTERN</item>
    /// <item>EXTERN</item>
    /// </list>
    /// </summary>
    public enum MEMORY_ATTRIBUTE
    {
        INTERN,
        EXTERN
    }
    //**********************************************************************

    /// <summary>
    /// This enum allows you to specify the memory type:
    /// <list type="bullet">
    /// <listheader>Valid arguments are:</listheader>
    /// <item>RAM</item>
    /// <item>EEPROM</item>
    /// <item>EPROM</item>
    /// <item>ROM</item>
    /// <item>REGISTER</item>
    /// <item>FLASH</item>
    /// <item>NOT_IN_ECU</item>
    /// </list>
    /// </summary>
    public enum MEMORY_TYPE
    {
        /// <summary>
        /// RAM is 0, so an unassigned MEMORY_TYPE reads as RAM. There is no unset member.
        /// </summary>
        RAM,
        EEPROM,
        EPROM,
        ROM,
        REGISTER,
        FLASH,
        NOT_IN_ECU
    }
    //**********************************************************************

    /// <summary>
    /// This enum allows you to specify the value monotony:
    /// <list type="bullet">
    /// <listheader>Valid arguments are:</listheader>
    /// <item>NOT_MON</item>
    /// <item>MON_DECREASE</item>
    /// <item>MON_INCREASE</item>
    /// <item>STRICT_DECREASE</item>
    /// <item>STRICT_INCREASE</item>
    /// <item>MONOTONOUS</item>
    /// <item>STRICT_MON</item>
    /// </list>
    /// </summary>
    public enum MONOTONY_TYPE
    {
        /// <summary>
        /// NotSet
        /// </summary>
        NotSet,
        /// <summary>
        /// NOT_MON
        /// </summary>
        NOT_MON,
        /// <summary>
        /// MON_DECREASE
        /// </summary>
        MON_DECREASE,
        /// <summary>
        /// MON_INCREASE
        /// </summary>
        MON_INCREASE,
        /// <summary>
        /// STRICT_DECREASE
        /// </summary>
        STRICT_DECREASE,
        /// <summary>
        /// STRICT_INCREASE
        /// </summary>
        STRICT_INCREASE,
        /// <summary>
        /// MONOTONOUS
        /// </summary>
        MONOTONOUS,
        /// <summary>
        /// STRICT_MON
        /// </summary>
        STRICT_MON
    }

    /// <summary>
    /// The function returns the replacement for originalValue. The layout reference is passed so
    /// that one function can treat different characteristics differently.
    /// </summary>
    public delegate double ModifyFunc(double originalValue, A2LRECORD_LAYOUT_REF layoutRef);
    /// <summary>
    /// The parameters mirror newValue and treatValueAsPercent of modifyValue, so the function
    /// decides how a percentage is applied.
    /// </summary>
    public delegate double ModifyFuncByValue(double originalValue, double value, bool treatValueAsPercent);

    //**********************************************************************

    /// <summary>
    /// This enum allows you to specify the program memory type for PRG_DATA and PRG_CODE:
    /// <list type="bullet">
    /// <listheader>Valid arguments are:</listheader>
    /// <item>PRG_CODE</item>
    /// <item>PRG_DATA</item>
    /// </list>
    /// </summary>
    public enum PRG_TYPE
    {
        /// <summary>
        /// PRG_CODE is 0 and is the default. PRG_RESERVED is a third member beyond the two listed
        /// in the summary.
        /// </summary>
        PRG_CODE,
        PRG_DATA,
        PRG_RESERVED
    }

    /// <summary>
    /// Values are implicit: Ok 0, Warn 1, WarnDstLimitViolated 2, WarnDoesNotFit 3, Err 4, then the
    /// Err* members 5 to 8. Warn and Err head their groups. Keep new warnings between Warn and Err
    /// and new errors after Err so each group stays contiguous.
    /// </summary>
    public enum PasteResult
    {
        Ok,
        Warn,
        /// <summary>
        /// This text is read through DescriptionAttribute. Ok, Warn and Err carry no attribute, so
        /// a lookup on them finds none.
        /// </summary>
        [Description("Values violates destination value limits.")]
        WarnDstLimitViolated,
        [Description("Values does not fit into current object.")]
        WarnDoesNotFit,

        Err,
        [Description("Required format is not available.")]
        ErrSrcFormatNotAvailable,
        [Description("Source format is not supported.")]
        ErrNotSupportedByTargetValue,
        [Description("Source value format does not fit.")]
        ErrSrcWrongValueFormat,
        [Description("Source is a non quadratic array.")]
        ErrSrcNonQuadratic

    }

    //**********************************************************************

    /// <summary>
    /// This enum allows you to specify the unit of scaling:
    /// <list type="bullet">
    /// <listheader>Valid arguments are:</listheader>
    /// <item>1us=0</item>
    /// <item>10us=1</item>
    /// <item>100us=2</item>
    /// <item>1ms=3</item>
    /// <item>10ms=4</item>
    /// <item>100ms=5</item>
    /// <item>1s=6</item>
    /// <item>10s=7</item>
    /// <item>1min=8</item>
    /// <item>1h=9</item>
    /// <item>1day=10</item>
    /// </list>
    /// </summary>
    public enum ScalingUnits
    {
        /// <summary>
        /// Codes 0 to 10 are time steps with the same numbers as CCP_SCALING_UNIT _1US to _1DAY.
        /// Codes 100 to 103 are angle and cycle units, and 998 to 1000 are event-driven modes.
        /// Casting an int that falls in the gaps gives an unnamed value.
        /// </summary>
        Time_1uSec = 0,
        Time_10uSec = 1,
        Time_100uSec = 2,
        Time_1mSec = 3,
        Time_10mSec = 4,
        Time_100mSec = 5,
        Time_1Sec = 6,
        Time_10Sec = 7,
        /// <summary>
        /// Steps up to 10 s go in powers of ten, but from here on they do not: 1 min = 6 × 10 s, 1
        /// h = 60 min, 1 day = 24 h. For codes 0 to 7 the duration is 1 µs × 10^code (code 3 gives
        /// 1 ms); that rule fails from this code on.
        /// </summary>
        Time_1Min = 8,
        Time_1Hour = 9,
        Time_1Day = 10,
        AngularDegrees = 100,
        Revolutions = 101,
        Cycle = 102,
        CylinderSegmentCombustion = 103,
        FrameAvailableEvent = 998,
        AlwaysOnNewValue = 999,
        NonDeternministic = 1000,
        /// <summary>
        /// int.MaxValue sits above every real code, so it cannot collide with one. It is also the
        /// largest value an int-backed enum can hold.
        /// </summary>
        NotSet = 2147483647  // '2^31 - 1' is the value to initialize this feature
    };

    //**********************************************************************

    public enum TriggerType
    {
        ON_CHANGE,
        ON_USER_REQUEST,
    }
    /// <summary>
    /// Types of units, is this a 'DERIVED' or a 'SINGLE'
    /// </summary>
    public enum UNIT_TYPE
    {
        DERIVED,
        EXTENDED_SI
    }
    //**********************************************************************

    /// <summary>
    /// defines the naming
    /// </summary>
    public enum VarNamingType
    {
        /// <summary>
        /// NotSet
        /// </summary>
        NotSet,
        /// <summary>
        /// NUMERIC
        /// </summary>
        NUMERIC
    }

    public enum WriterIndent
    {
        Space,
        Tab
    }

    /// <summary>
    /// None is 0, so an unset sort mode keeps source order. The Description strings are the labels
    /// shown for each mode.
    /// </summary>
    public enum WriterSortMode
    {
        [Description("Not ordered (as read from source)")]
        None,
        [Description("Sort by name")]
        ByName,
        [Description("Sort by object type")]
        ByTypeAndName,
        [Description("Sort by object address")]
        ByAddressAndName
    }

}
