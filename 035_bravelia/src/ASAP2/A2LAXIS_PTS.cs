/*
 * Models an ASAP2 AXIS_PTS node: a block of axis point values in ECU memory, with its address,
 * input quantity, record layout, conversion and limits. A node is filled either by
 * parseParameterList from a parsed parameter list, or by the internal instance constructor from a
 * typedef axis with OVERWRITE entries applied. writeNode emits the same positional values and
 * optional keywords back out. The Deposit and RefMeasurement getters resolve values lazily through
 * the module and the project. getRefNodes searches the project's characteristic dictionary for
 * curves and maps whose axis descriptors point at this node.
 */
namespace bravelia.ASAP2
{
    using bravelia.ASAP2.Helpers;
    using bravelia.Helpers;

    using System;
    using System.Collections.Generic;
    using System.ComponentModel;
    using System.IO;
    using System.Linq;
    using System.Text;

    //------------------------------------------------------------------------------
    public sealed class A2LAXIS_PTS : A2LRECORD_LAYOUT_REF
    {
        /// <summary>
        /// Holds only an explicitly given DEPOSIT. NotSet makes the Deposit getter fall back to the
        /// module default, and it keeps writeNode from emitting a DEPOSIT keyword.
        /// </summary>
        private DEPOSIT_TYPE mDeposit;
        /// <summary>
        /// Cache for RefMeasurement, filled on the first lookup that finds a match.
        /// </summary>
        private A2LMEASUREMENT mRefMeasurement;

        public A2LAXIS_PTS() : base()
        {
            // Sets the node type for a freshly created, empty node.
            Type = A2LType.AXIS_PTS;
        }

        public A2LAXIS_PTS(A2LAXIS_PTS node, A2LNODE parent) : base(node, parent)
        {
            // Copies the raw field rather than Deposit, so an unset deposit stays unset in the
            // copy and keeps following the module default. The measurement cache is not copied, so
            // the copy resolves it again.
            this.mDeposit = node.mDeposit;
            InputQuantity = node.InputQuantity;
            MaxAxisPoints = node.MaxAxisPoints;
            Monotony = node.Monotony;
        }

        internal override void writeNode(StreamWriter wr, int major, int minor, HashSet<string> filteredNodes)
        {
            try
            {
                // Writes the positional values in a fixed order, then the optional keywords.
                string indent = getContextIndent(this, true);
                wr.WriteLine();
                write(wr, indent, true, null, escapeStr(Description));
                // The address is written in hex and MaxDiff in decimal; parseParameterList reads
                // both back through its numeric parsers.
                writeValue(wr, indent, null, toHex(Address));
                writeValue(wr, indent, null, InputQuantity);
                writeValue(wr, indent, null, this.mRecordLayout);
                writeValue(wr, indent, null, toDec(MaxDiff));
                writeValue(wr, indent, null, this.mConversion);
                writeValue(wr, indent, null, MaxAxisPoints.ToString());
                this.writeBaseValues(wr, indent);
                // Both keywords are written only when set. mDeposit is used instead of Deposit so
                // that an inherited module default is not turned into an explicit keyword.
                if (Monotony != MONOTONY_TYPE.NotSet) write(wr, indent, false, A2LC_Monotony, Monotony.ToString());
                if (mDeposit != DEPOSIT_TYPE.NotSet) write(wr, indent, false, A2LC_Deposit, mDeposit.ToString());
            }
            catch (Exception ex)
            {
                // Wraps any failure with a reference to this node.
                throw new WriterException(this, String.Empty, ex);
            }
            finally
            {
                // Sits in finally, so the base writer also runs when writing the values above
                // threw and the wrapped exception is on its way out.
                base.writeNode(wr, major, minor, filteredNodes);
            }
        }

        /// <summary>
        /// Used by the parser; the node is filled later by parseParameterList.
        /// </summary>
        internal A2LAXIS_PTS(int startLine) : base(startLine)
        {
        }

        /// <summary>
        /// Builds an axis-points node from a typedef axis for an instance. The typedef values are
        /// copied first, then the instance's OVERWRITE entries are applied, so the overwrites take
        /// priority.
        /// </summary>
        internal A2LAXIS_PTS(A2LMODULE module, A2LINSTANCE instance, A2LTYPEDEF_AXIS tdAxis) : base(module, instance, tdAxis)
        {
            Monotony = tdAxis.Monotony;
            MaxAxisPoints = tdAxis.MaxAxisPoints;
            Deposit = tdAxis.Deposit;
            InputQuantity = tdAxis.InputQuantity;

            // Apply overwrite entries
            foreach (A2LOVERWRITE overwrite in instance.getNodeList<A2LOVERWRITE>(false))
            {
                // Entries with AxisNo above zero are skipped; only entries with AxisNo zero or
                // below apply here. When several entries apply, the later ones win.
                if (overwrite.AxisNo > 0) continue;
                if (!string.IsNullOrEmpty(overwrite.InputQuantity)) InputQuantity = overwrite.InputQuantity;
                if (overwrite.Monotony != MONOTONY_TYPE.NotSet) Monotony = overwrite.Monotony;
            }

            addFromInstance(module, A2LType.AXIS_PTS, tdAxis);
            // Registers the node under its Name in the project's CharDict, replacing any entry
            // with the same name.
            module.getParent<A2LPROJECT>().CharDict[Name] = this;
        }

