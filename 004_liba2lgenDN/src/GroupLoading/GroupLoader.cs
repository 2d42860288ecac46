/*
 * Loads the Groups table of a DataSet into a dictionary keyed by group ID. Each row becomes an
 * A2LGen.Group holding labels for both languages, cleaned for quoting, and the label for the
 * chosen language is copied into SelectedLabel. The first row for an ID in table order is kept.
 * The groups are then added to Groups in ordinal ID order.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Text.RegularExpressions;
using System.Text;
using lib_a2lgen_DN;

namespace GroupLoading
{
    internal class GroupLoader
    {
        internal Dictionary<string, A2LGen.Group> Groups;

        internal GroupLoader(DataSet dataSet,int language,StringBuilder log,out bool isValid)
        {
            Groups = new Dictionary<string, A2LGen.Group>();
            isValid = true;
            Dictionary<string, A2LGen.Group> groupsById = new Dictionary<string, A2LGen.Group>();
            string[] ids;
            int index;
            foreach (DataRow row in dataSet.Tables["Groups"].Rows)
            {
                // Labels default to empty and visibility to false when their columns are missing;
                // Notes and Id stay null.
                A2LGen.Group group = new A2LGen.Group
                {
                    Label0 = "",
                    Label1 = "",
                    IsVisible = false
                };
                foreach (DataColumn column in dataSet.Tables["Groups"].Columns)
                {
                    if (column.ColumnName == "ID")
                    {
                        group.Id = (string)row[column];
                    }
                    else if (column.ColumnName == "Visible")
                    {
                        group.IsVisible = (bool)row[column];
                    }
                    else if (column.ColumnName == "VarNameL0")
                    {
                        // Line breaks become spaces and quotes are escaped, so the label fits on
                        // one quoted line.
                        group.Label0 = (string)row[column];
                        group.Label0 = StringExtensions.RemoveNewLine(group.Label0);
                        group.Label0 = StringExtensions.ReplaceDoubleQuoteWithEscapeSequence(group.Label0);
                    }
                    else if (column.ColumnName == "VarNameL1")
                    {
                        group.Label1 = (string)row[column];
                        group.Label1 = StringExtensions.RemoveNewLine(group.Label1);
                        group.Label1 = StringExtensions.ReplaceDoubleQuoteWithEscapeSequence(group.Label1);
                    }
                    else if (column.ColumnName == "Notes")
                    {
                        group.Notes = (string)row[column];
                        group.Notes = StringExtensions.ReplaceDoubleQuoteWithEscapeSequence(group.Notes);
                    }
                }
                // Only languages 0 and 1 set SelectedLabel; any other value leaves it null.
                if (language == 0)
                {
                    group.SelectedLabel = group.Label0;
                }
                else if (language == 1)
                {
                    group.SelectedLabel = group.Label1;
                }
                // Rows are read in table order, not sorted, so the first row with an ID wins. A
                // table without an ID column leaves Id null, and the dictionary lookup rejects a
                // null key with an exception.
                if (!groupsById.ContainsKey(group.Id))
                {
                    groupsById.Add(group.Id, group);
                }
            }
            ids = new string[groupsById.Count];
            index = 0;
            foreach (KeyValuePair<string, A2LGen.Group> pair in groupsById)
            {
                ids[index++] = pair.Key;
            }
            // The ordinal sort fixes the order in which groups enter Groups, e.g. "B" comes before
            // "a" because uppercase letters have lower code points.
            Array.Sort(ids, StringComparer.Ordinal);
            index = 0;
            while (index < ids.Length)
            {
                A2LGen.Group found;
                if (groupsById.TryGetValue(ids[index], out found))
                {
                    Groups.Add(ids[index], found);
                }
                index++;
            }
        }
    }
}
