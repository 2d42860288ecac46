/*
 * Reads and writes calibration values for characteristics and axis-point records in a data file's
 * memory segments, converting between stored raw numbers and physical values. Each operation finds
 * the memory segment by address and builds a ValueAccess cursor. The cursor holds the segment, a
 * byte offset, the record layout, the conversion method, the data type, the byte order and the bit
 * mask. The operation then walks the layout entries in order, and each element read or written
 * moves the cursor's Offset forward. getValue and createValue pick the value class from the
 * characteristic type and read through readCharacteristicValue or readAxisPtsValue. setValue
 * writes through setCharacteristicValue or setAxisPtsValue, which can also write referenced
 * axis-point records and report the changed records to the data file.
 */
using System.Collections.Generic;
using System.Linq;
using bravelia.Helpers;

namespace bravelia.ASAP2.Values
{
    public static class CharacteristicValue
    {
        /// <summary>
        /// Mutable cursor shared by every read and write helper. Callers set DataType, CompuMethod,
        /// ByteOrder and Bitmask before each layout entry, and helpers advance Offset as they
        /// consume elements, so the order of calls fixes which bytes each element comes from.
        /// </summary>
        private sealed class ValueAccess
        {
            /// <summary>
            /// Alignment depends on the current DataType, so it must be read after DataType is set
            /// for the entry being processed.
            /// </summary>
            int Alignment => RecordLayout.getAlignment(DataType);

            /// <summary>
            /// Segment whose Data buffer supplies raw values; writes go back through setDataBytes
            /// on the same segment.
            /// </summary>
            internal MemorySegment MemSeg;
            /// <summary>
            /// Byte offset relative to the start of MemSeg, computed by callers as the element
            /// address minus the segment's base address.
            /// </summary>
            internal int Offset;
            internal A2LRECORD_LAYOUT RecordLayout;
            internal A2LCOMPU_METHOD CompuMethod;
            internal DATA_TYPE DataType;
            internal BYTEORDER_TYPE ByteOrder;
            /// <summary>
            /// All bits set means no masking. readRaw applies this mask unless asked not to, and
            /// writeRaw merges masked bits into the existing value only when it differs from all
            /// ones.
            /// </summary>
            internal ulong Bitmask = ulong.MaxValue;
            /// <summary>
            /// Left shift applied to a value before it is masked in writeRaw; only
            /// setCharacteristicValue sets it, so every other cursor keeps zero.
            /// </summary>
            internal int ShiftCount;

            /// <summary>
            /// Called at the start of each block read or write and before each single layout item,
            /// so the first element starts on the boundary the record layout requires for the
            /// current DataType.
            /// </summary>
            internal void align()
            {
                Offset = Offset.alignUp(Alignment);
            }

            /// <summary>
            /// With a static record layout, space for the maximum number of points is always
            /// reserved, so after the real elements the cursor must jump over the unused slots to
            /// reach the next layout entry. Dynamic layouts return at once because nothing is
            /// reserved.
            /// </summary>
            internal void skipUnused(object value, IEnumerable<A2LAXIS_DESCR> rawAxis)
            {
                if (!RecordLayout.StaticRecordLayout)
                    return;

                int length;
                // Length of a multidimensional array is its total element count, so a 3-by-4 map
                // gives 12.
                if (value is double[] value1) length = value1.Length;
                else if (value is double[,] value2) length = value2.Length;
                else if (value is double[,,] value3) length = value3.Length;
                else if (value is double[,,,] value4) length = value4.Length;
                else if (value is double[,,,,] value5) length = value5.Length;
                else throw new System.InvalidOperationException();

                // Reserved slots are the product of MaxAxisPoints over the given axes; an empty
                // axis list leaves the product at 1.
                int max = 1;
                foreach (var axis in rawAxis)
                    max *= axis.MaxAxisPoints;

                // Example: two axes with MaxAxisPoints 8 and 5 reserve 40 slots; a 6-by-4 value
                // array fills 24, so with a 2-byte data type the cursor moves forward 16 * 2 = 32
                // bytes.
                Offset += (max - length) * DataType.getSizeInByte();
            }
        }

        /// <summary>
        /// Shorthand for a plain forward write with absolute values, used for counts and value
        /// blocks.
        /// </summary>
        private static void writeValues(int count, ValueAccess f, double[] values)
            => writeValuesOrdered(count, f, INDEX_ORDER.INDEX_INCR, DEPOSIT_TYPE.ABSOLUTE, values);

        /// <summary>
        /// Writes count elements, each converted to raw with the cursor's CompuMethod and DataType,
        /// then moves the cursor one element size forward. Alignment happens once, before the first
        /// element, so consecutive elements are packed.
        /// </summary>
        private static void writeValuesOrdered(int count, ValueAccess f, INDEX_ORDER indexOrder, DEPOSIT_TYPE deposit, double[] values)
        {
            f.align();

            int size = f.DataType.getSizeInByte();
            // NaN is never used as a value: the first element always takes the absolute branch
            // before prev is assigned.
            double prev = double.NaN;
            for (int i = 0; i < count; i++)
            {
                // With INDEX_DECR the source index counts back from the end of the values array.
                // Example: with 3 values, steps 0, 1 and 2 take values[2], values[1] and
                // values[0].
                int idx = (indexOrder == INDEX_ORDER.INDEX_INCR) ? i : values.Length - 1 - i;
                double raw = f.CompuMethod.toRaw(f.DataType, values[idx]);
                // For DIFFERENCE deposit, every element after the first stores its raw value minus
                // the raw value of the element stored in the previous step.
                writeRaw(f, (deposit == DEPOSIT_TYPE.DIFFERENCE && i > 0) ? raw - prev : raw);
                prev = raw;
                f.Offset += size;
            }
        }

        /// <summary>
        /// Shorthand for a plain forward read with absolute values, used for counts and value
        /// blocks.
        /// </summary>
        private static void readValues(int count, ValueAccess f, double[] values)
            => readValuesOrdered(count, f, INDEX_ORDER.INDEX_INCR, DEPOSIT_TYPE.ABSOLUTE, values);

        /// <summary>
        /// Mirror of writeValuesOrdered. Each element is read with the cursor's Bitmask, rebuilt
        /// from a difference when needed, converted to physical and stored, and the cursor then
        /// moves one element size forward.
        /// </summary>
        private static void readValuesOrdered(int count, ValueAccess objData, INDEX_ORDER indexOrder, DEPOSIT_TYPE deposit, double[] values)
        {
            objData.align();

            int size = objData.DataType.getSizeInByte();
            double prev = double.NaN;
            for (int i = 0; i < count; i++)
            {
                double raw = readRaw(objData);
                // For DIFFERENCE deposit, the raw value of the element decoded in the previous
                // step is added, before the conversion.
                if (deposit == DEPOSIT_TYPE.DIFFERENCE && i > 0)
                    raw = raw + prev;
                // prev keeps the accumulated raw value, not the stored difference, so stored 10, 2
                // and 3 rebuild to 10, 12 and 15.
                prev = raw;

                // With INDEX_DECR the first element read lands in the last slot. Example: count 4
                // fills values[3], values[2], values[1], then values[0].
                values[(indexOrder == INDEX_ORDER.INDEX_DECR) ? count - 1 - i : i] = objData.CompuMethod.toPhysical(raw);
                objData.Offset += size;
            }
        }

        /// <summary>
        /// Wraps the axis-point array in a new value object of type T. The unit and decimal count
        /// come from the record only in Physical format; raw format gets zero decimals and an empty
        /// unit.
        /// </summary>
        private static T readAxisPtsValue<T>(MemorySegment memSeg, A2LAXIS_PTS axisPts, ValueObjectFormat format, IList<string> addressCheck = null) where T : ICharValue, new()
        {
            try
            {
                var value = new T() { Characteristic = axisPts, ValueFormat = format };
                if (format == ValueObjectFormat.Physical)
                {
                    value.DecimalCount = axisPts.DecimalCount;
                    value.Unit = axisPts.Unit;
                }
                else
                {
                    value.DecimalCount = 0;
                    value.Unit = string.Empty;
                }
                value.Value = readAxisPts(memSeg, axisPts, format, addressCheck);
                return value;
            }
            catch (System.IndexOutOfRangeException) // unknown address
            {
                // default is null for the reference value types used here, which callers see the
                // same as a missing segment.
                return default;
            }
        }