        //------------------------------------------------------------------------------
        #region PROPERTIES

        [TypeConverter(typeof(Helpers.TCMeasurementRef))]
        [System.Xml.Serialization.XmlAttribute]
        [Category("Data")]
        public string InputQuantity { get; set; }

        [Category("Data")]
        public int MaxAxisPoints { get; set; }

        [Category("Data")]
        [DefaultValue(DEPOSIT_TYPE.ABSOLUTE)]
        [ReadOnly(true)]
        public DEPOSIT_TYPE Deposit
        {
            get
            {
                // When unset, returns the module's common DEPOSIT, or ABSOLUTE when the module has
                // no common record.
                if (mDeposit == DEPOSIT_TYPE.NotSet)
                    return getParent<A2LMODULE>().RefModCommon?.DEPOSIT ?? DEPOSIT_TYPE.ABSOLUTE;
                else
                    return mDeposit;
            }
            set => mDeposit = value;
        }

        [Category("Data")]
        [DefaultValue(MONOTONY_TYPE.NotSet)]
        [System.Xml.Serialization.XmlAttribute]
        public MONOTONY_TYPE Monotony { get; set; }

        [Category("Data")]
        [System.Xml.Serialization.XmlIgnore]
        [ReadOnly(true)]
        public A2LMEASUREMENT RefMeasurement
        {
            get
            {
                // NO_INPUT_QUANTITY, like an empty name, means there is no measurement, so no
                // lookup is done.
                if (string.IsNullOrEmpty(InputQuantity) || InputQuantity == "NO_INPUT_QUANTITY")
                    return null;
                // Only a match is cached, so a failed lookup is tried again on each access.
                if (this.mRefMeasurement == null)
                    getParent<A2LPROJECT>().MeasDict.TryGetValue(InputQuantity, out this.mRefMeasurement);
                return this.mRefMeasurement;
            }
        }

        #endregion PROPERTIES

        //------------------------------------------------------------------------------
        #region METHODS

        public override IEnumerable<A2LNODE> getRefNodes()
        {
            // Checks every CharDict entry that is a characteristic with a CharType of CURVE or
            // higher. It compares each axis descriptor's RefAxisPtsRef with this node by
            // reference.
            A2LPROJECT project = getParent<A2LPROJECT>();
            List<A2LNODE> nodes = new List<A2LNODE>();
            foreach (A2LCHARACTERISTIC cr in project.CharDict.Values.Where(x => x as A2LCHARACTERISTIC != null && ((A2LCHARACTERISTIC)x).CharType >= CHAR_TYPE.CURVE))
            {
                foreach (A2LAXIS_DESCR axis in cr.enumChildNodes<A2LAXIS_DESCR>())
                {
                    if (axis.RefAxisPtsRef == this)
                    {
                        nodes.Add(cr);
                        // The break adds each characteristic only once, even when several of its
                        // axes use this node.
                        break;
                    }
                }
            }
            return nodes;
        }

        public override int getSize()
        {
            // The size comes from the record layout, with MaxAxisPoints as the element count.
            return calculateSize(int.MaxValue, RefRecordLayout, null, MaxAxisPoints);
        }

