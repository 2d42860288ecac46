/*
 * Reads the positional and keyword parameters of an XCP DAQ block into the properties declared in
 * the partial class, then links its DAQ lists to its event channels once the child nodes are
 * known. parseParameterList reads the eleven fixed values in order and then loops over optional
 * keywords. buildRefs fills DAQAndEvtMap from child DAQ_LIST and EVENT nodes: fixed lists first,
 * then unfixed ones, then generated ones when the mode is dynamic. getIDFieldSize and isDAQDynamic
 * derive values from the parsed IDField and Mode.
 */
using System.Collections.Generic;
using System;
using System.Linq;
using bravelia.Helpers;

namespace bravelia.ASAP2.XCP
{
    public sealed partial class A2LXCP_DAQ : A2LXCP_NODE, ParserInterfaces.IA2LRefBuilder
    {
        /// <summary>
        /// Passes the source line to the base node; properties stay at their initialiser defaults
        /// until parseParameterList runs.
        /// </summary>
        internal A2LXCP_DAQ(int startLine) : base(startLine) { }

        /// <summary>Merges a global and a local DAQ (see A2LXCP_NODE).</summary>
        internal A2LXCP_DAQ(A2LXCP_DAQ global, A2LXCP_DAQ local) : base(global, local) { }

        /// <summary>
        /// Expects eleven positional tokens from startIndex, with nothing checking the count. Any
        /// tokens after them are matched as keywords, and the method returns true in every case.
        /// </summary>
        internal override bool parseParameterList(A2LParser parser, ref List<string> parameterList, int startIndex)
        {
            int idx = startIndex;
            Mode = Helpers.Extensions.parseEnum<XCP_DAQ_MODE>(parameterList[idx++], parser, this, false);
            // Numbers are clamped before the cast, so a parsed 70000 becomes 65535 instead of
            // wrapping.
            MaxDAQ = (ushort)(Math.Min(Extensions.parse2IntVal(parameterList[idx++]), ushort.MaxValue));
            MaxEvtChn = (ushort)(Math.Min(Extensions.parse2IntVal(parameterList[idx++]), ushort.MaxValue));
            MinDAQ = (byte)(Math.Min(Extensions.parse2IntVal(parameterList[idx++]), byte.MaxValue));
            // Skips to the text after the second underscore, so "OPTIMISATION_TYPE_DEFAULT" gives
            // i = 13, then 13 + 5 = 18, leaving "DEFAULT". Names with their own underscores, such
            // as ODT_TYPE_16, stay whole.
            int i = parameterList[idx].IndexOf('_') + 1;
            i += parameterList[idx].Substring(i).IndexOf('_') + 1;
            OptType = Helpers.Extensions.parseEnum<XCP_OPTIMISATION_TYPE>(parameterList[idx++].Substring(i), parser, this, false);
            // Only the text after the last underscore is parsed, so "ADDRESS_EXTENSION_FREE"
            // yields "FREE". The same rule covers both the ABSOLUTE and RELATIVE_ forms that
            // writeNode emits for the identification field.
            i = parameterList[idx].LastIndexOf('_');
            AdrExt = Helpers.Extensions.parseEnum<XCP_ADDRESS_EXT>(parameterList[idx++].Substring(i + 1), parser, this, false);
            i = parameterList[idx].LastIndexOf('_');
            IDField = Helpers.Extensions.parseEnum<XCP_ID_FIELD_TYPE>(parameterList[idx++].Substring(i + 1), parser, this, false);
            i = parameterList[idx].LastIndexOf('_');
            ODTEntrySize = Helpers.Extensions.parseEnum<XCP_ODT_ENTRY_SIZE>(parameterList[idx++].Substring(i + 1), parser, this, false);
            MaxODTEntrySize = (byte)(Math.Min(Extensions.parse2IntVal(parameterList[idx++]), byte.MaxValue));
            // "NO_OVERLOAD_INDICATION" reduces to "INDICATION", which writeNode maps back to the
            // same token.
            i = parameterList[idx].LastIndexOf('_');
            OverloadInd = Helpers.Extensions.parseEnum<XCP_OVERLOAD_IND>(parameterList[idx++].Substring(i + 1), parser, this, false);
            // Keywords without a case are consumed and ignored. Keywords that carry a value
            // consume the next token as well.
            while (idx < parameterList.Count)
                switch (parameterList[idx++])
                {
                    case A2LC_DAQ_ALTERNATING_SUPPORTED:
                        DAQAlternatingSupported = (ushort)Extensions.parse2IntVal(parameterList[idx++]);
                        break;
                    case A2LC_PRESCALER_SUPPORTED:
                        PrescalerSupported = true;
                        break;
                    case A2LC_RESUME_SUPPORTED:
                        ResumeSupported = true;
                        break;
                    case A2LC_STORE_DAQ_SUPPORTED:
                        StoreDAQSupported = true;
                        break;
                    case A2LC_DTO_CTR_FIELD_SUPPORTED:
                        DtoCtrFieldSupported = true;
                        break;
                    case A2LC_PID_OFF_SUPPORTED:
                        PIDOffSupported = true;
                        break;
                    case A2LC_MAX_DAQ_TOTAL:
                        MaxDAQTotal = (ushort)(Math.Min(Extensions.parse2IntVal(parameterList[idx++]), ushort.MaxValue));
                        break;
                    case A2LC_MAX_ODT_TOTAL:
                        MaxODTTotal = (ushort)(Math.Min(Extensions.parse2IntVal(parameterList[idx++]), ushort.MaxValue));
                        break;
                    case A2LC_MAX_ODT_DAQ_TOTAL:
                        MaxODTDAQTotal = (ushort)(Math.Min(Extensions.parse2IntVal(parameterList[idx++]), ushort.MaxValue));
                        break;
                    case A2LC_MAX_ODT_STIM_TOTAL:
                        MaxODTSTIMTotal = (ushort)(Math.Min(Extensions.parse2IntVal(parameterList[idx++]), ushort.MaxValue));
                        break;
                    case A2LC_MAX_ODT_ENTRIES_TOTAL:
                        MaxODTEntriesTotal = (ushort)(Math.Min(Extensions.parse2IntVal(parameterList[idx++]), ushort.MaxValue));
                        break;
                    case A2LC_MAX_ODT_ENTRIES_DAQ_TOTAL:
                        MaxODTEntriesDAQTotal = (ushort)(Math.Min(Extensions.parse2IntVal(parameterList[idx++]), ushort.MaxValue));
                        break;
                    case A2LC_MAX_ODT_ENTRIES_STIM_TOTAL:
                        MaxODTEntriesSTIMTotal = (ushort)(Math.Min(Extensions.parse2IntVal(parameterList[idx++]), ushort.MaxValue));
                        break;
                    case A2LC_CPU_LOAD_MAX_TOTAL:
                        CpuLoadMaxTotal = parameterList[idx++].parse2SingleVal();
                        break;
                    case A2LC_CORE_LOAD_MAX_TOTAL:
                        CoreLoadMaxTotal = parameterList[idx++].parse2SingleVal();
                        break;
                }
            return true;
        }

