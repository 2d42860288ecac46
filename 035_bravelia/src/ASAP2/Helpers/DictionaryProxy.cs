/*
 * Lets XmlSerializer, which cannot serialize an IDictionary, write a dictionary as an array of
 * key/value pairs stored as attributes and read it back into any dictionary.
 */
using System.Collections.Generic;
using System.Xml.Serialization;

namespace bravelia.ASAP2.Helpers
{
    public sealed class DictionaryProxy<k, v>
    {
        public struct KeyAndValue
        {
            [XmlAttribute]
            public k K;

            [XmlAttribute]
            public v V;
        }

        private KeyAndValue[] mKVPs;
        private IDictionary<k, v> mDictionary;

        public DictionaryProxy()
        {
        }

        public DictionaryProxy(IDictionary<k, v> original)
        {
            mDictionary = original;
        }

        [XmlElement]
        public KeyAndValue[] KVP
        {
            // Each read snapshots the current dictionary. It returns null when no dictionary was
            // given, as with the parameterless constructor the serializer uses.
            get
            {
                if (mDictionary == null)
                    return null;
                mKVPs = new KeyAndValue[mDictionary.Count];
                var i = 0;
                foreach (var kvp in mDictionary)
                    mKVPs[i++] = new KeyAndValue { K = kvp.Key, V = kvp.Value };
                return mKVPs;
            }
            set
            {
                if (value == null)
                {
                    mKVPs = new KeyAndValue[0];
                    return;
                }
                mKVPs = new KeyAndValue[value.Length];

                var i = 0;
                foreach (var kvp in value)
                    mKVPs[i++] = kvp;
            }
        }

        /// <summary>
        /// Copies the pairs last set or read into dict, with a later duplicate key overwriting an
        /// earlier one. KVP must have been set or read first.
        /// </summary>
        public void getDict(IDictionary<k, v> dict)
        {
            foreach (var kvp in mKVPs)
                dict[kvp.K] = kvp.V;
        }
    }
}
