/*
 * Writes the DAQ block back as A2L text: the eleven positional values in the order
 * parseParameterList reads them, then optional keywords, then the inherited node output. Enum
 * values get back the prefixes the parser removed, so a parsed block writes out the same tokens.
 * Optional keywords are left out when their property still holds its "absent" value.
 */
using System.Collections.Generic;

namespace bravelia.ASAP2.XCP
{
    public sealed partial class A2LXCP_DAQ : A2LXCP_NODE
    {
        /// <summary>
        /// Sets the node type to DAQ. The other constructors only pass arguments to the base.
        /// </summary>
        public A2LXCP_DAQ() : base() => Type = A2LType.DAQ;

        /// <summary>
        /// The order of the first eleven writeValue calls must match the positional order in
        /// parseParameterList, or the written file will not parse back correctly.
        /// </summary>
        internal override void writeNode(System.IO.StreamWriter wr, int major, int minor, HashSet<string> filteredNodes)
        {
            string prefix = getContextIndent(this, true);
            wr.WriteLine();
            writeValue(wr, prefix, null, Mode.ToString());
            // Counts are written in hex, whereas the XCPplus totals below are written in decimal.
            writeValue(wr, prefix, null, toHex(MaxDAQ));
            writeValue(wr, prefix, null, toHex(MaxEvtChn));
            writeValue(wr, prefix, null, toHex(MinDAQ));
            writeValue(wr, prefix, null, "OPTIMISATION_TYPE_" + OptType.ToString());
            writeValue(wr, prefix, null, "ADDRESS_EXTENSION_" + AdrExt.ToString());
            // The parser keeps only the text after the last underscore, so both forms read back
            // correctly.
            if (IDField == XCP_ID_FIELD_TYPE.ABSOLUTE)
                writeValue(wr, prefix, null, "IDENTIFICATION_FIELD_TYPE_" + IDField.ToString());
            else
                writeValue(wr, prefix, null, "IDENTIFICATION_FIELD_TYPE_RELATIVE_" + IDField.ToString());
            writeValue(wr, prefix, null, "GRANULARITY_ODT_ENTRY_SIZE_DAQ_" + ODTEntrySize.ToString());
            writeValue(wr, prefix, null, toHex(MaxODTEntrySize));
            // INDICATION stands for the no-overload case. Any other value gets the
            // "OVERLOAD_INDICATION_" prefix.
            if (OverloadInd == XCP_OVERLOAD_IND.INDICATION)
                writeValue(wr, prefix, null, "NO_OVERLOAD_INDICATION");
            else
                writeValue(wr, prefix, null, "OVERLOAD_INDICATION_" + OverloadInd.ToString());
            // Written with its keyword name followed by the event channel number.
            if (DAQAlternatingSupported != ushort.MaxValue)
                writeValue(wr, prefix, A2LC_DAQ_ALTERNATING_SUPPORTED, DAQAlternatingSupported.ToString());
            if (PrescalerSupported)
                writeValue(wr, prefix, null, A2LC_PRESCALER_SUPPORTED);
            if (ResumeSupported)
                writeValue(wr, prefix, null, A2LC_RESUME_SUPPORTED);
            if (StoreDAQSupported)
                writeValue(wr, prefix, null, A2LC_STORE_DAQ_SUPPORTED);
            if (DtoCtrFieldSupported)
                writeValue(wr, prefix, null, A2LC_DTO_CTR_FIELD_SUPPORTED);
            if (PIDOffSupported)
                writeValue(wr, prefix, null, A2LC_PID_OFF_SUPPORTED);
            // These keyword-value pairs go through write with false instead of writeValue.
            if (MaxDAQTotal < ushort.MaxValue)
                write(wr, prefix, false, A2LC_MAX_DAQ_TOTAL, MaxDAQTotal.ToString());
            if (MaxODTTotal < ushort.MaxValue)
                write(wr, prefix, false, A2LC_MAX_ODT_TOTAL, MaxODTTotal.ToString());
            if (MaxODTDAQTotal < ushort.MaxValue)
                write(wr, prefix, false, A2LC_MAX_ODT_DAQ_TOTAL, MaxODTDAQTotal.ToString());
            if (MaxODTSTIMTotal < ushort.MaxValue)
                write(wr, prefix, false, A2LC_MAX_ODT_STIM_TOTAL, MaxODTSTIMTotal.ToString());
            if (MaxODTEntriesTotal < ushort.MaxValue)
                write(wr, prefix, false, A2LC_MAX_ODT_ENTRIES_TOTAL, MaxODTEntriesTotal.ToString());
            if (MaxODTEntriesDAQTotal < ushort.MaxValue)
                write(wr, prefix, false, A2LC_MAX_ODT_ENTRIES_DAQ_TOTAL, MaxODTEntriesDAQTotal.ToString());
            if (MaxODTEntriesSTIMTotal < ushort.MaxValue)
                write(wr, prefix, false, A2LC_MAX_ODT_ENTRIES_STIM_TOTAL, MaxODTEntriesSTIMTotal.ToString());
            if (CpuLoadMaxTotal > 0)
                write(wr, prefix, false, A2LC_CPU_LOAD_MAX_TOTAL, toDec(CpuLoadMaxTotal));
            if (CoreLoadMaxTotal > 0)
                write(wr, prefix, false, A2LC_CORE_LOAD_MAX_TOTAL, toDec(CoreLoadMaxTotal));
            // Called last, so the base node's output follows all the DAQ values.
            base.writeNode(wr, major, minor, filteredNodes);
        }
    }
}
