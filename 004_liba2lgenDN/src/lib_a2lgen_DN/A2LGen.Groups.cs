/*
 * Writes the body of group blocks in the A2L text, covering vendor IF_DATA, member references and
 * sub-group lists, and makes sure every dotted group path has its parent groups. Groups are
 * identified by dot-separated Ids, and membership is read from each item's group-Id list. Each
 * measurement of a group is placed in exactly one list: REF_MEASUREMENT gets the others, and
 * REF_CHARACTERISTIC gets ASCII measurements and bitfields whose BitCount is not 1, 2, 4 or 8.
 * Most writers append to the shared output builder, but WriteSubGroups writes into the builder
 * passed to it.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;


namespace lib_a2lgen_DN
{


    public partial class A2LGen
    {

        /// <summary>
        /// Layout codes matched against Measurement.Datatype to choose which reference list a
        /// measurement goes into.
        /// </summary>
        private const uint RecordLayout2BitBitfield = 512;
        private const uint RecordLayout3BitBitfield = 768;
        private const uint RecordLayoutAscii = 1024;
        private const uint RecordLayoutBitfield = 1280;

        /// <summary>
        /// Emits nothing unless EctVersion is 1. The fixed lines for version, GROUP and Id come
        /// first, then the description, visibility and notes helpers add their lines inside the
        /// same IF_DATA block.
        /// </summary>
        private void WriteIfData(Group group, string indent)
        {
            if (EctVersion == 1)
            {
                output.Append(indent).Append("\t").Append("/begin IF_DATA TELLARO").Append(StaticClass.NewLine);
                output.Append(indent).Append("\t").Append("\t").Append(EctVersion.ToString()).Append(StaticClass.NewLine);
                output.Append(indent).Append("\t").Append("\t").Append("GROUP").Append(StaticClass.NewLine);
                output.Append(indent).Append("\t").Append("\t").Append(group.Id).Append(StaticClass.NewLine);
                WriteEctDescription(group.Label0, group.Label1, group.Id, indent);
                WriteGroupVisibility(group.IsVisible, indent);
                WriteEctNotes(group.Notes, group.Id, indent);
                output.Append(indent).Append("\t").Append("/end IF_DATA").Append(StaticClass.NewLine);
            }
        }

        /// <summary>
        /// Writes one flag line, with 1 for a visible group and 0 otherwise, at two tabs deeper
        /// than indent.
        /// </summary>
        private void WriteGroupVisibility(bool visible, string indent)
        {
            string v;
            if (visible == true) v = "1"; else v = "0";
            output.Append(indent).Append("\t").Append("\t").Append("ECT_GROUP_VISIBILITY ").Append(v).Append(StaticClass.NewLine);
        }

        /// <summary>
        /// Makes two passes over the measurements. The first only finds whether the group has at
        /// least one eligible measurement, so an empty REF_MEASUREMENT block is never written. The
        /// second pass writes the names, using the same eligibility rules.
        /// </summary>
        private void WriteRefMeasurements(string indent, Group group)
        {
            // Eligible means either a bitfield layout with BitCount 1, 2, 4 or 8, or any Datatype
            // that is neither ASCII nor a bitfield.
            bool allowedMeasurementsExist = false;
            foreach (var kvp in measurements.Channels)
            {
                Measurement mRec = kvp.Value;
                if (mRec.ContainedInGroups.Contains(group.Id))
                {

                    switch (mRec.Datatype)
                    {
                        case RecordLayout2BitBitfield:
                        case RecordLayout3BitBitfield:
                        case RecordLayoutBitfield:
                            uint bitfieldSize = mRec.BitCount;
                            switch (bitfieldSize)
                            {
                                case 1:
                                case 2:
                                case 4:
                                case 8:
                                    allowedMeasurementsExist = true;
                                    break;
                                default:
                                    // Inside the switch, continue moves the foreach on to the next
                                    // measurement, so a 3-bit field adds nothing to the check.
                                    continue;
                            }
                            break;
                        case RecordLayoutAscii:
                            continue;
                        default:
                            allowedMeasurementsExist = true;
                            break;
                    }
                    // Stops at the first eligible measurement, because the flag is never reset to
                    // false.
                    if (allowedMeasurementsExist) break;
                }
            }


            if (allowedMeasurementsExist)
            {

                output.Append(indent).Append("\t").Append("/begin REF_MEASUREMENT").Append(StaticClass.NewLine);

                // Example: a group holding an ASCII measurement, a 3-bit bitfield and one plain
                // measurement lists only the plain one here, while the other two go to
                // REF_CHARACTERISTIC.
                foreach (var kvp in measurements.Channels)
                {
                    Measurement mRec = kvp.Value;
                    if (mRec.ContainedInGroups.Contains(group.Id))
                    {

                        switch (mRec.Datatype)
                        {
                            case RecordLayoutAscii:
                                continue;
                            case RecordLayout2BitBitfield:
                            case RecordLayout3BitBitfield:
                            case RecordLayoutBitfield:
                                uint bitfieldSize = mRec.BitCount;
                                switch (bitfieldSize)
                                {
                                    case 1:
                                    case 2:
                                    case 4:
                                    case 8:
                                        output.Append(indent).Append("\t").Append("\t").Append(mRec.MeasInformalname).Append(StaticClass.NewLine);
                                        break;
                                    default:
                                        continue;
                                }
                                break;
                            default:
                                output.Append(indent).Append("\t").Append("\t").Append(mRec.MeasInformalname).Append(StaticClass.NewLine);
                                break;
                        }
                    }
                }




                output.Append(indent).Append("\t").Append("/end REF_MEASUREMENT").Append(StaticClass.NewLine);
            }
        }
        /// <summary>
        /// Always writes the begin and end lines, even when the group has no members. Names are
        /// written in this order: characteristics by FactoryName, curves by Name, maps by
        /// FactoryName, shared axes by Name, and then the measurements that REF_MEASUREMENT leaves
        /// out.
        /// </summary>
        private void WriteRefCharacteristics(string indent, Group group)
        {
            output.Append(indent).Append("\t").Append("/begin REF_CHARACTERISTIC").Append(StaticClass.NewLine);

            foreach (KeyValuePair<string, Characteristic2> kvp in characteristics.CalibrationValues)
            {
                Characteristic2 mRec = kvp.Value;
                if (mRec.GroupIds.Contains(group.Id))
                {

                    output.Append(indent).Append("\t").Append("\t").Append(mRec.FactoryName).Append(StaticClass.NewLine);
                }
            }
            foreach (KeyValuePair<string, Axis> kvp in CalibrationCurves.Curves)
            {
                Axis mRec = kvp.Value;
                if (mRec.ContainedInGroups.Contains(group.Id))
                {

                    output.Append(indent).Append("\t").Append("\t").Append(mRec.Name).Append(StaticClass.NewLine);
                }
            }
            foreach (KeyValuePair<string, Characteristic> kvp in CalibrationMaps.Entries)
            {
                Characteristic mRec = kvp.Value;
                if (mRec.GroupIds.Contains(group.Id))
                {

                    output.Append(indent).Append("\t").Append("\t").Append(mRec.FactoryName).Append(StaticClass.NewLine);
                }
            }
            foreach (KeyValuePair<string, AxisInfo> kvp in CalibrationSharedAxes.Entries)
            {
                AxisInfo mRec = kvp.Value;
                if (mRec.ContainedInGroups.Contains(group.Id))
                {

                    output.Append(indent).Append("\t").Append("\t").Append(mRec.Name).Append(StaticClass.NewLine);
                }
            }


            // Takes the complement of WriteRefMeasurements. ASCII measurements and bitfields with
            // any BitCount other than 1, 2, 4 or 8 are listed here. Datatypes outside the four
            // layout codes fall through the switch and are not written.
            foreach (KeyValuePair<string, Measurement> kvp in measurements.Channels)
            {
                Measurement mRec = kvp.Value;
                if (mRec.ContainedInGroups.Contains(group.Id))
                {

                    switch (mRec.Datatype)
                    {
                        case RecordLayoutAscii:
                            output.Append(indent).Append("\t").Append("\t").Append(mRec.MeasInformalname).Append(StaticClass.NewLine);
                            break;
                        case RecordLayout2BitBitfield:
                        case RecordLayout3BitBitfield:
                        case RecordLayoutBitfield:
                            uint bitfieldSize = mRec.BitCount;
                            switch (bitfieldSize)
                            {
                                case 1:
                                case 2:
                                case 4:
                                case 8:
                                    break;
                                default:
                                    output.Append(indent).Append("\t").Append("\t").Append(mRec.MeasInformalname).Append(StaticClass.NewLine);
                                    break;
                            }
                            break;
                    }
                }
            }


            output.Append(indent).Append("\t").Append("/end REF_CHARACTERISTIC").Append(StaticClass.NewLine);
        }



        /// <summary>
        /// Adds a group for each missing prefix of a dotted Id. For example, "Engine.Idle.Speed"
        /// checks "Engine", "Engine.Idle" and "Engine.Idle.Speed". A new group takes the full
        /// prefix as its Id, key and all three labels, and it is visible.
        /// </summary>
        private void EnsureGroupHierarchy()
        {
            bool repeat = false;
            do
            {
                // Iterates over a copy, because adding to CalibrationGroups.Groups while
                // enumerating it would throw. After any addition the pass ends and a fresh copy is
                // taken. The loop stops only after a full pass adds nothing.
                var groupsWithPath = CalibrationGroups.Groups.Select(item => item).ToDictionary(item => item.Key, item => item.Value);

                foreach (KeyValuePair<string, Group> kvp in groupsWithPath)
                {
                    // Reset for each group, so the break below fires only if this group's prefixes
                    // caused an addition.
                    repeat = false;
                    Group group = kvp.Value;
                    if (group.Id.Contains("."))
                    {
                        string[] groups = group.Id.Split('.');
                        string groupToAdd = "";
                        for (int i = 0; i < groups.Length; i++)
                        {
                            groupToAdd += groups[i];

                            bool exists = false;
                            // Existence is tested on the Id values in the copy, not on the
                            // dictionary keys.
                            foreach (KeyValuePair<string, Group> kvp2 in groupsWithPath)
                            {
                                if (kvp2.Value.Id == groupToAdd)
                                {
                                    exists = true;
                                    break;
                                }
                            }
                            if (!exists)
                            {
                                var grp = new Group();
                                grp.Id = groupToAdd;
                                grp.SelectedLabel = groupToAdd;
                                grp.Label0 = groupToAdd;
                                grp.Label1 = groupToAdd;
                                grp.IsVisible = true;
                                CalibrationGroups.Groups.Add(groupToAdd, grp);
                                repeat = true;
                            }
                            // The dot is appended only after checking, so each prefix is compared
                            // without a trailing dot.
                            groupToAdd += ".";

                        }
                    }
                    if (repeat == true) break;
                }

            } while (repeat);
        }




        /// <summary>
        /// Returns true only for a direct child, meaning an Id that starts with path plus a dot and
        /// has exactly one more dot than path. For example, with path "A.B", "A.B.C" counts, while
        /// "A.B.C.D" and "A.BX" do not.
        /// </summary>
        private bool HasChildGroups(string path)
        {
            bool subgroupExists = false;
            int numberOfCharsInName = path.Count(f => f == '.');
            foreach (KeyValuePair<string, Group> kvp in CalibrationGroups.Groups)
            {
                Group subgroup = kvp.Value;
                int numberOfLevelPoints = subgroup.Id.Count(f => f == '.');
                if (subgroup.Id.Length > path.Length && subgroup.Id.StartsWith(path + ".") && numberOfLevelPoints == numberOfCharsInName + 1)
                {
                    subgroupExists = true;
                    break;
                }
            }
            return subgroupExists;
        }

        /// <summary>
        /// Writes into buf, not the shared output, and increments currentLevel only on its local
        /// copy. Each direct child, chosen by the same test as HasChildGroups, is written by its
        /// last segment only, so "A.B.C" appears as "C". The block is written even when no child
        /// matches.
        /// </summary>
        private  void WriteSubGroups(string path, StringBuilder buf, string indent, int currentLevel)
        {
            currentLevel++;

            int levelPoints = path.Count(f => f == '.');



            // Example: when called with currentLevel 0 this is one tab, so child names get indent
            // plus two tabs.
            string indentNew = new string('\t', currentLevel);

            buf.Append(indent).Append(indentNew).Append("/begin SUB_GROUP ").Append(StaticClass.NewLine);

            foreach (KeyValuePair<string, Group> kvp in CalibrationGroups.Groups)
            {
                Group subgroup = kvp.Value;
                int numberOfLevelPoints  = subgroup.Id.Count(f => f == '.');

                if (subgroup.Id.Length > path.Length && subgroup.Id.StartsWith(path +  ".") && numberOfLevelPoints == levelPoints + 1)
                {
                    List<string> subsubgroups = subgroup.Id.Split('.').ToList();
                    string subSubgroup = subsubgroups[subsubgroups.Count - 1];

                    buf.Append(indent).Append(indentNew).Append(indentNew).Append(subSubgroup).Append(StaticClass.NewLine);
                }
            }

            buf.Append(indent).Append(indentNew).Append("/end SUB_GROUP ").Append(StaticClass.NewLine);
        }

    }
}
