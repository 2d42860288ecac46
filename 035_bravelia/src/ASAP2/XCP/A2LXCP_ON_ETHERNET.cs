/*
 * Abstract base for the XCP Ethernet transport nodes. It holds the endpoint and XCP-plus network
 * settings shared by the TCP and UDP variants and converts them to and from A2L text.
 * parseParameterList takes the version and port as the first two positional entries and then walks
 * keyword tokens. writeNode emits the same two values in that order, followed by the optional
 * keywords that are set and then the base class output. ToString chooses TCP or UDP by checking
 * whether the instance is A2LXCP_ON_TCP_IP.
 */
using bravelia.ASAP2.Helpers;
using bravelia.Helpers;
using System.Collections.Generic;
using System.ComponentModel;
using System.IO;
using System.Xml.Serialization;
namespace bravelia.ASAP2.XCP
{
    /// <summary>Abtract CP node class for interfaces that uses Ethernet.</summary>
    [TypeConverterAttribute(typeof(PropertySorter))]
    public abstract class A2LXCP_ON_ETHERNET : A2LXCP_MEDIA
    {
        /// <summary>Ethernet port to connect to [1,65535].</summary>
        [Browsable(true), XmlAttribute]
        [Category(Constants.CATData), Description("The ethernet port to connect to.")]
        public ushort Port { get; set; }
        /// <summary>Ethernet address to connect to [max. 15 chars].</summary>
        [Browsable(true), XmlAttribute]
        [Category(Constants.CATData), Description("The ethernet address to connect to. May be an IP(V4) address or a host name.")]
        public string Address { get; set; }
        /// <summary>IP(V6) address.</summary>
        [Browsable(true), XmlAttribute]
        [Category(Constants.CATData), Description("IPV6 address.")]
        public string IPV6 { get; set; }
        /// <summary>Ethernet name to connect to [max. 15 chars].</summary>
        [Browsable(true), XmlAttribute]
        [Category(Constants.CATData), Description("The ethernet host to connect to.")]
        public string HostName { get; set; }
        /// <summary>Network speed which is the base for MAX_BUS_LOAD in Mbit.</summary>
        [Browsable(true), XmlAttribute]
        [Category(Constants.CATDataXCPplus), DefaultValue(typeof(uint), "0"), Description("Network speed which is the base for MAX_BUS_LOAD in Mbit.")]
        public uint MaxBitRate { get; set; }
        /// <summary>Defines the XCP on UDP/TCP packet alignment if not NotSet.</summary>
        [Browsable(true), XmlAttribute]
        [Category(Constants.CATDataXCPplus), DefaultValue(XCP_PACKET_ALIGMENT.NotSet)]
        public XCP_PACKET_ALIGMENT PacketAlignment { get; set; } = XCP_PACKET_ALIGMENT.NotSet;
        /// <summary>Writes the configuration to stream.</summary>
        internal override void writeNode(StreamWriter wr, int major, int minor, HashSet<string> filteredNodes)
        {
            string node_name = getContextIndent(this, true);
            wr.WriteLine();
            writeValue(wr, node_name, null, toHex(Version));
            // Version and port are written positionally and in this order because
            // parseParameterList reads them as the first two entries without keywords. The port is
            // written even when it is 0.
            writeValue(wr, node_name, null, Port.ToString());
            if (!string.IsNullOrEmpty(Address))
                write(wr, node_name, true, A2LC_ADDRESS, Address);
            if (!string.IsNullOrEmpty(HostName))
                write(wr, node_name, true, A2LC_HOST_NAME, HostName);
            if (!string.IsNullOrEmpty(IPV6))
                write(wr, node_name, true, A2LC_IPV6, IPV6);
            if (!string.IsNullOrEmpty(TransportLayerInstance))
                write(wr, node_name, true, A2LC_TRANSPORT_LAYER_INSTANCE, TransportLayerInstance);
            // Packet alignment is written as a single token: the prefix joined directly to the
            // enum name with no separator, which the parser's default branch splits apart again.
            if (PacketAlignment != XCP_PACKET_ALIGMENT.NotSet)
                writeValue(wr, node_name, null, "PACKET_ALIGNMENT" + PacketAlignment.ToString());
            if (MaxBitRate > 0)
                writeValue(wr, node_name, A2LC_MAX_BIT_RATE, MaxBitRate.ToString());
            // MaxBusLoad is written in decimal here, unlike the hex form the CAN node uses for the
            // same keyword.
            if (MaxBusLoad > 0)
                writeValue(wr, node_name, A2LC_MAX_BUS_LOAD, MaxBusLoad.ToString());
            foreach (var optCmd in OptionalTLCmds)
                writeValue(wr, node_name, A2LC_OPTIONAL_TL_SUBCMD, optCmd);
            base.writeNode(wr, major, minor, filteredNodes);
        }
        /// <summary> Initializes a new instance of the <see cref="A2LXCP_ON_ETHERNET"/> class.</summary>
        protected A2LXCP_ON_ETHERNET() : base() { }
        /// <summary> Initializes a new instance of the <see cref="A2LXCP_ON_ETHERNET"/> class.</summary>
        protected A2LXCP_ON_ETHERNET(int startLine) : base(startLine) { }
        /// <summary> Initializes a new instance of the <see cref="A2LXCP_ON_ETHERNET"/> class.</summary>
        protected A2LXCP_ON_ETHERNET(A2LXCP_ON_ETHERNET src) : base(src)
        {
            // Only Version and the settings declared in this class are assigned here; anything
            // else depends on base(src).
            Version = src.Version;
            Address = src.Address;
            Port = src.Port;
            HostName = src.HostName;
            IPV6 = src.IPV6;
            MaxBitRate = src.MaxBitRate;
            PacketAlignment = src.PacketAlignment;
        }
        /// <summary>Reads the configuration from stream.</summary>
        internal override bool parseParameterList(A2LParser parser, ref List<string> parameterList, int startIndex)
        {
            int index = startIndex;
            Version = (ushort)parameterList[index++].parse2IntVal();
            // The port is positional and cast to ushort, so it must be the entry right after the
            // version.
            Port = (ushort)parameterList[index++].parse2IntVal();
            while (index < parameterList.Count)
            {
                // Each pass consumes one keyword, and valued keywords consume one more entry.
                // Other keywords fall to the default branch and are ignored unless they carry the
                // alignment prefix, so the value of an ignored keyword is then read as a keyword.
                string keyword = parameterList[index++];
                switch (keyword)
                {
                    case A2LNODE.A2LC_OPTIONAL_TL_SUBCMD:
                        OptionalTLCmds.Add(parameterList[index++]);
                        break;
                    case A2LNODE.A2LC_ADDRESS:
                        Address = parameterList[index++];
                        break;
                    case A2LNODE.A2LC_HOST_NAME:
                        HostName = parameterList[index++];
                        break;
                    case A2LNODE.A2LC_IPV6:
                        IPV6 = parameterList[index++];
                        break;
                    case A2LNODE.A2LC_MAX_BUS_LOAD:
                        MaxBusLoad = (uint)parameterList[index++].parse2IntVal();
                        break;
                    case A2LNODE.A2LC_MAX_BIT_RATE:
                        MaxBitRate = (uint)parameterList[index++].parse2IntVal();
                        break;
                    default:
                        // "PACKET_ALIGNMENT" is 16 characters long, so Substring(16) leaves
                        // exactly the enum name that writeNode appended to it.
                        if (keyword.StartsWith("PACKET_ALIGNMENT"))
                            PacketAlignment = keyword.Substring(16).parseEnum<XCP_PACKET_ALIGMENT>(parser, this, false);
                        break;
                }
            }
            // Always reports success; no check on missing address or host is made here.
            return true;
        }
        /// <summary>Returns a string that represents the current object.</summary>
        public override string ToString() => $"XCPon{(this is A2LXCP_ON_TCP_IP ? "TCP" : "UDP")}, {Address}:{Port}";
    }
}
