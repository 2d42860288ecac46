/*
 * XML model of a file catalog. XmlSerializer reads the CATALOG root into ABLOCK entries, each with
 * a category and a list of FILE entries, and getFiles collects the paths of the files in one
 * category.
 */
using System;
using System.Collections.Generic;
using System.Xml.Serialization;

namespace bravelia.Diagnose.ODX
{
    [XmlRootAttribute("CATALOG")]
    public sealed class PDXIndex
    {
        /// <summary>
        /// The element text is the file name; the creation attribute is read as an XML date with no
        /// time part.
        /// </summary>
        public struct FILE
        {
            [XmlAttribute("MIME-TYPE")]
            public string MIME_TYPE { get; set; }

            [XmlAttribute("CREATION-DATE", DataType = "date")]
            public DateTime CREATION_DATE { get; set; }

            [XmlTextAttribute]
            public string TEXT { get; set; }
        }

        public enum UpdType
        {
            NEW,
            CHANGED,
            UNCHANGED,
            UNUSED,
            REUSED,
            DELETED,
            UNDEFINED,
        }

        public sealed class ABLOCK
        {
            public ABLOCK()
            {
                // Category defaults to ODX-DATA, since the serializer only overwrites it when the
                // XML supplies the element.
                CATEGORY = "ODX-DATA";
            }

            [XmlElement("SHORT-NAME")]
            public string SHORT_NAME { get; set; }

            [XmlAttributeAttribute]
            public UpdType UPD { get; set; }

            public string CATEGORY { get; set; }

            [XmlArray, XmlArrayItem("FILE")]
            public FILE[] FILES { get; set; }
        }

        [XmlElement("SHORT-NAME")]
        public string SHORT_NAME { get; set; }

        [XmlArray, XmlArrayItem("ABLOCK")]
        public ABLOCK[] ABLOCKS { get; set; }

        /// <summary>
        /// Returns the combined path of each file in blocks whose category matches exactly,
        /// including case. With a non-empty prefixPath, files not found on disk are left out; with
        /// an empty one, every name is returned unchecked. For prefix pkg and text a.odx the result
        /// is pkg joined to a.odx with the platform separator.
        /// </summary>
        public IEnumerable<string> getFiles(string category, string prefixPath)
        {
            List<string> files = new List<string>();

            if (ABLOCKS?.Length > 0)
                foreach (ABLOCK ab in ABLOCKS)
                {
                    if (category != ab.CATEGORY) continue;

                    if (ab.FILES?.Length >= 1)
                        foreach (FILE f in ab.FILES)
                        {
                            // The empty catch skips a name Path.Combine rejects, such as a null
                            // text, instead of ending the scan.
                            try
                            {
                                string file = System.IO.Path.Combine(prefixPath, f.TEXT);
                                if (!string.IsNullOrEmpty(prefixPath) && !System.IO.File.Exists(file))
                                    continue;
                                files.Add(file);
                            }
                            catch { }
                        }
                }
            return files;
        }
    }
}