        /// <summary>
        /// Returns the axis points, or the rescale pairs when the layout has an AxisRescaleX entry,
        /// as a flat array. It returns null when the layout has neither an AxisPts nor an
        /// AxisRescaleX entry.
        /// </summary>
        private static double[] readAxisPts(MemorySegment memSeg, A2LAXIS_PTS record, ValueObjectFormat format, IList<string> addressCheck)
        {
            // Offset is the record's absolute address minus the segment base; it is cast to int,
            // so the record must lie within the segment's int range.
            var objData = new ValueAccess
            {
                MemSeg = memSeg,
                RecordLayout = record.RefRecordLayout,
                Offset = (int)((long)record.getAddress(addressCheck) - memSeg.Address),
                ByteOrder = record.ByteOrder
            };

            // A one-element array so the count can be filled by readValues. When the layout has no
            // count entry, MaxAxisPoints is used as the count.
            double[] count = { record.MaxAxisPoints };
            double[] values = null;

            foreach (var layoutItem in objData.RecordLayout.LayoutEntries)
            {
                objData.DataType = layoutItem.DataType;
                // When an optional layout entry is absent, the null-conditional yields null, which
                // no Position equals, so that branch never matches. The count entry must come
                // before the points in LayoutEntries for the stored count to size the points.
                if (layoutItem.Position == objData.RecordLayout.NoAxisPts[0]?.Position)
                {
                    objData.CompuMethod = A2LCOMPU_METHOD.mDefaultCompuMethod;
                    readValues(1, objData, count);
                    // A stored count outside 0 to MaxAxisPoints falls back to the maximum.
                    // Example: MaxAxisPoints 8 and stored 5 gives 5 points, while a stored 200
                    // gives 8.
                    if (count[0] < 0 || count[0] > record.MaxAxisPoints)
                        count[0] = record.MaxAxisPoints;
                }
                else if (layoutItem.Position == objData.RecordLayout.AxisPts[0]?.Position)
                {
                    objData.CompuMethod = (format == ValueObjectFormat.Physical) ? record.RefCompuMethod : A2LCOMPU_METHOD.mDefaultCompuMethod;
                    // The cast truncates a fractional count, and a stored count of 0 gives an
                    // empty array.
                    values = new double[(int)count[0]];
                    readValuesOrdered((int)count[0], objData, objData.RecordLayout.AxisPts[0].IndexOrder, record.Deposit, values);
                }
                else if (layoutItem.Position == objData.RecordLayout.NoRescaleX?.Position)
                {
                    objData.CompuMethod = A2LCOMPU_METHOD.mDefaultCompuMethod;
                    readValues(1, objData, count);
                    // The rescale-pair count is capped at MaxNoRescalePairs, so a stored 12 with a
                    // maximum of 8 reads 8 pairs.
                    count[0] = System.Math.Min(count[0], objData.RecordLayout.AxisRescaleX.MaxNoRescalePairs);
                }
                else if (layoutItem.Position == objData.RecordLayout.AxisRescaleX?.Position)
                {
                    objData.CompuMethod = (format == ValueObjectFormat.Physical) ? record.RefCompuMethod : A2LCOMPU_METHOD.mDefaultCompuMethod;
                    // Each rescale pair is two elements, so a count of 3 reads 6 values in the
                    // entry's index order and deposit mode.
                    values = new double[(int)count[0] * 2];
                    readValuesOrdered(values.Length, objData, objData.RecordLayout.AxisRescaleX.IndexOrder, record.Deposit, values);
                }
                else // align only
                {
                    // Entries this reader does not use are still aligned and stepped over one
                    // element wide, so later entries start at the right offset.
                    objData.align();
                    objData.Offset += objData.DataType.getSizeInByte();
                }
            }
            // values stays null when neither points nor rescale pairs were found in the layout.
            return values;
        }

        /// <summary>
        /// Writes the number of points and the points themselves in layout order, using the same
        /// cursor stepping as readAxisPts. Any other layout entry, including rescale entries, is
        /// only aligned and skipped.
        /// </summary>
        private static void writeAxisPts(MemorySegment memSeg, A2LAXIS_PTS record, double[] count, ValueObjectFormat format, IList<string> addressCheck)
        {
            var objData = new ValueAccess
            {
                MemSeg = memSeg,
                RecordLayout = record.RefRecordLayout,
                Offset = (int)((long)record.getAddress(addressCheck) - memSeg.Address),
                ByteOrder = record.ByteOrder
            };

            // The written count is capped at MaxAxisPoints. Example: 10 supplied points with
            // MaxAxisPoints 8 store a count of 8 and write 8 points.
            double[] dcount = { System.Math.Min(record.MaxAxisPoints, count.Length) };
            foreach (var layoutItem in objData.RecordLayout.LayoutEntries)
            {
                objData.DataType = layoutItem.DataType;
                // The count is written with the default conversion, so it is stored as the plain
                // number of points.
                if (layoutItem.Position == objData.RecordLayout.NoAxisPts[0]?.Position)
                {
                    objData.CompuMethod = A2LCOMPU_METHOD.mDefaultCompuMethod;
                    writeValues(1, objData, dcount);
                }
                else if (layoutItem.Position == objData.RecordLayout.AxisPts[0]?.Position)
                {
                    objData.CompuMethod = (format == ValueObjectFormat.Physical) ? record.RefCompuMethod : A2LCOMPU_METHOD.mDefaultCompuMethod;
                    // Points are converted with the record's conversion only in Physical format,
                    // and written in the layout's index order and the record's deposit mode.
                    writeValuesOrdered((int)dcount[0], objData, objData.RecordLayout.AxisPts[0].IndexOrder, record.Deposit, count);
                }
                else // align only
                {
                    objData.align();
                    objData.Offset += objData.DataType.getSizeInByte();
                }
            }
        }

