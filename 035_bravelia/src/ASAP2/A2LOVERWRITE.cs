/*
 * Holds per-axis overrides, identified by an axis name and number: conversion, format, unit, input
 * quantity, monotony and two limit pairs. Both constructors start every limit as NaN, which marks
 * it as not given. The writer emits a limit pair only when both ends are numbers, so a parsed pair
 * is written back and an unset pair is left out. Parsing reads the name and axis number by
 * position, then optional keywords in any order.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.IO;
using System.Xml.Serialization;

using bravelia.ASAP2.Helpers;
using bravelia.Helpers;

namespace bravelia.ASAP2
{
    public sealed class A2LOVERWRITE : A2LNAMEDNODE
    {
        public A2LOVERWRITE()
        {
            LowerLimit = UpperLimit = double.NaN;
            LowerLimitEx = UpperLimitEx = double.NaN;
            Type = A2LType.OVERWRITE;
        }

        /// <summary>
        /// Only the axis number is written by position here. Each optional field follows only when
        /// it is non-empty or set. Errors are wrapped in a WriterException, while base.writeNode
        /// still runs in finally.
        /// </summary>
        internal override void writeNode(StreamWriter wr, int major, int minor, HashSet<string> filteredNodes)
        {
            try
            {
                string s = getContextIndent(this, true);

                wr.WriteLine();
                write(wr, s, false, null, AxisNo.ToString());

                if (!string.IsNullOrEmpty(Conversion))
                    write(wr, s, false, A2LC_CONVERSION, Conversion);
                if (!string.IsNullOrEmpty(Format))
                    write(wr, s, false, A2LC_Format, Format);
                if (!string.IsNullOrEmpty(PhysUnit))
                    write(wr, s, false, A2LC_PhysUnit, PhysUnit);
                if (!string.IsNullOrEmpty(InputQuantity))
                    write(wr, s, false, A2LC_INPUT_QUANTITY, InputQuantity);
                if (Monotony != MONOTONY_TYPE.NotSet)
                    write(wr, s, false, A2LC_Monotony, Monotony.ToString());
                // Both ends must be numbers; a pair with only one end set is not written at all.
                if (!double.IsNaN(LowerLimit) && !double.IsNaN(UpperLimit))
                    writeValue(wr, s, null, "LIMITS " + toDec(LowerLimit) + " " + toDec(UpperLimit));
                if (!double.IsNaN(LowerLimitEx) && !double.IsNaN(UpperLimitEx))
                    writeValue(wr, s, null, "EXTENDED_LIMITS " + toDec(LowerLimitEx) + " " + toDec(UpperLimitEx));
            }
            catch (Exception ex)
            {
                throw new WriterException(this, string.Empty, ex);
            }
            finally
            {
                base.writeNode(wr, major, minor, filteredNodes);
            }
        }

        /// <summary>
        /// This constructor chains to the base, not to the parameterless constructor, so it repeats
        /// the NaN initialisation itself.
        /// </summary>
        internal A2LOVERWRITE(int startLine) : base(startLine)
        {
            LowerLimit = UpperLimit = double.NaN;
            LowerLimitEx = UpperLimitEx = double.NaN;
        }

        [Category("Data")]
        [DefaultValue(typeof(ushort), "0")]
        [XmlAttribute]
        public ushort AxisNo { get; set; }

        [Category("Data")]
        [TypeConverter(typeof(TCConversionRef))]
        [XmlAttribute]
        public string Conversion { get; set; }

        [Category("Data")]
        [XmlAttribute]
        public string Format { get; set; }

        [Category("Data")]
        [XmlAttribute]
        public string InputQuantity { get; set; }

        [Category("Data.Limit")]
        [XmlAttribute]
        public double LowerLimit { get; set; }

        [Category("Data.Limit")]
        [XmlAttribute]
        public double UpperLimit { get; set; }

        [Category("Data.Limit")]
        [XmlAttribute]
        public double LowerLimitEx { get; set; }

        [Category("Data.Limit")]
        [XmlAttribute]
        public double UpperLimitEx { get; set; }

        [Category("Data")]
        [TypeConverter(typeof(TCUnitRef))]
        [XmlAttribute]
        public string PhysUnit { get; set; }

        [Category("Data")]
        [XmlAttribute]
        [DefaultValue(MONOTONY_TYPE.NotSet)]
        public MONOTONY_TYPE Monotony { get; set; }

        internal override bool parseParameterList(A2LParser parser, ref List<string> parameterList, int startIndex)
        {
            // No base parse is called, and reading starts at startIndex itself: first the name,
            // then the axis number.
            int i = startIndex;

            // AxisName
            Name = parameterList[i++];

            // AxisNo
            AxisNo = (ushort)parameterList[i++].parse2IntVal();

            // Unknown tokens are stepped over one at a time, and each known keyword consumes its
            // own arguments.
            while (i < parameterList.Count)
            {
                string token = parameterList[i++];

                switch (token)
                {
                    case A2LC_CONVERSION:
                        Conversion = parameterList[i++];
                        break;
                    case A2LC_Format:
                        Format = parameterList[i++];
                        break;
                    case A2LC_PhysUnit:
                        PhysUnit = parameterList[i++];
                        break;
                    case A2LC_INPUT_QUANTITY:
                        InputQuantity = parameterList[i++];
                        break;
                    case A2LC_Monotony:
                        Monotony = bravelia.ASAP2.Helpers.Extensions.parseEnum<MONOTONY_TYPE>(parameterList[i++], parser, this);
                        break;
                    case A2LC_LIMITS:
                        // The two values are ordered with Min and Max, so a pair given as 100 and
                        // -5 gives LowerLimit -5 and UpperLimit 100 whatever the input order.
                        double l1 = (parameterList[i++]).parse2DoubleVal();
                        double l2 = (parameterList[i++]).parse2DoubleVal();
                        LowerLimit = Math.Min(l1, l2);
                        UpperLimit = Math.Max(l1, l2);
                        break;
                    case A2LC_ExLimits:
                        // l1 and l2 are declared in the section above; switch sections share one
                        // scope, so they are reassigned here rather than redeclared.
                        l1 = (parameterList[i++]).parse2DoubleVal();
                        l2 = (parameterList[i++]).parse2DoubleVal();
                        LowerLimitEx = Math.Min(l1, l2);
                        UpperLimitEx = Math.Max(l1, l2);
                        break;
                }
            }
            return true;
        }
    }
}