        internal override bool parseParameterList(A2LParser parser, ref List<string> parameterList, int startIndex)
        {
            base.parseParameterList(parser, ref parameterList, startIndex);
            // Positional reading starts two places after startIndex. R is advanced after each
            // value, so every read depends on the ones before it.
            int R = startIndex + 2;

            // The positional order here must match the write order in writeNode, or a written
            // file will not read back.
            Address = (uint)parameterList[R++].parse2IntVal();
            InputQuantity = parameterList[R++];
            this.mRecordLayout = parameterList[R++];
            MaxDiff = parameterList[R++].parse2DoubleVal(false);
            this.mConversion = parameterList[R++];
            MaxAxisPoints = (int)parameterList[R++].parse2IntVal();
            // The limits may appear in either order; for example min 100 and max 0 give a
            // LowerLimit of 0 and an UpperLimit of 100. The extended limits start out equal to
            // them and change only when EXTENDED_LIMITS follows.
            double min = parameterList[R++].parse2DoubleVal(false), max = parameterList[R++].parse2DoubleVal(false);
            LowerLimitEx = LowerLimit = Math.Min(min, max);
            UpperLimitEx = UpperLimit = Math.Max(min, max);

            // Each keyword consumes its own values by advancing R. An unrecognised keyword
            // consumes only itself and is ignored.
            while (R < parameterList.Count)
            {
                switch (parameterList[R++])
                {
                    case A2LC_ReadOnly: ReadOnly = true; break;
                    case A2LC_GuardRails: GuardRails = true; break;
                    case A2LC_Format: this.mFormat = parameterList[R++]; break;
                    case A2LC_PhysUnit: this.mPhysUnit = parameterList[R++]; break;
                    case A2LC_Deposit: mDeposit = parameterList[R++].parseEnum<DEPOSIT_TYPE>(parser, this, false); break;
                    case A2LC_Monotony: Monotony = parameterList[R++].parseEnum<MONOTONY_TYPE>(parser, this, false); break;
                    case A2LC_ByteOrder: this.mByteOrder = parameterList[R++].parseEnum<BYTEORDER_TYPE>(parser, this, true); break;
                    case A2LC_EcuAdrExt: AddressExtension = (int)parameterList[R++].parse2IntVal(); break;
                    case A2LC_DisplayId: this.mDisplayName = parameterList[R++]; break;
                    case A2LC_StepSize: StepSize = parameterList[R++].parse2DoubleVal(false); break;
                    case A2LC_MaxRefresh:
                        // MAX_REFRESH carries two values: first the unit, then the rate.
                        MaxRefreshUnit = (ScalingUnits)(int)parameterList[R++].parse2IntVal();
                        MaxRefreshRate = (int)parameterList[R++].parse2IntVal();
                        break;
                    case A2LC_ExLimits:
                        min = parameterList[R++].parse2DoubleVal(false);
                        max = parameterList[R++].parse2DoubleVal(false);
                        // The extended limits are put in order the same way as the normal ones.
                        LowerLimitEx = Math.Min(min, max);
                        UpperLimitEx = Math.Max(min, max);
                        break;
                    case A2LC_SymbolLink:
                        SymbolLink = parameterList[R++];
                        SymbolOffset = (int)parameterList[R++].parse2IntVal();
                        break;
                    case A2LC_ModelLink:
                        ModelLink = parameterList[R++];
                        break;
                    case A2LC_RefMemSeg: this.mMemorySegmentRef = parameterList[R++]; break;
                    case A2LC_CalAccess: CalibAccess = parameterList[R++].parseEnum<CALIBRATION_ACCESS>(parser, this, false); break;
                }
            }

            // Reports success whenever no exception was thrown.
            return true;
        }

        public override string getDescriptionAndAnnotation(bool addUserObjects, int maxLines)
        {
            StringBuilder desc = new StringBuilder();
            try
            {
                addMaxText(desc, Description);
                // Inserted at position 0, so the display name appears ahead of the description. It
                // is added only when it differs from Name.
                if (!string.IsNullOrEmpty(mDisplayName) && mDisplayName != Name) desc.Insert(0, "Displayname:\t" + DisplayName + "\n");
                A2LRECORD_LAYOUT rl = RefRecordLayout;
                A2LMEASUREMENT meas = RefMeasurement;
                desc.Append('\n');
                desc.Append(string.Format("Address:\t\t0x{0:X}\nElements:\t{1}\n", Address, MaxAxisPoints));
                // The data type shown is taken from the record layout's first AxisPts entry.
                DATA_TYPE valType = rl.AxisPts[0].DataType;
                // The unit comes from the input measurement and is empty when there is none.
                string unit = meas != null ? RefMeasurement.Unit : string.Empty;
                desc.Append(string.Format("Data type:\t{0}\n", valType));
                desc.Append(string.Format("Increment:\t{0} {1}\n", RefCompuMethod.getMinIncrement(LowerLimit, UpperLimit, getDecimalCount(Format), valType), unit));
                desc.Append(string.Format("Limits:\t\t{0}..{1} {2}\n", LowerLimit, UpperLimit, unit));
                // For example, with limits 0..100, extended limits of 0..100 add no line, -10..110
                // add one, and 5..5 add none, because equal bounds are skipped.
                if ((LowerLimitEx != LowerLimit || UpperLimitEx != UpperLimit) && LowerLimitEx != UpperLimitEx)
                    desc.Append(string.Format("Limits(ext):\t{0}..{1} {2}\n", LowerLimitEx, UpperLimitEx, unit));
            }
            catch { }
            // The empty catch lets any text built before an exception still reach the base
            // overload.
            return getDescriptionAndAnnotation(desc.ToString(), addUserObjects, maxLines);
        }

        #endregion METHODS
    }
}
