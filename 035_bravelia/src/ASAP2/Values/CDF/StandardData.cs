/*
 * Defines the object model that XmlSerializer maps to and from a CDF document, with the XML
 * element names set by the XmlElement and XmlArray attributes. MSRSW is the root. Its SW-SYSTEMS
 * each carry an instance spec, which holds trees, and each tree lists SW-INSTANCE entries. An
 * instance holds one value container and any number of axis containers, whose physical values are
 * mixed arrays of doubles, strings and, for values, nested VG groups. The public parameterless
 * constructors let XmlSerializer create objects on read. The other constructors fill only the
 * fields a writer sets. GetInstances flattens the whole tree into one list of instances.
 */
using System.Xml;
using System.Xml.Serialization;
using System.Collections.Generic;
using System.Xml.XPath;

namespace bravelia.ASAP2.Values.CDF
{
    /// <summary>
    /// Holds one axis container of an instance: its category, an optional display unit and instance
    /// reference, the array size, and the physical axis values.
    /// </summary>
    public sealed class SWAXISCONT
    {
        public string CATEGORY;
        [XmlElement("UNIT-DISPLAY-NAME")]
        [System.ComponentModel.DefaultValue(null)]
        public string UNITDISPLAYNAME;
        [System.ComponentModel.DefaultValue(null)]
        [XmlElement("SW-INSTANCE-REF")]
        public string SWINSTANCEREF;
        [XmlArray("SW-ARRAYSIZE"), XmlArrayItem("V", typeof(int))]
        public int[] SWARRAYSIZE;
        /// <summary>
        /// Keeps mixed entries in document order: each V item reads as a double and each VT item as
        /// a string, so code using Vs must test each element's type.
        /// </summary>
        [XmlArray("SW-VALUES-PHYS"), XmlArrayItem("V", typeof(double)), XmlArrayItem("VT", typeof(string))]
        public object[] Vs;
    }

    /// <summary>
    /// A value group with an optional label, whose entries can be numbers, texts or further groups,
    /// so groups can nest to any depth.
    /// </summary>
    public sealed class VG
    {
        [System.ComponentModel.DefaultValue(null)]
        public string LABEL;
        /// <summary>
        /// Because several XmlElement attributes sit on the array itself, the V, VT and VG items
        /// appear directly inside the VG element, with no wrapper, and keep their order.
        /// </summary>
        [XmlElement("V", typeof(double))]
        [XmlElement("VT", typeof(string))]
        [XmlElement("VG", typeof(VG))]
        public object[] Vs;

        public VG() { }

        public VG(string label, object[] vs)
        {
            LABEL = label;
            Vs = vs;
        }
    }

    /// <summary>
    /// Holds the value container of an instance: an optional unit, an optional array size and the
    /// physical values.
    /// </summary>
    public sealed class SWVALUECONT
    {
        [System.ComponentModel.DefaultValue(null)]
        [XmlElement("UNIT-DISPLAY-NAME")]
        public string UNITDISPLAYNAME;
        [System.ComponentModel.DefaultValue(null)]
        [XmlArray("SW-ARRAYSIZE"), XmlArrayItem("V", typeof(int))]
        public int[] SWARRAYSIZE;
        /// <summary>
        /// Inside the SW-VALUES-PHYS wrapper the items can be VG groups as well as plain V numbers
        /// and VT texts, so a block of values can be written as nested groups.
        /// </summary>
        [XmlArray("SW-VALUES-PHYS"),
            XmlArrayItem("VG", typeof(VG)), XmlArrayItem("V", typeof(double)), XmlArrayItem("VT", typeof(string))]
        public object[] Vs;
    }

    /// <summary>
    /// Holds one named entry of an instance tree, with its category, an optional long name and
    /// feature reference, its values and its axis containers.
    /// </summary>
    public sealed class SWINSTANCE
    {
        [XmlElement("SHORT-NAME")]
        public string SHORTNAME;
        [XmlElement("LONG-NAME")]
        [System.ComponentModel.DefaultValue(null)]
        public string LONGNAME;
        public string CATEGORY;
        [System.ComponentModel.DefaultValue(null)]
        [XmlElement("SW-FEATURE-REF")]
        public string SWFEATUREREF;
        [System.ComponentModel.DefaultValue(null)]
        [XmlElement("SW-VALUE-CONT")]
        public SWVALUECONT SWVALUECONT;
        [XmlArray("SW-AXIS-CONTS")]
        [XmlArrayItem("SW-AXIS-CONT")]
        public SWAXISCONT[] SWAXISCONTS;

        public SWINSTANCE() { }

        /// <summary>
        /// Sets only the name, category and value container, which leaves LONGNAME, SWFEATUREREF
        /// and SWAXISCONTS null.
        /// </summary>
        public SWINSTANCE(string shortname, string category, SWVALUECONT valueCont)
        {
            SHORTNAME = shortname;
            CATEGORY = category;
            SWVALUECONT = valueCont;
        }

    }

    public sealed class SWCSCOLLECTION
    {
        public string CATEGORY;
        [XmlElement("SW-FEATURE-REF")]
        public string SWFEATUREREF;

        public SWCSCOLLECTION() { }

        public SWCSCOLLECTION(string category, string featureRef)
        {
            CATEGORY = category;
            SWFEATUREREF = featureRef;
        }

    }

