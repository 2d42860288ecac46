/*
 * Works like DictionaryProxy, but values are written as child elements instead of attributes, so
 * values that XmlSerializer cannot put in an attribute, such as class instances, still serialize.
 * Keys remain attributes.
 */
using System.Collections.Generic;
using System.Xml.Serialization;

namespace bravelia.ASAP2.Helpers
{
    public sealed class DictionaryProxyComplex<k, v>
    {
        public struct KeyAndValueComplex
        {
            [XmlAttribute]
            public k K;
            public v V;
        }

        private KeyAndValueComplex[] mKVPs;
        private IDictionary<k, v> mDictionary;

        public DictionaryProxyComplex()
        {
        }

        public DictionaryProxyComplex(IDictionary<k, v> original)
        {
            mDictionary = original;
        }

        [XmlElement]
        public KeyAndValueComplex[] KVP
        {
            get
            {
                if (mDictionary == null)
                    return null;
                mKVPs = new KeyAndValueComplex[mDictionary.Count];
                var i = 0;
                foreach (var kvp in mDictionary)
                    mKVPs[i++] = new KeyAndValueComplex { K = kvp.Key, V = kvp.Value };
                return mKVPs;
            }
            set
            {
                // A missing array becomes an empty pair list, so getDict then adds nothing.
                if (value == null) { mKVPs = new KeyAndValueComplex[0]; return; }
                mKVPs = new KeyAndValueComplex[value.Length];

                var i = 0;
                foreach (var kvp in value)
                    mKVPs[i++] = kvp;
            }
        }

        /// <summary>
        /// Overwrites keys already in dict. mKVPs must first have been filled by the setter or the
        /// getter.
        /// </summary>
        public void getDict(IDictionary<k, v> dict)
        {
            foreach (var kvp in mKVPs)
                dict[kvp.K] = kvp.V;
        }
    }
}
