/*
 * Represents an A2ML node, kept as an unsupported node whose output is turned on or off by
 * configuration.
 */
using System;
using System.Xml.Serialization;

using bravelia.ASAP2.Helpers;
using bravelia.ASAP2.Properties;
using bravelia.Helpers;


namespace bravelia.ASAP2
{
    public sealed class A2LA2ML : A2LUNSUPPORTEDNODE
    {

        public A2LA2ML()
            : base()
        {
            Type = A2LType.A2ML;
        }

        internal A2LA2ML(int startLine) : base(startLine)
        {
        }

        /// <summary>
        /// Writing depends only on the WriteA2ML setting, not on the node's content.
        /// </summary>
        internal override bool isForWriting()
        {
            return Settings.Default.WriteA2ML;
        }

    }
}
