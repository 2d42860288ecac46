/*
 * Holds one ODX computation method read from XML. The category is kept as an enum and also exposed
 * as a hyphenated string for the XML form. Once loading is done, buildRefs turns the scales of a
 * TEXTTABLE method into a lookup from rounded lower limit to the scale's first constant.
 */
using System.Collections.Generic;

namespace bravelia.Diagnose.ODX
{

    /// <summary>
    /// CM-CATEGORIES
    /// </summary>
    [System.ComponentModel.TypeConverter(typeof(System.ComponentModel.ExpandableObjectConverter))]
    public class CompuMethod : ODXInterfaces.IODXRefBuilder
    {
        /// <summary>
        /// COMPU-CATEGORY-XXX
        /// </summary>
        [System.ComponentModel.Browsable(false)]
        public string CATEGORY
        {
            get => mCat.ToString().Replace('_', '-');
            // A null value throws at Replace. A name that fails to parse resets mCat to the enum's
            // default value.
            set => System.Enum.TryParse(value.Replace('-', '_'), out mCat);
        }

        private CMCategory mCat;

        [System.Xml.Serialization.XmlElement("COMPU-INTERNAL-TO-PHYS")]
        public CompuInternalToPhys COMPU_INTERNAL_TO_PHYS
        {
            get => mComputIntToPhy;
            set => mComputIntToPhy = value;
        }
        private CompuInternalToPhys mComputIntToPhy;

        [System.Xml.Serialization.XmlIgnore]
        public CMCategory Type
        {
            get => mCat;
            set => mCat = value;
        }

        [System.Xml.Serialization.XmlIgnore]
        public Dictionary<long, string> TextTable
        {
            get => mTextTable;
            private set => mTextTable = value;
        }
        /// <summary>
        /// Stays null unless buildRefs sees the TEXTTABLE category and a non-null scale list.
        /// </summary>
        private Dictionary<long, string> mTextTable = null;

        /// <summary>
        /// resolve FIs
        /// </summary>
        public void buildRefs(ODXRoot odx)
        {
            if (mCat == CMCategory.TEXTTABLE && COMPU_INTERNAL_TO_PHYS.COMPU_SCALES != null)
            {
                TextTable = new Dictionary<long, string>();
                foreach (CompuScale cs in COMPU_INTERNAL_TO_PHYS.COMPU_SCALES)
                {
                    // Math.Round rounds halves to even, so a limit of 2.5 becomes key 2 and 3.5
                    // becomes key 4. If two scales share a key, the later one overwrites the
                    // earlier.
                    TextTable[(long)System.Math.Round(cs.LowerLimit, 0)] = (string)cs.COMPU_CONST[0];
                }
            }
        }

        public override string ToString() => CATEGORY;
    }

}
