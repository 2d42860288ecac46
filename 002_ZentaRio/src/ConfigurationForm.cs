using System.Windows.Forms;
using DevComponents.DotNetBar.Controls;
using LandaVik;

namespace ZentaRio
{
    /// <summary>
    /// The column dialog of the channel grid: one check box per column the grid shows by setting;
    /// OK stores each as the "Column_Visibility_" + column name setting that
    /// ELVENOChart.ApplyColumnVisibility reads.
    /// </summary>
    public class ConfigurationForm : Form
    {
        private readonly ECTGPSettings settings;
        private readonly CheckedListBox columnList = new CheckedListBox { Dock = DockStyle.Fill, CheckOnClick = true };

        public ConfigurationForm(DataGridViewX grid, ECTGPSettings settings)
        {
            this.settings = settings;
            Text = ElneTix.LanguageAndUIStaticClass.Tr("Columns");
            StartPosition = FormStartPosition.CenterParent;
            Size = new System.Drawing.Size(300, 420);
            foreach (DataGridViewColumn column in grid.Columns)
            {
                // Columns the chart shows or hides by itself (side, managed, second value, key) have no setting.
                if (column.Name == "SideC" || column.Name == "ManagedC" || column.Name == "Value2C" || column.Name == "GUIDC")
                    continue;
                string value = settings.GetGeneralSetting("Column_Visibility_" + column.Name, column.Visible.ToString()).settingValue;
                columnList.Items.Add(new ColumnItem(column), value == bool.TrueString);
            }
            Button ok = new Button { Text = "OK", DialogResult = DialogResult.OK, Dock = DockStyle.Bottom };
            ok.Click += (s, e) =>
            {
                for (int i = 0; i < columnList.Items.Count; i++)
                {
                    string name = ((ColumnItem)columnList.Items[i]).Column.Name;
                    this.settings.SetGeneralSetting("Column_Visibility_" + name, new AppLevelECTSetting(columnList.GetItemChecked(i).ToString()));
                }
            };
            Controls.Add(columnList);
            Controls.Add(ok);
            AcceptButton = ok;
        }

        private sealed class ColumnItem
        {
            public readonly DataGridViewColumn Column;
            public ColumnItem(DataGridViewColumn column) { Column = column; }
            public override string ToString() { return Column.HeaderText == "" ? Column.Name : Column.HeaderText; }
        }
    }
}
