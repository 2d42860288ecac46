/*
 * Collects timestamped text annotations and writes them as fixed-width records. Each record is a
 * double timestamp followed by a zero-padded text field whose width is the longest text plus one
 * terminator byte.
 */
using System;
using System.Collections.Generic;
using System.IO;

namespace bravelia.MDF
{
    public struct Annotation
    {
        public double Timestamp;
        public string Text;
        public Annotation(double timestamp, string text)
        {
            Timestamp = timestamp;
            Text = text;
        }
    }
    public sealed class AnnotationList : List<Annotation>
    {
        private int maxLength;
        public int MaxLength { get => this.maxLength; private set => this.maxLength = value; }

        /// <summary>
        /// Hides List.Add, so adds made through a List&lt;Annotation&gt;-typed reference skip the
        /// MaxLength update.
        /// </summary>
        public new void Add(Annotation annotation)
        {
            MaxLength = Math.Max(MaxLength, annotation.Text.Length + 1); // terminating zero = + 1
            base.Add(annotation);
        }

        internal void Write(BinaryWriter bw)
        {
            // Sorts the list in place by timestamp before writing, so the list order changes after
            // Write.
            Sort((Annotation x, Annotation y) => x.Timestamp.CompareTo(y.Timestamp));
            foreach (var a in this)
            {
                bw.Write(a.Timestamp);
                Common.setStringBytes(out byte[] bytes, MaxLength, a.Text);
                bw.Write(bytes);
            }
        }
    }
}
