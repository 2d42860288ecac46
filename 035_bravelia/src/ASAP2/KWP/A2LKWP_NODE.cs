/*
 * Common base for KWP nodes: it passes the start line on to A2LNODE and provides shared messages
 * for fields valid only before, or only from, version 2000.
 */
using System.Xml.Serialization;
using bravelia.Helpers;
using bravelia.ASAP2.Helpers;

namespace bravelia.ASAP2.KWP
{
    public abstract class A2LKWP_NODE : A2LNODE
    {
        protected const string mV10XXValid = "Only valid if version is smaller v2000";
        protected const string mV20XXValid = "Only valid if version is equal or greater v2000";

        #region Ctors
        protected internal A2LKWP_NODE() { }

        internal A2LKWP_NODE(int startLine) : base(startLine) { }
        #endregion
    }
}