    public sealed class SWSYSTEM
    {
        [XmlElement("SHORT-NAME")]
        public string SHORTNAME;
        [XmlElement("SW-INSTANCE-SPEC")]
        public SWINSTANCESPEC SWINSTANCESPEC;

        public SWSYSTEM() { }

        /// <summary>
        /// Always sets SHORTNAME to the fixed literal text and keeps the given spec.
        /// </summary>
        public SWSYSTEM(SWINSTANCESPEC spec)
        {
            SHORTNAME = "information-not-available";
            SWINSTANCESPEC = spec;
        }
    }

    public sealed class SWINSTANCETREEORIGIN
    {
        [XmlElement("SYMBOLIC-FILE")]
        [System.ComponentModel.DefaultValue(null)]
        public string SYMBOLICFILE;
        [System.ComponentModel.DefaultValue(null)]
        [XmlElement("DATA-FILE")]
        public string DATAFILE;

        public SWINSTANCETREEORIGIN() { }

        /// <summary>
        /// Records the symbolic file name and the data file name.
        /// </summary>
        public SWINSTANCETREEORIGIN(string symbolicFile, string dataFile)
        {
            SYMBOLICFILE = symbolicFile;
            DATAFILE = dataFile;
        }
    }

    public sealed class SWINSTANCETREE
    {
        [XmlElement("SHORT-NAME")]
        public string SHORTNAME;
        [System.ComponentModel.DefaultValue(null)]
        public string CATEGORY;
        [System.ComponentModel.DefaultValue(null)]
        [XmlElement("SW-INSTANCE-TREE-ORIGIN")]
        public SWINSTANCETREEORIGIN SWINSTANCETREEORIGIN;
        [System.ComponentModel.DefaultValue(null)]
        [XmlArray("SW-CS-COLLECTIONS")]
        [XmlArrayItem("SW-CS-COLLECTION")]
        public List<SWCSCOLLECTION> SWCSCOLLECTIONS;
        /// <summary>
        /// Carries no XmlArray wrapper, so each SW-INSTANCE element sits directly under the tree
        /// element.
        /// </summary>
        [XmlElement("SW-INSTANCE")]
        public List<SWINSTANCE> SWINSTANCEs;

        public SWINSTANCETREE() { }

        public SWINSTANCETREE(string shortName, string category, SWINSTANCETREEORIGIN origin,
            List<SWCSCOLLECTION> csColl, List<SWINSTANCE> instances)
        {
            SHORTNAME = shortName;
            CATEGORY = category;
            SWINSTANCETREEORIGIN = origin;
            SWCSCOLLECTIONS = csColl;
            SWINSTANCEs = instances;
        }

    }

    /// <summary>
    /// Registers every type of the model with XmlSerializer, so that a serializer built for the
    /// root type also knows them.
    /// </summary>
    [XmlInclude(typeof(SWVALUECONT))]
    [XmlInclude(typeof(SWINSTANCE))]
    [XmlInclude(typeof(SWAXISCONT))]
    [XmlInclude(typeof(VG))]
    [XmlInclude(typeof(SWCSCOLLECTION))]
    [XmlInclude(typeof(SWINSTANCESPEC))]
    [XmlInclude(typeof(SWSYSTEM))]
    [XmlInclude(typeof(SWINSTANCETREEORIGIN))]
    [XmlInclude(typeof(SWINSTANCETREE))]
    public sealed class MSRSW
    {
        /// <summary>
        /// CREATOR and CREATOR-VERSION are written as attributes of the root element, not as child
        /// elements.
        /// </summary>
        [XmlAttribute]
        public string CREATOR;
        [XmlAttribute("CREATOR-VERSION")]
        public string CREATORVERSION;
        [XmlElement("SHORT-NAME")]
        public string SHORTNAME;
        [System.ComponentModel.DefaultValue(null)]
        public string INTRODUCTION;
        [System.ComponentModel.DefaultValue(null)]
        public string CATEGORY;
        [System.ComponentModel.DefaultValue(null)]
        [XmlArray("SW-SYSTEMS")]
        [XmlArrayItem("SW-SYSTEM")]
        public List<SWSYSTEM> SWSYSTEMS;

        public MSRSW() { }

        /// <summary>
        /// Fixes CATEGORY to "CDF". INTRODUCTION is set only for a non-empty text, so an empty
        /// string leaves it null.
        /// </summary>
        internal MSRSW(string shortname, string creator, string creatorVersion, string introduction)
        {
            CATEGORY = "CDF";
            SHORTNAME = shortname;
            CREATOR = creator;
            CREATORVERSION = creatorVersion;
            if (!string.IsNullOrEmpty(introduction)) INTRODUCTION = introduction;
        }

        /// <summary>
        /// Collects the instances of every tree of every system, in document order. For example,
        /// two systems that each have one tree of three instances give six entries. It returns an
        /// empty list when there are no systems, and it skips trees or instance lists that are
        /// null.
        /// </summary>
        internal List<SWINSTANCE> GetInstances()
        {
            List<SWINSTANCE> instances = new List<SWINSTANCE>();
            if (SWSYSTEMS != null)
            {
                foreach (var system in SWSYSTEMS)
                {
                    if (system.SWINSTANCESPEC.SWINSTANCETREEs != null)
                    {
                        foreach (var tree in system.SWINSTANCESPEC.SWINSTANCETREEs)
                        {
                            if (tree.SWINSTANCEs != null) instances.AddRange(tree.SWINSTANCEs);
                        }
                    }
                }
            }
            return instances;
        }
    }
}
