/*
 * Pairs a short code and a text label, both fixed at construction, with a short index that stays
 * writable through Index.
 */
using System;

namespace Asap3Messages
{
    internal class MeasurementItem
    {
        private readonly short code;
        private readonly string label;
        /// <summary>
        /// This is the only mutable field: the Index setter can overwrite it, so an item's index
        /// may change after creation.
        /// </summary>
        private short index;
        public MeasurementItem(short code, string label, short index)
        {
            this.code = code;
            this.label = label;
            this.index = index;
        }
        public short Index
        {
            get
            {
                return this.index;
            }
            set
            {
                this.index = value;
            }
        }
        public short Code
        {
            get
            {
                return this.code;
            }
        }
        public string Label
        {
            get
            {
                return this.label;
            }
        }
    }
}
