/*
 * Models an axis type definition and moves it between the parser's token list and the writer's
 * text output. parseParameterList calls the base parse on the same list, reads seven positional
 * values starting two entries after startIndex, then consumes optional keywords with their values.
 * writeNode emits the escaped description, then the positional values in the same order, then
 * calls writeBaseValues so the base classes add the limit pair and their optional keywords.
 * Deposit falls back lazily to the enclosing module's common deposit setting when none was parsed
 * or assigned.
 */
using bravelia.ASAP2;
using bravelia.ASAP2.Helpers;
using bravelia.Helpers;

using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.IO;
using System.Linq;
using System.Xml.Serialization;

namespace bravelia.ASAP2
{
    // DATA TYPES - CONVERSION / LIMIT / FORMAT/ RECORDLAYOUT / MAXDIFF / STEP SIZE / INPUT_QUANTITY
    public sealed class A2LTYPEDEF_AXIS : A2LTYPEDEF_RECORDLAYOUT_REF
    {
        /// <summary>
        /// Holds a deposit that was parsed or assigned here, or one copied in by the Deposit
        /// getter; NotSet means none yet.
        /// </summary>
        DEPOSIT_TYPE m_Deposit;
        string m_RefMeasurement;
        int m_MaxAxisPoints;
        MONOTONY_TYPE m_Monotony;


        public A2LTYPEDEF_AXIS()
        {
            Type = A2LType.TYPEDEF_AXIS;
        }

 
        internal override void writeNode(StreamWriter wr, int major, int minor, HashSet<string> filteredNodes)
        {
            try
            {
                var indent = getContextIndent(this, true);
                wr.WriteLine();
                // The description goes first. The values after it follow the order in which
                // parseParameterList reads them: input quantity, record layout, max diff,
                // conversion, max axis points.
                write(wr, indent, true, null, A2LNODE.escapeStr(Description));
                writeValue(wr, indent, null, InputQuantity);
                writeValue(wr, indent, null, RecordLayout);
                writeValue(wr, indent, null, A2LNODE.toDec(MaxDiff));
                writeValue(wr, indent, null, Conversion);
                writeValue(wr, indent, null, MaxAxisPoints.ToString());
                // Writes the lower and upper limit pair, then through the base chain the format,
                // unit, byte order, extended limits and step size.
                writeBaseValues(wr, indent);
                if (Monotony != MONOTONY_TYPE.NotSet)
                    write(wr, indent, false, A2LC_Monotony, Monotony.ToString());
                // Reads the field rather than Deposit. A deposit inherited from the module is
                // therefore written only if an earlier Deposit read has already copied it into the
                // field.
                if (m_Deposit != DEPOSIT_TYPE.NotSet)
                    write(wr, indent, false, A2LC_Deposit, m_Deposit.ToString());
            }       
            catch (Exception e)
            {
                throw new WriterException(this, string.Empty, e);
            }
            finally
            {
                // Runs even when a write above fails.
                base.writeNode(wr, major, minor, filteredNodes);
            }
        }


        internal A2LTYPEDEF_AXIS(int startLine) : base(startLine)
        { }


        [DefaultValue(null)]
        [XmlAttribute]
        [TypeConverter(typeof(Helpers.TCMeasurementRef))]
        [Category ("Data")]
        public string InputQuantity
        {
            get { return m_RefMeasurement; }
            set { m_RefMeasurement = value; }
        }


        [XmlAttribute]
        [Category ("Data")]
        public int MaxAxisPoints
        {
            get
            { return m_MaxAxisPoints; }

            set { m_MaxAxisPoints = value; }
        }


        [XmlAttribute]
        [DefaultValue(DEPOSIT_TYPE.ABSOLUTE)]
        [ReadOnly(true)]
        [Category("Data")]
        public DEPOSIT_TYPE Deposit
        {
            get
            {
                // Falls back to the module's common DEPOSIT value. When the module has no common
                // section the result stays NotSet, and the lookup repeats on the next read. Once a
                // value is found it is kept in the field.
                if (m_Deposit == DEPOSIT_TYPE.NotSet)
                    m_Deposit = getParent<A2LMODULE>().RefModCommon?.DEPOSIT ?? DEPOSIT_TYPE.NotSet;
                return m_Deposit;
            }
            set { m_Deposit = value; }
        }


        [XmlAttribute]
        [DefaultValue(MONOTONY_TYPE.NotSet)]
        [Category("Data")]
        public MONOTONY_TYPE Monotony
        {
            get { return m_Monotony; }
            set { m_Monotony = value; }
        }


        internal override bool parseParameterList(A2LParser parser, ref List<string> parameterList, int startIndex)
        {
            base.parseParameterList(parser, ref parameterList, startIndex);

            // The entries at startIndex and startIndex + 1 belong to the base parse; the axis's
            // own positional values start after them.
            int i = startIndex + 2;

            InputQuantity = parameterList[i++];
            RecordLayout = parameterList[i++];
            MaxDiff = parameterList[i++].parse2DoubleVal(false);
            Conversion = parameterList[i++];
            MaxAxisPoints = (int)parameterList[i++].parse2IntVal();
            // The limits may arrive in either order and are sorted: l = 100 and u = -5 give
            // LowerLimit -5 and UpperLimit 100.
            double l = parameterList[i++].parse2DoubleVal(false);
            double u = parameterList[i++].parse2DoubleVal(false);
            // Extended limits start equal to the normal ones. writeBaseValues therefore emits
            // EXTENDED_LIMITS only when the keyword below set different values.
            LowerLimitEx = LowerLimit = Math.Min(l, u);
            UpperLimitEx = UpperLimit = Math.Max(l, u);

            while (i < parameterList.Count)
            {
                switch (parameterList[i++])
                {
                    case A2LC_Format:
                        Format = parameterList[i++];
                        break;
                    case A2LC_PhysUnit:
                        PhysUnit = parameterList[i++];
                        break;
                    case A2LC_Deposit:
                        // Assigned to the field so that the Deposit getter's module fallback is
                        // not triggered during parsing.
                        m_Deposit = parameterList[i++].parseEnum<DEPOSIT_TYPE>(parser, this, false);
                        break;
                    case A2LC_Monotony:
                        Monotony = parameterList[i++].parseEnum<MONOTONY_TYPE>(parser, this, false);
                        break;
                    case A2LC_ByteOrder:
                        ByteOrder =parameterList[i++].parseEnum<BYTEORDER_TYPE>(parser, this, true);
                        break;
                    case A2LC_StepSize:
                        StepSize = parameterList[i++].parse2DoubleVal(false);
                        break;
                    case A2LC_ExLimits:
                        // Sorted the same way as the normal limits; the normal limits themselves
                        // stay unchanged.
                        l = parameterList[i++].parse2DoubleVal(false);
                        u = parameterList[i++].parse2DoubleVal(false);
                        LowerLimitEx = Math.Min(l, u);
                        UpperLimitEx = Math.Max(l, u);
                        break;
                }
            }

            return true;
        }
    }


}