        // size in bytes
        public byte getIDFieldSize()
        {
            byte sz = 0;
            switch (IDField)
            {
                case XCP_ID_FIELD_TYPE.ABSOLUTE: sz = 1; break;
                case XCP_ID_FIELD_TYPE.BYTE: sz = 2; break;
                case XCP_ID_FIELD_TYPE.WORD: sz = 3; break;
                case XCP_ID_FIELD_TYPE.ALIGNED: sz = 4; break;
            }
            return sz;
        }

        /// <summary>
        /// Tests the DYNAMIC bit rather than comparing the whole value.
        /// </summary>
        public bool isDAQDynamic() => (Mode & XCP_DAQ_MODE.DYNAMIC) > 0;

        /// <summary>
        /// DAQ numbers are the map keys, so a list reached again for a later event overwrites the
        /// earlier pairing.
        /// </summary>
        void ParserInterfaces.IA2LRefBuilder.buildRefs(A2LParser parser)
        {
            // In dynamic mode MaxDAQ does not cap generated numbers, and only the ushort range
            // limits them.
            ushort maxDAQ = isDAQDynamic() ? ushort.MaxValue : MaxDAQ;
            List<A2LXCP_DAQ_LIST> daqLists = getNodeList<A2LXCP_DAQ_LIST>(false);
            // EventFixed equal to 65535 marks a list with no fixed event. Such lists form a pool
            // shared across all events.
            List<A2LXCP_DAQ_LIST> dafFixedEvt = daqLists.Where(x => x.EventFixed == ushort.MaxValue).ToList();
            // Generated lists are numbered after the highest existing DAQNo. For example, lists 0,
            // 1 and 2 make the first generated list 3.
            ushort daqNo = (ushort)(daqLists.Count > 0 ? daqLists.Max(x => x.DAQNo) + 1 : 0);

            // Only events whose list type is DAQ or DAQ_STIM get lists.
            foreach (A2LXCP_EVENT evt in getNodeList<A2LXCP_EVENT>(false).Where(x => x.DAQListType == XCP_DAQ_LIST_TYPE.DAQ || x.DAQListType == XCP_DAQ_LIST_TYPE.DAQ_STIM))
            {
                // Lists fixed to this event are taken first, up to the event's MaxDAQList.
                List<A2LXCP_DAQ_LIST> lsts = daqLists.Where(x => x.EventFixed == evt.Id).ToList();
                int n = 0;
                foreach (A2LXCP_DAQ_LIST x in lsts)
                {
                    DAQAndEvtMap[x.DAQNo] = new DAQAndEvt(x, evt);
                    ++n;
                    if (n >= evt.MaxDAQList) break;
                }
                // Pool lists are taken from the end and removed, so no two events receive the same
                // unfixed list. For example, with MaxDAQList 2 and one fixed list, one pool list
                // is added.
                while (n < evt.MaxDAQList && dafFixedEvt.Count > 0)
                {
                    A2LXCP_DAQ_LIST x = dafFixedEvt[dafFixedEvt.Count - 1];
                    dafFixedEvt.RemoveAt(dafFixedEvt.Count - 1);
                    DAQAndEvtMap[x.DAQNo] = new DAQAndEvt(x, evt);
                    ++n;
                }
                // Here Mode must equal DYNAMIC exactly. New lists are created only after fixed and
                // pool lists leave room.
                while (n < evt.MaxDAQList && daqNo <= maxDAQ && Mode == XCP_DAQ_MODE.DYNAMIC)
                {
                    // Generated lists exist only in DAQAndEvtMap and are not added as child nodes.
                    A2LXCP_DAQ_LIST x = new A2LXCP_DAQ_LIST
                    {
                        Active = true,
                        Generated = true,
                        DAQListType = XCP_DAQ_LIST_TYPE.DAQ,
                        DAQNo = daqNo++,
                        MaxODT = 252,
                        MaxODTEntries = 255
                    };
                    DAQAndEvtMap[x.DAQNo] = new DAQAndEvt(x, evt);
                    ++n;
                }
            }
        }
    }
}
