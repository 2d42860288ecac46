/*
 * Event arguments through which a handler supplies description text; only this assembly can read
 * the value back.
 */
using System;

namespace bravelia.ASAP2
{
    public sealed class AdditiveDescriptionEventArgs : EventArgs
    {
        private string _descriptionAddition;

        public string DescriptionAddition
        {
            internal get { return _descriptionAddition; }
            set { _descriptionAddition = value; }
        }

        public AdditiveDescriptionEventArgs()
        {
        }
    }
}
