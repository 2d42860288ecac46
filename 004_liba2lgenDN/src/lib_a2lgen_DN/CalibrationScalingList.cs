/*
 * Reads the "CalibrationScalings" table into a dictionary of A2LGen.ScalingEntry keyed by each
 * row's ID, copying the O1, G1, O2 and G2 columns into the offset and gain fields.
 */
using System.Data;
using System.Collections.Generic;
using System.Text;

namespace lib_a2lgen_DN
{
    public class CalibrationScalingList
    {
        internal readonly Dictionary<string, A2LGen.ScalingEntry> Scalings = new Dictionary<string, A2LGen.ScalingEntry>();
        /// <summary>
        /// Dictionary.Add throws if two rows share an ID, or if the ID column is absent and Name
        /// stays null. The direct casts throw on a DBNull cell or on a cell that is not a double.
        /// </summary>
        internal CalibrationScalingList(DataSet ds, StringBuilder errorsb, out bool result)
        {
            result = true;
            foreach (DataRow row in ds.Tables["CalibrationScalings"].Rows)
            {
                A2LGen.ScalingEntry scaling = new A2LGen.ScalingEntry();

                foreach (DataColumn column in ds.Tables["CalibrationScalings"].Columns)
                {
                    if (column.ColumnName == "ID") scaling.Name = (string)row[column];
                    else
                    if (column.ColumnName == "O1") scaling.Offset1 = (double)row[column];
                    else
                    if (column.ColumnName == "G1") scaling.Gain1 = (double)row[column];
                    else
                    if (column.ColumnName == "O2") scaling.Offset2 = (double)row[column];
                    else
                    if (column.ColumnName == "G2") scaling.Gain2 = (double)row[column];
                }
                Scalings.Add(scaling.Name, scaling);
            }
        }
    }
}