        /// <summary>
        /// Fills axisValues and the function values of a curve, map or cuboid by walking the layout
        /// entries with the shared cursor, then computes fixed axes from parameters or from
        /// operands in memory. values is passed by ref because a count stored in memory can replace
        /// it with a smaller array.
        /// </summary>
        private static void readAxesAndValues(ValueAccess objData, ValueObjectFormat format, IList<A2LAXIS_DESCR> axisDesc, int[] countArray, double[][] axisValues, ref object values)
        {
            // One conversion per axis, indexed like axisDesc; raw format uses the default
            // conversion for every axis.
            var compuList = new List<A2LCOMPU_METHOD>();
            foreach (var rawAxis in axisDesc)
                compuList.Add((format == ValueObjectFormat.Physical) ? rawAxis.RefCompuMethod : A2LCOMPU_METHOD.mDefaultCompuMethod);

            foreach (var layoutItem in objData.RecordLayout.LayoutEntries)
            {
                int idx = layoutItem.AxisIdx;
                objData.DataType = layoutItem.DataType;
                // AxisIdx is negative for entries not tied to an axis; raw stays null for them.
                A2LAXIS_DESCR raw = (idx >= 0) ? axisDesc[idx] : null;

                // The function values are read by the accessor for the array's rank. values must
                // already hold an array of that rank, and skipUnused then jumps over reserved
                // slots in static layouts.
                if (layoutItem is A2LRECORD_LAYOUT.FncValuesLayoutDesc)
                {
                    switch (axisDesc.Count)
                    {
                        case 1:
                            var values1 = (double[])values;
                            accessCurve(false, objData, compuList, axisValues, values1);
                            objData.skipUnused(values1, axisDesc);
                            break;
                        case 2:
                            var values2 = (double[,])values;
                            accessMap(false, objData, compuList, axisValues, values2);
                            objData.skipUnused(values2, axisDesc);
                            break;
                        case 3:
                            var values3 = (double[,,])values;
                            accessCuboid(false, objData, values3);
                            objData.skipUnused(values3, axisDesc);
                            break;
                        case 4:
                            var values4 = (double[,,,])values;
                            accessCube4(false, objData, values4);
                            objData.skipUnused(values4, axisDesc);
                            break;
                        case 5:
                            var values5 = (double[,,,,])values;
                            accessCube5(false, objData, values5);
                            objData.skipUnused(values5, axisDesc);
                            break;
                        default:
                            break;
                    }
                }
                else if (layoutItem is A2LRECORD_LAYOUT.AxisRescaleLayoutDesc axisRescale)
                {
                    // Rescale pairs are read with the default conversion only to move the cursor
                    // past them; the cursor's previous conversion is put back so the function
                    // values still use the characteristic's conversion.
                    double[] rescalePairs = new double[axisRescale.MaxNoRescalePairs * 2];
                    A2LCOMPU_METHOD compuTemp1 = objData.CompuMethod;
                    objData.CompuMethod = A2LCOMPU_METHOD.mDefaultCompuMethod;
                    readValues(axisRescale.MaxNoRescalePairs * 2, objData, rescalePairs);
                    objData.CompuMethod = compuTemp1;
                }
                else if (layoutItem is A2LRECORD_LAYOUT.AxisPtsLayoutDesc axisPts)
                {
                    // In the alternating index modes, axes 0 and 1 are read by accessCurve or
                    // accessMap together with the function values, so their own axis and count
                    // entries are skipped here without moving the cursor.
                    if (idx < 2 && objData.RecordLayout.FncValues.IndexMode >= INDEX_MODE.ALTERNATE_WITH_X)
                        continue;
                    A2LCOMPU_METHOD compuTemp2 = objData.CompuMethod;
                    objData.CompuMethod = compuList[idx];
                    // Each axis is read with its own conversion and deposit mode and sized by
                    // countArray. The cursor's CompuMethod is restored afterwards for the entries
                    // that follow.
                    readValuesOrdered(countArray[idx], objData, axisPts.IndexOrder, raw.Deposit, axisValues[idx]);
                    objData.skipUnused(axisValues[idx], new[] { raw });
                    objData.CompuMethod = compuTemp2;
                }
                else if (idx >= 0 && layoutItem == objData.RecordLayout.NoAxisPts[idx])
                {
                    if (idx < 2 && objData.RecordLayout.FncValues.IndexMode >= INDEX_MODE.ALTERNATE_WITH_X)
                        continue;

                    objData.align();
                    // The stored count is read with the full mask, ignoring the characteristic's
                    // Bitmask.
                    double count = readRaw(objData, true);
                    objData.Offset += objData.DataType.getSizeInByte();

                    // A stored count is only applied when it lies strictly between 0 and
                    // MaxAxisPoints and its entry comes before the function values; otherwise the
                    // preallocated sizes stay.
                    if (count > 0.0 &&
                        count < raw.MaxAxisPoints &&
                        layoutItem.Position < objData.RecordLayout.FncValues.Position)
                    {
                        // Example: MaxAxisPoints 10 and stored count 6 shrink this axis to 6
                        // points and rebuild values, so a map becomes 6 by the other axis's count.
                        countArray[idx] = (int)count;
                        axisValues[idx] = new double[countArray[idx]];
                        switch (axisDesc.Count)
                        {
                            case 1:
                                values = new double[countArray[0]];
                                break;
                            case 2:
                                values = new double[countArray[0], countArray[1]];
                                break;
                            case 3:
                                values = new double[countArray[0], countArray[1], countArray[2]];
                                break;
                            case 4:
                                values = new double[countArray[0], countArray[1], countArray[2], countArray[3]];
                                break;
                            case 5:
                                values = new double[countArray[0], countArray[1], countArray[2], countArray[3], countArray[4]];
                                break;
                            default:
                                break;
                        }
                    }
                }
                else // align only
                {
                    objData.align();
                    objData.Offset += objData.DataType.getSizeInByte();
                }
            }

            // After the layout walk, fixed axes, which have no points stored in memory, are
            // computed. The sources are tried in this order: FixAxisPar, shift operands,
            // FixAxisParDist, distance operands, then a fixed value list.
            for (int i = 0; i < axisDesc.Count; i++)
            {
                var rawAxis = axisDesc[i];
                if (rawAxis.AxisType == AXIS_TYPE.FIX_AXIS)
                {
                    var axis = compuList[i];
                    var axisParams = rawAxis.FixAxisPar;
                    if (axisParams != null)
                    {
                        // Points are Offset plus x times 2 to the power Shift, converted to
                        // physical. Example: Offset 0 and Shift 2 give raw 0, 4, 8 and so on,
                        // capped at both Numberapo and the array length.
                        double attrib = System.Math.Pow(2.0, axisParams.Shift);
                        for (int x = 0, numApo = System.Math.Min(axisParams.Numberapo, axisValues[i].Length); x < numApo; x++)
                            axisValues[i][x] = axis.toPhysical(axisParams.Offset + x * attrib);
                    }
                    else if (objData.RecordLayout.ShiftOp != null && objData.RecordLayout.ShiftOp[i] != null)
                    {
                        var offset = objData.RecordLayout.Offset[i];
                        // The offset and shift operands are fetched from the data at the index
                        // A2LRECORD_LAYOUT_REF.calculateSize returns for their layout positions,
                        // unmasked and in the characteristic's byte order.
                        int index = A2LRECORD_LAYOUT_REF.calculateSize(offset.Position, objData.RecordLayout, axisDesc, 0);
                        double attribOffset = objData.MemSeg.Data.getSingleRawValue(index, offset.DataType, objData.ByteOrder, ulong.MaxValue);
                        var shiftOp = objData.RecordLayout.ShiftOp[i];
                        index = A2LRECORD_LAYOUT_REF.calculateSize(shiftOp.Position, objData.RecordLayout, axisDesc, 0);
                        double shift = objData.MemSeg.Data.getSingleRawValue(index, shiftOp.DataType, objData.ByteOrder, ulong.MaxValue);
                        // The shift value read from memory is an exponent, so a stored 3 spaces
                        // the raw points 8 apart starting at the stored offset.
                        double attribShift = System.Math.Pow(2.0, shift);
                        for (int x = 0; x < countArray[i]; x++)
                            axisValues[i][x] = axis.toPhysical(attribOffset + x * attribShift);
                    }
                    else
                    {
                        // Points are Offset plus x times Distance. Example: Offset 100 and
                        // Distance 25 give raw 100, 125, 150 and so on, then each is converted to
                        // physical.
                        var arrayParams = rawAxis.FixAxisParDist;
                        if (arrayParams != null)
                        {
                            for (int x = 0, numApo = System.Math.Min(arrayParams.Numberapo, axisValues[i].Length); x < numApo; x++)
                                axisValues[i][x] = axis.toPhysical(arrayParams.Offset + x * arrayParams.Distance);
                        }
                        else if (objData.RecordLayout.DistOp != null && objData.RecordLayout.DistOp[i] != null)
                        {
                            var offset = objData.RecordLayout.Offset[i];
                            int index = A2LRECORD_LAYOUT_REF.calculateSize(offset.Position, objData.RecordLayout, axisDesc, 0);
                            double attribOffset = objData.MemSeg.Data.getSingleRawValue(index, offset.DataType, objData.ByteOrder, ulong.MaxValue);

                            var distOp = objData.RecordLayout.DistOp[i];
                            index = A2LRECORD_LAYOUT_REF.calculateSize(distOp.Position, objData.RecordLayout, axisDesc, 0);
                            // Here the stored value is used directly as the step between raw
                            // points, not as an exponent.
                            double attribShift = objData.MemSeg.Data.getSingleRawValue(index, distOp.DataType, objData.ByteOrder, ulong.MaxValue);

                            for (int x = 0; x < countArray[i]; x++)
                                axisValues[i][x] = axis.toPhysical(attribOffset + x * attribShift);
                        }
                        else
                        {
                            // The explicit value list is copied as given, with no conversion, up
                            // to the shorter of the list and the axis array.
                            var fixingAxisValues = rawAxis.getNode<A2LFIX_AXIS_PAR_LIST>();
                            if (fixingAxisValues != null)
                            {
                                for (int x = 0, numValues = System.Math.Min(fixingAxisValues.Values.Count, axisValues[i].Length); x < numValues; x++)
                                    axisValues[i][x] = fixingAxisValues.Values[x];
                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Reads a characteristic of any supported type into a new value object of type T. The
        /// cursor starts at the characteristic's address with the function-value data type, and the
        /// type switch decides how many elements to read and in what shape.
        /// </summary>
        private static T readCharacteristicValue<T>(MemorySegment memSeg, A2LCHARACTERISTIC characteristic, ValueObjectFormat format, IList<string> addressCheck) where T : ICharValue, new()
        {
            var value = new T() { Characteristic = characteristic, ValueFormat = format };
            // Raw format drops the unit and decimal count, matching the default conversion used
            // for the cursor below.
            value.Unit = (format == ValueObjectFormat.Physical) ? characteristic.Unit : string.Empty;
            value.DecimalCount = (format == ValueObjectFormat.Physical) ? characteristic.DecimalCount : 0;

            var objData = new ValueAccess
            {
                MemSeg = memSeg,
                RecordLayout = characteristic.RefRecordLayout,
                CompuMethod = (format == ValueObjectFormat.Physical) ? characteristic.RefCompuMethod : A2LCOMPU_METHOD.mDefaultCompuMethod,
                Offset = (int)((long)characteristic.getAddress(addressCheck) - memSeg.Address),
                Bitmask = characteristic.Bitmask,
                ByteOrder = characteristic.ByteOrder,
                DataType = characteristic.RefRecordLayout.FncValues.DataType,
            };

            object values = null;
            switch (characteristic.CharType)
            {
                case CHAR_TYPE.VALUE:
                    // A single value is read with the characteristic's Bitmask and converted once.
                    values = objData.CompuMethod.toPhysical(readRaw(objData));
                    break;
                case CHAR_TYPE.ASCII:
                    // getDataBytes takes an absolute address, so the segment base is added back to
                    // the relative offset.
                    byte[] data = objData.MemSeg.getDataBytes(memSeg.Address + objData.Offset, (uint)characteristic.getNumberOfElements());
                    // Strings have no raw form, so the value is always marked Physical whatever
                    // format was requested.
                    value.ValueFormat = ValueObjectFormat.Physical;
                    var encoding = characteristic.Encoding switch
                    {
                        EncodingType.UTF8 => System.Text.Encoding.UTF8,
                        EncodingType.UTF16 => System.Text.Encoding.Unicode,
                        EncodingType.UTF32 => System.Text.Encoding.UTF32,
                        _ => System.Text.Encoding.ASCII,
                    };
                    // The decoded text is trimmed of NUL characters at both ends, so a zero-padded
                    // buffer yields only the text.
                    values = encoding.GetString(data).Trim('\0');
                    break;
                case CHAR_TYPE.VAL_BLK:
                    // A value block is read as a flat array of getNumberOfElements entries in
                    // increasing order.
                    double[] count = new double[characteristic.getNumberOfElements()];
                    readValues(count.Length, objData, count);
                    values = count;
                    break;
                case CHAR_TYPE.CURVE:
                case CHAR_TYPE.MAP:
                case CHAR_TYPE.CUBOID:
                case CHAR_TYPE.CUBE_4:
                case CHAR_TYPE.CUBE_5:
                    // For axis-bearing types, each axis first gets a points array and a count.
                    // These sizes are then used to allocate the function-value array before the
                    // memory walk, which may still shrink them.
                    var axisDesc = characteristic.getNodeList<A2LAXIS_DESCR>();

                    var unitAxis = new List<string>();
                    var decimalCountAxis = new List<int>();
                    var countArray = new int[axisDesc.Count];
                    value.AxisValue = new double[axisDesc.Count][];
                    for (int i = 0; i < axisDesc.Count; i++)
                    {
                        var rawAxis = axisDesc[i];
                        unitAxis.Add((format == ValueObjectFormat.Physical) ? rawAxis.Unit : string.Empty);
                        decimalCountAxis.Add((format == ValueObjectFormat.Physical) ? A2LCONVERSION_REF.getDecimalCount(rawAxis.Format) : 0);
                        switch (rawAxis.AxisType)
                        {
                            case AXIS_TYPE.COM_AXIS:
                            case AXIS_TYPE.RES_AXIS:
                                var ap = rawAxis.RefAxisPtsRef;
                                // Shared and rescale axes live in their own axis-point record,
                                // which can be in a different memory segment, so its segment is
                                // looked up by that record's address.
                                var ms = memSeg.DataFile.findMemSeg(ap.getAddress(addressCheck));
                                value.AxisValue[i] = readAxisPts(ms, ap, format, addressCheck);
                                countArray[i] = value.AxisValue[i].Length;
                                break;
                            case AXIS_TYPE.CURVE_AXIS:
                                var ca = rawAxis.RefCurveAxisRef;
                                var ms1 = memSeg.DataFile.findMemSeg(ca.getAddress(addressCheck));
                                // A curve axis is read as a full curve characteristic, and its
                                // first axis is taken as this axis. That read goes through this
                                // same method, so the referenced curve must not refer back to this
                                // characteristic.
                                value.AxisValue[i] = ((ICharValue)readCharacteristicValue<CurveValue>(ms1, ca, format, addressCheck)).AxisValue[0];
                                countArray[i] = value.AxisValue[i].Length;
                                break;
                            default:
                                // Standard and fixed axes start at MaxAxisPoints;
                                // readAxesAndValues fills them from memory or from fixed-axis
                                // parameters.
                                value.AxisValue[i] = new double[rawAxis.MaxAxisPoints];
                                countArray[i] = rawAxis.MaxAxisPoints;
                                break;
                        }
                    }

                    value.UnitAxis = unitAxis.ToArray();
                    value.DecimalCountAxis = decimalCountAxis.ToArray();

                    // The array rank matches the number of axis descriptions; more than five axes
                    // is rejected.
                    switch (axisDesc.Count)
                    {
                        case 1:
                            values = new double[countArray[0]];
                            break;
                        case 2:
                            values = new double[countArray[0], countArray[1]];
                            break;
                        case 3:
                            values = new double[countArray[0], countArray[1], countArray[2]];
                            break;
                        case 4:
                            values = new double[countArray[0], countArray[1], countArray[2], countArray[3]];
                            break;
                        case 5:
                            values = new double[countArray[0], countArray[1], countArray[2], countArray[3], countArray[4]];
                            break;
                        default:
                            throw new System.NotSupportedException(axisDesc.Count.ToString());
                    }

                    // values can be replaced inside this call when a stored count is smaller than
                    // the preallocated size.
                    readAxesAndValues(objData, format, axisDesc, countArray, value.AxisValue, ref values);
                    break;
            }
            value.Value = values;

            return value;
        }

        /// <summary>
        /// Reads or writes a one-dimensional curve at the cursor, depending on write. Axis points
        /// are only touched in ALTERNATE_WITH_X mode, and every element uses the same DataType.
        /// </summary>
        private static void accessCurve(bool write, ValueAccess objData, List<A2LCOMPU_METHOD> compuList, double[][] axisValues, double[] values)
        {
            int xCount = values.GetLength(0);
            int elemSize = objData.DataType.getSizeInByte();

            objData.align();
            switch (objData.RecordLayout.FncValues.IndexMode)
            {
                case INDEX_MODE.COLUMN_DIR:
                case INDEX_MODE.ROW_DIR:
                    // For a single dimension, column and row order store the same sequence, one
                    // element after another.
                    for (int x = 0; x < xCount; x++)
                    {
                        if (write)
                        {
                            double raw = objData.CompuMethod.toRaw(objData.DataType, values[x]);
                            if (double.IsNaN(raw))
                                throw new System.ApplicationException();
                            writeRaw(objData, raw);
                        }
                        else
                            values[x] = objData.CompuMethod.toPhysical(readRaw(objData));
                        objData.Offset += elemSize;
                    }
                    break;
                // Memory holds pairs of axis point then function value, so 3 points take 6
                // elements: x0, v0, x1, v1, x2, v2.
                case INDEX_MODE.ALTERNATE_WITH_X:
                    for (int x = 0; x < xCount; x++)
                    {
                        if (write)
                        {
                            double rawAxis = compuList[0].toRaw(objData.DataType, axisValues[0][x]);
                            writeRaw(objData, rawAxis);
                            objData.Offset += elemSize;

                            double raw = objData.CompuMethod.toRaw(objData.DataType, values[x]);
                            if (double.IsNaN(raw))
                                throw new System.ApplicationException();
                            writeRaw(objData, raw);
                        }
                        else
                        {
                            // Axis points are read with the full mask, while function values below
                            // use the characteristic's Bitmask.
                            axisValues[0][x] = compuList[0].toPhysical(readRaw(objData, true));
                            objData.Offset += elemSize;
                            values[x] = objData.CompuMethod.toPhysical(readRaw(objData));
                        }
                        objData.Offset += elemSize;
                    }
                    break;
                default:
                    throw new System.NotSupportedException(objData.RecordLayout.FncValues.IndexMode.ToString());
            }
        }

        /// <summary>
        /// Reads or writes a map at the cursor, depending on write. values[x, y] holds x along
        /// dimension 0 and y along dimension 1. The index mode fixes the memory order and whether
        /// axis points are interleaved.
        /// </summary>
        private static void accessMap(bool write, ValueAccess objData, List<A2LCOMPU_METHOD> compuList, double[][] axisValues, double[,] values)
        {
            int xCount = values.GetLength(0);
            int yCount = values.GetLength(1);
            int elemSize = objData.DataType.getSizeInByte();

            objData.align();
            switch (objData.RecordLayout.FncValues.IndexMode)
            {
                // COLUMN_DIR runs y fastest. Example: a 2-by-3 map is stored as [0,0], [0,1],
                // [0,2], [1,0], [1,1], [1,2].
                case INDEX_MODE.COLUMN_DIR:
                    for (int x = 0; x < xCount; x++)
                        for (int y = 0; y < yCount; y++)
                        {
                            if (write)
                            {
                                double raw = objData.CompuMethod.toRaw(objData.DataType, values[x, y]);
                                if (double.IsNaN(raw))
                                    throw new System.ApplicationException();
                                writeRaw(objData, raw);
                            }
                            else
                                values[x, y] = objData.CompuMethod.toPhysical(readRaw(objData));
                            objData.Offset += elemSize;
                        }
                    break;
                // ROW_DIR runs x fastest. Example: a 2-by-3 map is stored as [0,0], [1,0], [0,1],
                // [1,1], [0,2], [1,2].
                case INDEX_MODE.ROW_DIR:
                    for (int y = 0; y < yCount; y++)
                        for (int x = 0; x < xCount; x++)
                        {
                            if (write)
                            {
                                double raw = objData.CompuMethod.toRaw(objData.DataType, values[x, y]);
                                if (double.IsNaN(raw))
                                    throw new System.ApplicationException();
                                writeRaw(objData, raw);
                            }
                            else
                                values[x, y] = objData.CompuMethod.toPhysical(readRaw(objData));
                            objData.Offset += elemSize;
                        }
                    break;
                // Each x axis point is followed by all y values for that x. Example: a 2-by-3 map
                // stores x0, v[0,0..2], x1, v[1,0..2], which is 8 elements.
                case INDEX_MODE.ALTERNATE_WITH_X:
                    for (int x = 0; x < xCount; x++)
                    {
                        if (write)
                        {
                            double rawAxis = compuList[0].toRaw(objData.DataType, axisValues[0][x]);
                            writeRaw(objData, rawAxis);
                        }
                        else
                            axisValues[0][x] = compuList[0].toPhysical(readRaw(objData, true));
                        objData.Offset += elemSize;
                        for (int y = 0; y < yCount; y++)
                        {
                            if (write)
                            {
                                double raw = objData.CompuMethod.toRaw(objData.DataType, values[x, y]);
                                if (double.IsNaN(raw))
                                    throw new System.ApplicationException();
                                writeRaw(objData, raw);
                            }
                            else
                                values[x, y] = objData.CompuMethod.toPhysical(readRaw(objData));
                            objData.Offset += elemSize;
                        }
                    }
                    break;
                // Each y axis point is followed by all x values for that y, using axis 1's
                // conversion for the point.
                case INDEX_MODE.ALTERNATE_WITH_Y:
                    for (int y = 0; y < yCount; y++)
                    {
                        if (write)
                        {
                            double rawAxis = compuList[1].toRaw(objData.DataType, axisValues[1][y]);
                            writeRaw(objData, rawAxis);
                        }
                        else
                            axisValues[1][y] = compuList[1].toPhysical(readRaw(objData, true));
                        objData.Offset += elemSize;
                        for (int x = 0; x < xCount; x++)
                        {
                            if (write)
                            {
                                double raw = objData.CompuMethod.toRaw(objData.DataType, values[x, y]);
                                if (double.IsNaN(raw))
                                    throw new System.ApplicationException();
                                writeRaw(objData, raw);
                            }
                            else
                                values[x, y] = objData.CompuMethod.toPhysical(readRaw(objData));
                            objData.Offset += elemSize;
                        }
                    }
                    break;
                default:
                    throw new System.NotSupportedException(objData.RecordLayout.FncValues.IndexMode.ToString());
            }
        }

        /// <summary>
        /// Reads or writes a cuboid as a stack of maps along dimension 2, which is the outermost
        /// loop. Each layer uses the same column or row order as accessMap; alternating modes are
        /// not supported.
        /// </summary>
        private static void accessCuboid(bool write, ValueAccess objData, double[,,] values)
        {
            int xCount = values.GetLength(0);
            int yCount = values.GetLength(1);
            int elemSize = objData.DataType.getSizeInByte();

            objData.align();
            switch (objData.RecordLayout.FncValues.IndexMode)
            {
                case INDEX_MODE.COLUMN_DIR:
                    // Example for COLUMN_DIR with size 2-by-2-by-2: layer z=0 stores [0,0,0],
                    // [0,1,0], [1,0,0], [1,1,0], and layer z=1 follows.
                    for (int z = 0; z < values.GetLength(2); z++)
                        for (int x = 0; x < xCount; x++)
                            for (int y = 0; y < yCount; y++)
                            {
                                if (write)
                                {
                                    double raw = objData.CompuMethod.toRaw(objData.DataType, values[x, y, z]);
                                    if (double.IsNaN(raw))
                                        throw new System.ApplicationException();
                                    writeRaw(objData, raw);
                                }
                                else
                                    values[x, y, z] = objData.CompuMethod.toPhysical(readRaw(objData));
                                objData.Offset += elemSize;
                            }
                    break;
                case INDEX_MODE.ROW_DIR:
                    for (int z = 0; z < values.GetLength(2); z++)
                        for (int y = 0; y < yCount; y++)
                            for (int x = 0; x < xCount; x++)
                            {
                                if (write)
                                {
                                    double raw = objData.CompuMethod.toRaw(objData.DataType, values[x, y, z]);
                                    if (double.IsNaN(raw))
                                        throw new System.ApplicationException();
                                    writeRaw(objData, raw);
                                }
                                else
                                    values[x, y, z] = objData.CompuMethod.toPhysical(readRaw(objData));
                                objData.Offset += elemSize;
                            }
                    break;
                default:
                    throw new System.NotSupportedException(objData.RecordLayout.FncValues.IndexMode.ToString());
            }
        }

        /// <summary>
        /// Same scheme as accessCuboid with one more level: dimension 3 is outermost, then
        /// dimension 2, then the x/y order of the index mode.
        /// </summary>
        private static void accessCube4(bool write, ValueAccess objData, double[,,,] values)
        {
            int xCount = values.GetLength(0);
            int yCount = values.GetLength(1);
            int elemSize = objData.DataType.getSizeInByte();

            objData.align();
            switch (objData.RecordLayout.FncValues.IndexMode)
            {
                case INDEX_MODE.COLUMN_DIR:
                    for (int z = 0; z < values.GetLength(3); z++)
                        for (int z2 = 0; z2 < values.GetLength(2); z2++)
                            for (int x = 0; x < xCount; x++)
                                for (int y = 0; y < yCount; y++)
                                {
                                    if (write)
                                    {
                                        double raw = objData.CompuMethod.toRaw(objData.DataType, values[x, y, z2, z]);
                                        if (double.IsNaN(raw))
                                            throw new System.ApplicationException();
                                        writeRaw(objData, raw);
                                    }
                                    else
                                        values[x, y, z2, z] = objData.CompuMethod.toPhysical(readRaw(objData));
                                    objData.Offset += elemSize;
                                }
                    break;
                case INDEX_MODE.ROW_DIR:
                    for (int z = 0; z < values.GetLength(3); z++)
                        for (int z2 = 0; z2 < values.GetLength(2); z2++)
                            for (int y = 0; y < yCount; y++)
                                for (int x = 0; x < xCount; x++)
                                {
                                    if (write)
                                    {
                                        double raw = objData.CompuMethod.toRaw(objData.DataType, values[x, y, z2, z]);
                                        if (double.IsNaN(raw))
                                            throw new System.ApplicationException();
                                        writeRaw(objData, raw);
                                    }
                                    else
                                        values[x, y, z2, z] = objData.CompuMethod.toPhysical(readRaw(objData));
                                    objData.Offset += elemSize;
                                }
                    break;
                default:
                    throw new System.NotSupportedException(objData.RecordLayout.FncValues.IndexMode.ToString());
            }
        }

        /// <summary>
        /// Same scheme for five dimensions: the loops go from dimension 4 down to dimension 2, then
        /// x and y in the order of the index mode.
        /// </summary>
        private static void accessCube5(bool write, ValueAccess objData, double[,,,,] values)
        {
            int xCount = values.GetLength(0);
            int yCount = values.GetLength(1);
            int elemSize = objData.DataType.getSizeInByte();

            objData.align();
            switch (objData.RecordLayout.FncValues.IndexMode)
            {
                case INDEX_MODE.COLUMN_DIR:
                    for (int z = 0; z < values.GetLength(4); z++)
                        for (int z2 = 0; z2 < values.GetLength(3); z2++)
                            for (int z3 = 0; z3 < values.GetLength(2); z3++)
                                for (int x = 0; x < xCount; x++)
                                    for (int y = 0; y < yCount; y++)
                                    {
                                        if (write)
                                        {
                                            double raw = objData.CompuMethod.toRaw(objData.DataType, values[x, y, z3, z2, z]);
                                            if (double.IsNaN(raw))
                                                throw new System.ApplicationException();
                                            writeRaw(objData, raw);
                                        }
                                        else
                                            values[x, y, z3, z2, z] = objData.CompuMethod.toPhysical(readRaw(objData));
                                        objData.Offset += elemSize;
                                    }
                    break;
                case INDEX_MODE.ROW_DIR:
                    for (int z = 0; z < values.GetLength(4); z++)
                        for (int z2 = 0; z2 < values.GetLength(3); z2++)
                            for (int z3 = 0; z3 < values.GetLength(2); z3++)
                                for (int y = 0; y < yCount; y++)
                                    for (int x = 0; x < xCount; x++)
                                    {
                                        if (write)
                                        {
                                            double raw = objData.CompuMethod.toRaw(objData.DataType, values[x, y, z3, z2, z]);
                                            if (double.IsNaN(raw))
                                                throw new System.ApplicationException();
                                            writeRaw(objData, raw);
                                        }
                                        else
                                            values[x, y, z3, z2, z] = objData.CompuMethod.toPhysical(readRaw(objData));
                                        objData.Offset += elemSize;
                                    }
                    break;
                default:
                    throw new System.NotSupportedException(objData.RecordLayout.FncValues.IndexMode.ToString());
            }
        }

        /// <summary>
        /// Axis-point records are only read as ValBlkValue; any other T throws before memory is
        /// touched.
        /// </summary>
        public static T getValue<T>(IDataFile dataFile, A2LAXIS_PTS axisPts, ValueObjectFormat format = ValueObjectFormat.Physical, IList<string> criterionValues = null) where T : ICharValue, new()
        {
            if (typeof(T) != typeof(ValBlkValue))
                throw new System.ArgumentException();

            // An address outside every segment gives a default result instead of an exception.
            var memSeg = dataFile.findMemSeg(axisPts.getAddress(criterionValues));
            if (memSeg == null)
                return default;
            return readAxisPtsValue<T>(memSeg, axisPts, format, criterionValues);
        }

        /// <summary>
        /// Checks that T matches the characteristic's type, then reads it. A missing segment
        /// returns default, and an unsupported type throws NotSupportedException.
        /// </summary>
        public static T getValue<T>(IDataFile dataFile, A2LCHARACTERISTIC characteristic, ValueObjectFormat format = ValueObjectFormat.Physical, IList<string> criterionValues = null) where T : ICharValue, new()
        {
            var memSeg = dataFile.findMemSeg(characteristic.getAddress(criterionValues));
            if (memSeg == null)
                return default;

            switch (characteristic.CharType)
            {
                case CHAR_TYPE.VALUE:
                    if (typeof(T) != typeof(SingleValue))
                        throw new System.ArgumentException();
                    break;
                case CHAR_TYPE.ASCII:
                    if (typeof(T) != typeof(ASCIIValue))
                        throw new System.ArgumentException();
                    break;
                case CHAR_TYPE.VAL_BLK:
                    if (typeof(T) != typeof(ValBlkValue))
                        throw new System.ArgumentException();
                    break;
                case CHAR_TYPE.CURVE:
                    if (typeof(T) != typeof(CurveValue))
                        throw new System.ArgumentException();
                    break;
                case CHAR_TYPE.MAP:
                    if (typeof(T) != typeof(MapValue))
                        throw new System.ArgumentException();
                    break;
                case CHAR_TYPE.CUBOID:
                    if (typeof(T) != typeof(CuboidValue))
                        throw new System.ArgumentException();
                    break;
                case CHAR_TYPE.CUBE_4:
                    if (typeof(T) != typeof(Cube4Value))
                        throw new System.ArgumentException();
                    break;
                case CHAR_TYPE.CUBE_5:
                    if (typeof(T) != typeof(Cube5Value))
                        throw new System.ArgumentException();
                    break;
                default:
                    throw new System.NotSupportedException(characteristic.CharType.ToString());
            }

            return readCharacteristicValue<T>(memSeg, characteristic, format, criterionValues);
        }

        /// <summary>
        /// Only a ValBlkValue whose Value is a double array can be written to an axis-point record.
        /// It returns false when no segment holds the address.
        /// </summary>
        internal static bool setAxisPtsValue(IDataFile dataFile, A2LAXIS_PTS axisPts, ICharValue value, IList<string> criterionValues)
        {
            if (value is not ValBlkValue)
                throw new System.ArgumentException();

            var memSeg = dataFile.findMemSeg(axisPts.getAddress(criterionValues));
            if (memSeg == null)
                return false;

            // The number of points written follows the array length, capped by MaxAxisPoints in
            // writeAxisPts.
            double[] values = (double[])value.Value;
            writeAxisPts(memSeg, axisPts, values, value.ValueFormat, criterionValues);
            return true;
        }

        /// <summary>
        /// readOnlyMask reads the whole element, ignoring Bitmask; it is used for counts and axis
        /// points, which are never masked.
        /// </summary>
        private static double readRaw(ValueAccess objData, bool readOnlyMask = false)
            => objData.MemSeg.Data.getSingleRawValue(objData.Offset, objData.DataType, objData.ByteOrder, readOnlyMask ? ulong.MaxValue : objData.Bitmask);

        /// <summary>
        /// Stores a raw number at the cursor. For unsigned types with a partial mask, the bits
        /// outside the mask are kept from memory and only the masked bits take the new value.
        /// </summary>
        private static void writeRaw(ValueAccess objData, double value)
        {
            var mask = objData.Bitmask;
            switch (objData.DataType)
            {
                case DATA_TYPE.UBYTE:
                case DATA_TYPE.UWORD:
                case DATA_TYPE.ULONG:
                case DATA_TYPE.A_UINT64:
                    if (mask != ulong.MaxValue)
                    {
                        // Example: mask 0xF0, ShiftCount 4, memory 0xABC and value 5 give (0xABC &
                        // ~0xF0) | ((5 << 4) & 0xF0) = 0xA0C | 0x50 = 0xA5C.
                        value = ((ulong)readRaw(objData, true) & ~mask) | (((ulong)value << objData.ShiftCount) & mask);
                        // The merged word already holds the old bits, so the buffer is built with
                        // the full mask.
                        mask = ulong.MaxValue;
                    }
                    break;
            }

            byte[] data = value.getSingleRawValueBuffer(objData.DataType, objData.ByteOrder, mask, 1);
            objData.MemSeg.setDataBytes(objData.Offset, data);
        }

        /// <summary>
        /// Writes a value into the characteristic's memory and, for axis-bearing types, its stored
        /// axis points, counts and referenced axis-point records. It returns false when the
        /// characteristic's segment is missing, and otherwise reports whether every referenced axis
        /// record could be written.
        /// </summary>
        internal static bool setCharacteristicValue<T>(IDataFile dataFile, A2LCHARACTERISTIC characteristic, T value, IList<string> criterionValues) where T : ICharValue
        {
            uint addr = characteristic.getAddress(criterionValues);
            var memSeg = dataFile.findMemSeg(addr);
            if (memSeg == null)
                return false;

            var objData = new ValueAccess
            {
                MemSeg = memSeg,
                Offset = (int)((long)addr - memSeg.Address),
                ByteOrder = characteristic.ByteOrder,
                Bitmask = characteristic.Bitmask,
                CompuMethod = (value.ValueFormat == ValueObjectFormat.Physical) ? characteristic.RefCompuMethod : A2LCOMPU_METHOD.mDefaultCompuMethod,
                RecordLayout = characteristic.RefRecordLayout,
                DataType = characteristic.RefRecordLayout.FncValues.DataType,
                ShiftCount = (characteristic.Bitmask != ulong.MaxValue) ? characteristic.Bitmask.getShiftCount() : 0
            };

            switch (characteristic.CharType)
            {
                case CHAR_TYPE.VALUE:
                    if (value is not SingleValue)
                        throw new System.ArgumentException();
                    // A single value is converted to raw and stored through writeRaw, which
                    // applies Bitmask and ShiftCount.
                    var valueNum = objData.CompuMethod.toRaw(objData.DataType, (double)value.Value);
                    writeRaw(objData, valueNum); // Write value
                    break;
                case CHAR_TYPE.ASCII:
                    if (value is not ASCIIValue)
                        throw new System.ArgumentException();
                    string valueStr = (string)value.Value;
                    var encoding = characteristic.Encoding switch
                    {
                        EncodingType.UTF8 => System.Text.Encoding.UTF8,
                        EncodingType.UTF16 => System.Text.Encoding.Unicode,
                        EncodingType.UTF32 => System.Text.Encoding.UTF32,
                        _ => System.Text.Encoding.ASCII,
                    };

                    int length = characteristic.getNumberOfElements();
                    // The text is padded with spaces to the element count before encoding. The
                    // bytes are then cut to that count, so with UTF-16 and 8 elements only the
                    // first 4 characters fit.
                    var dataList = new List<byte>(encoding.GetBytes(valueStr.PadRight(length)));
                    if (dataList.Count > length)
                        dataList.RemoveRange(length, dataList.Count - length);
                    // This call passes the absolute address addr, where writeRaw passes a
                    // segment-relative offset.
                    memSeg.setDataBytes(dataList.ToArray(), addr);
                    break;
                case CHAR_TYPE.VAL_BLK:
                    if (value is not ValBlkValue)
                        throw new System.ArgumentException();
                    var count = (double[])value.Value;
                    // Writes exactly getNumberOfElements entries from the array, so the array
                    // needs at least that many.
                    writeValues(characteristic.getNumberOfElements(), objData, count);
                    break;
            }

            var isAllDataChanged = true;
            var changedLayoutRef = new HashSet<A2LRECORD_LAYOUT_REF>() { characteristic };
            // Relies on CURVE and the higher-dimensional types coming after the scalar types in
            // CHAR_TYPE.
            if (characteristic.CharType >= CHAR_TYPE.CURVE)
            {
                var axisDesc = characteristic.getNodeList<A2LAXIS_DESCR>();
                var compuList = new List<A2LCOMPU_METHOD>();
                foreach (var prop in axisDesc)
                    compuList.Add((value.ValueFormat == ValueObjectFormat.Physical) ? prop.RefCompuMethod : A2LCOMPU_METHOD.mDefaultCompuMethod);

                foreach (var layoutItem in objData.RecordLayout.LayoutEntries)
                {
                    int idx = layoutItem.AxisIdx;
                    objData.DataType = layoutItem.DataType;
                    var axisValues = value.AxisValue;

                    if (layoutItem is A2LRECORD_LAYOUT.FncValuesLayoutDesc)
                    {
                        // Axis branches change conversion, byte order and mask on the shared
                        // cursor, so the function-value settings are restored here before each
                        // use.
                        objData.CompuMethod = (value.ValueFormat == ValueObjectFormat.Physical) ? characteristic.RefCompuMethod : A2LCOMPU_METHOD.mDefaultCompuMethod;
                        objData.ByteOrder = characteristic.ByteOrder;
                        objData.Bitmask = characteristic.Bitmask;
                        switch (axisDesc.Count)
                        {
                            case 1:
                                var values1 = (double[])(object)value.Value;
                                accessCurve(true, objData, compuList, axisValues, values1);
                                objData.skipUnused(values1, axisDesc);
                                break;
                            case 2:
                                var values2 = (double[,])(object)value.Value;
                                accessMap(true, objData, compuList, axisValues, values2);
                                objData.skipUnused(values2, axisDesc);
                                break;
                            case 3:
                                var values3 = (double[,,])(object)value.Value;
                                accessCuboid(true, objData, values3);
                                objData.skipUnused(values3, axisDesc);
                                break;
                            case 4:
                                var values4 = (double[,,,])(object)value.Value;
                                accessCube4(true, objData, values4);
                                objData.skipUnused(values4, axisDesc);
                                break;
                            case 5:
                                var values5 = (double[,,,,])(object)value.Value;
                                accessCube5(true, objData, values5);
                                objData.skipUnused(values5, axisDesc);
                                break;
                        }
                    }
                    else if (layoutItem is A2LRECORD_LAYOUT.AxisPtsLayoutDesc axisPts)
                    {
                        // Only the layout's own points entry for this axis is written, and only
                        // with DIRECT addressing. Any other points entry resets Offset from the
                        // record start using calculateSize for the next position, so later entries
                        // stay in step.
                        if (axisPts == objData.RecordLayout.AxisPts[idx])
                        {
                            if (axisPts.AdressType != ADDR_TYPE.DIRECT)
                                continue;

                            var axisValue = axisValues[idx];
                            var rawAxis = axisDesc[idx];

                            int max = System.Math.Min(rawAxis.MaxAxisPoints, axisValue.Length);
                            objData.CompuMethod = compuList[idx];
                            objData.ByteOrder = rawAxis.ByteOrder;
                            // Axis points are never masked, even when the characteristic has a
                            // Bitmask.
                            objData.Bitmask = ulong.MaxValue;
                            writeValuesOrdered(max, objData, axisPts.IndexOrder, rawAxis.Deposit, axisValue);
                            objData.skipUnused(axisValue, new[] { rawAxis });
                        }
                        else
                            objData.Offset = (int)((long)addr - memSeg.Address) + A2LRECORD_LAYOUT_REF.calculateSize(layoutItem.Position + 1, objData.RecordLayout, axisDesc, 0);
                    }
                    else if (layoutItem is A2LRECORD_LAYOUT.NoAxisPtsLayoutDesc na)
                    {
                        if (idx >= 0 && na == objData.RecordLayout.NoAxisPts[idx])
                        {
                            var rawAxis = axisDesc[idx];
                            // The stored count is the shorter of MaxAxisPoints and the supplied
                            // axis length. Example: 12 points with a maximum of 10 store 10.
                            var count = new double[] { System.Math.Min(axisDesc[idx].MaxAxisPoints, axisValues[idx].Length) };
                            objData.CompuMethod = A2LCOMPU_METHOD.mDefaultCompuMethod;
                            objData.ByteOrder = rawAxis.ByteOrder;
                            objData.Bitmask = ulong.MaxValue;
                            writeValues(1, objData, count);
                        }
                        else
                            objData.Offset = (int)((long)addr - memSeg.Address) + A2LRECORD_LAYOUT_REF.calculateSize(layoutItem.Position + 1, objData.RecordLayout, axisDesc, 0);
                    }
                }
                if (axisDesc != null)
                {
                    var axisValues = value.AxisValue;
                    for (int i = 0; i < axisDesc.Count; i++)
                    {
                        if (axisValues[i] != null)
                        {
                            A2LAXIS_PTS axisPts = null;
                            MemorySegment axisMemSeg;
                            switch (axisDesc[i].AxisType)
                            {
                                case AXIS_TYPE.COM_AXIS:
                                case AXIS_TYPE.RES_AXIS:
                                    axisPts = axisDesc[i].RefAxisPtsRef;
                                    // A shared or rescale axis whose record or segment cannot be
                                    // found is skipped, and the method will return false. The
                                    // other axes are still written.
                                    if (axisPts == null || (axisMemSeg = dataFile.findMemSeg(axisPts.getAddress(criterionValues))) == null)
                                    {
                                        isAllDataChanged = false;
                                        continue;
                                    }
                                    // memSeg now points to the axis segment; the DataFile check
                                    // after the loop uses the last segment assigned.
                                    memSeg = axisMemSeg;
                                    writeAxisPts(memSeg, axisPts, axisValues[i], value.ValueFormat, criterionValues);
                                    break;
                                default:
                                    continue;
                            }
                            // Each axis-point record written is added to the set that is reported
                            // as changed, next to the characteristic itself.
                            changedLayoutRef.Add(axisPts);
                        }
                    }
                }
            }

            // Mark target memory block as modified
            if (memSeg.DataFile != null)
                foreach (var layoutRef in changedLayoutRef)
                    ((DataFile)dataFile).recordChanged(layoutRef);

            // true unless some referenced axis-point record could not be written.
            return isAllDataChanged;
        }

        /// <summary>
        /// Builds a value object of the class matching the record. Anything that is not an
        /// A2LCHARACTERISTIC is cast to A2LAXIS_PTS and read as a value block.
        /// </summary>
        public static ICharValue createValue(IDataFile dataFile, A2LRECORD_LAYOUT_REF recordLayoutRef, ValueObjectFormat format = ValueObjectFormat.Physical, IList<string> criterionValues = null)
        {
            if (recordLayoutRef is not A2LCHARACTERISTIC characteristic)
                return getValue<ValBlkValue>(dataFile, (A2LAXIS_PTS)recordLayoutRef, format, criterionValues);

            switch (characteristic.CharType)
            {
                case CHAR_TYPE.VALUE:
                    return getValue<SingleValue>(dataFile, characteristic, format, criterionValues);
                case CHAR_TYPE.ASCII:
                    return getValue<ASCIIValue>(dataFile, characteristic, format, criterionValues);
                case CHAR_TYPE.VAL_BLK:
                    return getValue<ValBlkValue>(dataFile, characteristic, format, criterionValues);
                case CHAR_TYPE.CURVE:
                    return getValue<CurveValue>(dataFile, characteristic, format, criterionValues);
                case CHAR_TYPE.MAP:
                    return getValue<MapValue>(dataFile, characteristic, format, criterionValues);
                case CHAR_TYPE.CUBOID:
                    return getValue<CuboidValue>(dataFile, characteristic, format, criterionValues);
                case CHAR_TYPE.CUBE_4:
                    return getValue<Cube4Value>(dataFile, characteristic, format, criterionValues);
                case CHAR_TYPE.CUBE_5:
                    return getValue<Cube5Value>(dataFile, characteristic, format, criterionValues);
            }

            throw new System.NotSupportedException(characteristic.CharType.ToString());
        }

        /// <summary>
        /// Dispatches on the type of the value's Characteristic; anything that is not an
        /// A2LAXIS_PTS is cast to A2LCHARACTERISTIC.
        /// </summary>
        public static bool setValue(IDataFile dataFile, ICharValue value, IList<string> criterionValues = null)
        {
            if (value.Characteristic is A2LAXIS_PTS axisPts)
                return setAxisPtsValue(dataFile, axisPts, value, criterionValues);

            return setCharacteristicValue(dataFile, (A2LCHARACTERISTIC)value.Characteristic, value, criterionValues);
        }

        /// <summary>
        /// With the percent flag the result is that percentage of the original. Example: original
        /// 200 and value 10 give 20; without the flag the result is 10.
        /// </summary>
        public static double modifySetFunc(double originalValue, double value, bool treatValueAsPercent)
            => (treatValueAsPercent ? originalValue * (value / 100) : value);
        /// <summary>
        /// Example: original 200 and value 10 give 220 as a percentage and 210 as a plain number.
        /// </summary>
        public static double modifyAddFunc(double originalValue, double value, bool treatValueAsPercent)
            => (treatValueAsPercent ? originalValue + (originalValue * (value / 100)) : originalValue + value);
        /// <summary>
        /// Example: original 200 and value 10 give 180 as a percentage and 190 as a plain number.
        /// </summary>
        public static double modifySubFunc(double originalValue, double value, bool treatValueAsPercent)
            => (treatValueAsPercent ? originalValue - (originalValue * (value / 100)) : originalValue - value);
        /// <summary>
        /// Example: original 200 and value 50 give 100 as a percentage and 10000 as a plain factor.
        /// </summary>
        public static double modifyMulFunc(double originalValue, double value, bool treatValueAsPercent)
            => (treatValueAsPercent ? originalValue * (value / 100) : originalValue * value);
        /// <summary>
        /// Example: original 200 and value 50 give 400 as a percentage and 4 as a plain divisor; a
        /// zero value divides by zero.
        /// </summary>
        public static double modifyDivFunc(double originalValue, double value, bool treatValueAsPercent)
            => (treatValueAsPercent ? originalValue / (value / 100) : originalValue / value);
        /// <summary>
        /// Mirrors the value within the record's limits. Example: limits 0 and 100 with original 30
        /// give diff 70 and a result of 0 + 70 = 70.
        /// </summary>
        public static double modifyInvFunc(double originalValue, A2LRECORD_LAYOUT_REF layoutRef)
        {
            var diff = layoutRef.UpperLimit - originalValue;
            return (diff) >= 0 ? layoutRef.LowerLimit + diff : layoutRef.UpperLimit - (originalValue - layoutRef.LowerLimit);
        }
    }
}
