/*
 * Base class for the CCP nodes of the A2L tree: its constructors pass straight through to A2LNODE,
 * and its static getCycleTime turns a scaling unit and a rate into readable cycle-time text.
 */
using System;
using System.ComponentModel;
using System.Text.RegularExpressions;
using System.Xml.Serialization;
using bravelia.ASAP2.Helpers;
using bravelia.Helpers;

namespace bravelia.ASAP2.CCP
{
    /// <summary>
    /// A2L CCP base node
    /// </summary>
    public abstract class A2LCCP_NODE : A2LNODE
    {
        /// <summary>
        /// A2LCCP_NODE instance
        /// </summary>
        protected internal A2LCCP_NODE() { }
        internal A2LCCP_NODE(int startLine) : base(startLine) { }
        protected internal A2LCCP_NODE(A2LCCP_NODE node, A2LNODE parent) : base(node, parent) { }

        #region Properties
        /// <summary>
        /// The unique name of the A2L CCP base.
        /// </summary>
        [XmlIgnore, ReadOnly(true)]
        public override string Name {
            get { return base.Name; }
            set { base.Name = value; }
        }
        #endregion

        #region Methods
        /// <summary>
        /// Calculate cycle time.
        /// </summary>
        /// <param name="scalingUnits"></param>
        /// <param name="rate"></param>
        /// <returns></returns>
        public static string getCycleTime(CCP_SCALING_UNIT scalingUnits, uint rate)
        {
            // A zero rate means no cycle, so the scaling unit is ignored and the resource text is
            // returned.
            if (rate == 0)
            {
                return Properties.Resources.strNonCyclic;
            }
            else if ((ushort)scalingUnits >= 100)
            {
                // Units whose numeric value is 100 or more are shown by enum name, prefixed by the
                // rate only when the rate exceeds one.
                if (rate <= 1)
                {
                    return scalingUnits.ToString();
                }

                return string.Format("{0}*{1}", rate, scalingUnits.ToString());
            }

            // The enum name, minus its first character, is split by RESOLUTION_MATCH into a number
            // (group 1) and a unit suffix (group 2).
            var rx = Regex.Match(scalingUnits.ToString().Substring(1), RESOLUTION_MATCH);

            // The number is scaled by the rate: group 1 "10" with rate 5 gives "50" followed by
            // the lowercased suffix.
            return $"{(int.Parse(rx.Groups[1].Value) * rate)}{rx.Groups[2].Value.ToLower()}";
        }
        #endregion
    }
}
