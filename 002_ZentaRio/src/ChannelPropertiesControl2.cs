/*
 * Wraps a PropertyControl in a user control that edits one channel's display settings: visibility
 * of the channel and its axis, Y-axis minimum and maximum, a format text, a segment number, a line
 * thickness and a line type. SetTexts builds all the rows in one group, keyed by the ITEM numbers,
 * and hooks the grid's SomethingHasHappened event. When the grid reports an edit,
 * OnSomethingHappened copies the value into a private backing field and raises the matching public
 * event, so handlers read the new value back through the properties. In the other direction, each
 * property setter and Clear method writes the backing field and pushes the same value into its row
 * with ChangeItem.
 */
using System.ComponentModel;
using System.Windows.Forms;
using ElneTix;
using ValnoTix;
using static ValnoTix.Types;
using System;
using System.Collections.Generic;
using System.Drawing;

namespace ZentaRio
{
    public class ChannelPropertiesControl2 : UserControl
    {
        /// <summary>
        /// Row keys inside the single group: the same numbers are the dictionary keys in SetTexts
        /// and the item indices passed to ChangeItem, so changing a value here must keep both uses
        /// in step.
        /// </summary>
        private enum ITEM
        {
            CHANNELISVISIBLE = 0,
            AXISISVISIBLE = 1,
            MINIMUMYAXIS = 2,
            MAXIMUMYAXIS = 3,
            FORMAT = 4,
            SEGMENT = 5,
            LINETHICKNESS = 6,
            LINETYPE = 7
        }

        /// <summary>
        /// Only one group is built, and it holds every row.
        /// </summary>
        private enum GROUP
        {
            ALL = 0
        }

        /// <summary>
        /// The three option lists start empty and are only filled by SetTexts, so the combo rows
        /// have no choices until it runs.
        /// </summary>
        public ChannelPropertiesControl2()
        {
            InitializeComponent();
            this.SegmentValues_ = new List<string>();
            this.ThicknessValues_ = new List<string>();
            this.LineTypes_ = new List<string>();
        }

        /// <summary>
        /// Each public event is raised from OnSomethingHappened after the grid reports an edit; the
        /// handler reads the new value through the matching property of the sender.
        /// </summary>
        public event EventHandler Public_ChannelVisibilityValue_CheckedChanged;

        public event EventHandler Public_AxisVisibilityValue_CheckedChanged;

        public event EventHandler Public_MinimumValue_ValueChanged;

        public event EventHandler Public_MaximumValue_ValueChanged;

        public event EventHandler Public_FormatValue_TextChanged;

        public event EventHandler Public_SegmentValue_SelectedIndexChanged;

        public event EventHandler Public_LineThicknessValue_SelectedIndexChanged;

        public event EventHandler Public_LineTypeValue_SelectedIndexChanged;

        /// <summary>
        /// Fills the option lists, builds the header and the eight property rows, and subscribes to
        /// the grid. A second call appends every option again and subscribes OnSomethingHappened a
        /// second time, so each edit would then be handled twice.
        /// </summary>
        public void SetTexts()
        {
            this.SegmentValues_.Add("1");
            this.SegmentValues_.Add("2");
            this.SegmentValues_.Add("3");
            this.SegmentValues_.Add("4");
            this.SegmentValues_.Add("5");
            // Each option list ends with an empty entry, which is the same text the Clear methods
            // and the out-of-range setters store.
            this.SegmentValues_.Add("");
            this.ThicknessValues_.Add("1");
            this.ThicknessValues_.Add("2");
            this.ThicknessValues_.Add("3");
            this.ThicknessValues_.Add("4");
            this.ThicknessValues_.Add("5");
            this.ThicknessValues_.Add("");
            // The position of each line type in this list is the index that LineTypeIndex reads
            // and writes, so reordering these lines changes what stored indices mean.
            this.LineTypes_.Add(LanguageAndUIStaticClass.Tr("LineType_Line"));
            this.LineTypes_.Add(LanguageAndUIStaticClass.Tr("LineType_Line_Stairs_OV"));
            this.LineTypes_.Add(LanguageAndUIStaticClass.Tr("LineType_Line_Stairs_VO"));
            this.LineTypes_.Add(LanguageAndUIStaticClass.Tr("LineType_Line_Stairs_Midpoint"));
            this.LineTypes_.Add(LanguageAndUIStaticClass.Tr("LineType_Area"));
            this.LineTypes_.Add(LanguageAndUIStaticClass.Tr("LineType_Area_Stairs_OV"));
            this.LineTypes_.Add(LanguageAndUIStaticClass.Tr("LineType_Area_Stairs_VO"));
            this.LineTypes_.Add(LanguageAndUIStaticClass.Tr("LineType_Area_Stairs_Midpoint"));
            this.LineTypes_.Add("");
            // The grid is initialised before any groups are added to it.
            this.pcPropertyControl1.Init("", 1F, LanguageAndUIStaticClass.contextMenuTableAsDictionary);
            var groups = new Dictionary<int, ValnoTix.Types.propertyGroup>();
            var items = new Dictionary<int, ValnoTix.Types.propertyItem>();
            // The header row uses key 100, outside the ITEM range 0 to 7, so it cannot collide
            // with a property row.
            items.Add(100, new propertyItem("Header", LanguageAndUIStaticClass.Tr("Property"), PROPERTYCONTROL_ITEMTYPE.LABEL, null, LanguageAndUIStaticClass.Tr("Value"), null, true, true, Color.Black, Color.Gold, -1, double.NaN, double.NaN, "", false, false));
            // Checkbox rows start Unchecked; the text and combo rows below start with a null
            // value.
            items.Add((int)ITEM.CHANNELISVISIBLE, new propertyItem("ChannelIsVisible", LanguageAndUIStaticClass.Tr("Column_Visible"), PROPERTYCONTROL_ITEMTYPE.TRUEFALSECHECKBOX, null, CheckState.Unchecked, null, true, true, Color.Empty, Color.Empty, -1, double.NaN, double.NaN, "", false, false));
            items.Add((int)ITEM.AXISISVISIBLE, new propertyItem("AxisIsVisible", LanguageAndUIStaticClass.Tr("AxisIsVisible"), PROPERTYCONTROL_ITEMTYPE.TRUEFALSECHECKBOX, null, CheckState.Unchecked, null, true, true, Color.Empty, Color.Empty, -1, double.NaN, double.NaN, "", false, false));
            items.Add((int)ITEM.MINIMUMYAXIS, new propertyItem("Minimum_YAxis", LanguageAndUIStaticClass.Tr("Minimum_YAxis"), PROPERTYCONTROL_ITEMTYPE.TEXT, null, null, null, true, true, Color.Empty, Color.Empty, -1, double.NaN, double.NaN, "", false, false));
            items.Add((int)ITEM.MAXIMUMYAXIS, new propertyItem("Maximum_YAxis", LanguageAndUIStaticClass.Tr("Maximum_YAxis"), PROPERTYCONTROL_ITEMTYPE.TEXT, null, null, null, true, true, Color.Empty, Color.Empty, -1, double.NaN, double.NaN, "", false, false));
            items.Add((int)ITEM.FORMAT, new propertyItem("FormatValue", LanguageAndUIStaticClass.Tr("Format"), PROPERTYCONTROL_ITEMTYPE.TEXT, null, null, null, true, true, Color.Empty, Color.Empty, -1, double.NaN, double.NaN, "", false, false));
            // Combo rows receive the list objects themselves, already filled above.
            items.Add((int)ITEM.SEGMENT, new propertyItem("Segment", LanguageAndUIStaticClass.Tr("Segment"), PROPERTYCONTROL_ITEMTYPE.COMBOBOX_WITH_STRING_ITEMS, null, null, SegmentValues_, true, true, Color.Empty, Color.Empty, -1, double.NaN, double.NaN, "", false, false));
            items.Add((int)ITEM.LINETHICKNESS, new propertyItem("Thickness", LanguageAndUIStaticClass.Tr("Thickness"), PROPERTYCONTROL_ITEMTYPE.COMBOBOX_WITH_STRING_ITEMS, null, null, ThicknessValues_, true, true, Color.Empty, Color.Empty, -1, double.NaN, double.NaN, "", false, false));
            items.Add((int)ITEM.LINETYPE, new propertyItem("LineType", LanguageAndUIStaticClass.Tr("LineType"), PROPERTYCONTROL_ITEMTYPE.COMBOBOX_WITH_STRING_ITEMS, null, null, LineTypes_, true, true, Color.Empty, Color.Empty, -1, double.NaN, double.NaN, "", false, false));
            groups.Add((int)GROUP.ALL, new ValnoTix.Types.propertyGroup("", items, true, true));
            this.pcPropertyControl1.AddGroups(groups);
            pcPropertyControl1.SomethingHasHappened += new EventHandler(OnSomethingHappened);
        }

        /// <summary>
        /// Turns a grid edit into one of the eight public events. Rows with an empty name or that
        /// are disabled are ignored. A row is matched first by its item type and then by its name,
        /// so a name changed in SetTexts must also be changed here.
        /// </summary>
        private void OnSomethingHappened(object sender, EventArgs e)
        {
            string property;
            string typeName;

            // The cast throws InvalidCastException if the event is ever raised by something other
            // than a PropertyControl.
            var propertyControl = (PropertyControl)sender;
            propertyControl.GetLatestEventAttributes(out int _, out propertyGroup _, out int _, out propertyItem item, out property, out string _, out object value);
            if (item.Name == "" || !item.Enabled) return;
            switch (item.PropertyItemType)
            {
                case PROPERTYCONTROL_ITEMTYPE.TRUEFALSECHECKBOX:
                    typeName = item.Name;
                    if (typeName == "ChannelIsVisible")
                    {
                        // An Indeterminate state is coerced to Unchecked and written back to the
                        // row, so listeners only ever see Checked or Unchecked from an edit.
                        if ((CheckState)value == CheckState.Indeterminate)
                        {
                            value = CheckState.Unchecked;
                            pcPropertyControl1.ChangeItem((int)ITEM.CHANNELISVISIBLE, null, value, null, null, null, null, null, double.NaN, double.NaN, null);
                        }
                        // The backing field is updated only when a handler is subscribed; with
                        // none, the property keeps its previous value even though the row shows
                        // the edit.
                        if (Public_ChannelVisibilityValue_CheckedChanged != null)
                        {
                            this.ChannelVisibility_ = (CheckState)value;
                            this.Public_ChannelVisibilityValue_CheckedChanged(this, EventArgs.Empty);
                        }
                    }
                    else if (typeName == "AxisIsVisible")
                    {
                        if ((CheckState)value == CheckState.Indeterminate)
                        {
                            value = CheckState.Unchecked;
                            pcPropertyControl1.ChangeItem((int)ITEM.AXISISVISIBLE, null, value, null, null, null, null, null, double.NaN, double.NaN, null);
                        }
                        if (Public_AxisVisibilityValue_CheckedChanged != null)
                        {
                            this.AxisVisibility_ = (CheckState)value;
                            this.Public_AxisVisibilityValue_CheckedChanged(this, EventArgs.Empty);
                        }
                    }
                    break;
                    
                case PROPERTYCONTROL_ITEMTYPE.TEXT:
                    typeName = item.Name;
                    if (typeName == "Minimum_YAxis")
                    {
                        if (Public_MinimumValue_ValueChanged != null)
                        {
                            // A null value passes this cast and is stored as null, which
                            // MinimumIsCleared does not count as cleared.
                            this.MinimumText_ = (string)value;
                            this.Public_MinimumValue_ValueChanged(this, EventArgs.Empty);                            
                        }
                    }
                    else if (typeName == "Maximum_YAxis")
                    {
                        if (Public_MaximumValue_ValueChanged != null)
                        {
                            this.MaximumText_ = (string)value;
                            this.Public_MaximumValue_ValueChanged(this, EventArgs.Empty);
                        }
                    }
                    else if (typeName == "FormatValue")
                    {
                        if (Public_FormatValue_TextChanged != null)
                        {
                            this.FormatText_ = (string)value;
                            this.Public_FormatValue_TextChanged(this, EventArgs.Empty);
                        }
                    }
                    break;

                case PROPERTYCONTROL_ITEMTYPE.COMBOBOX_WITH_STRING_ITEMS:
                    typeName = item.Name;
                    if (typeName == "Segment")
                    {
                        if (Public_SegmentValue_SelectedIndexChanged != null)
                        {
                            // The selected combo text is stored as is; SegmentValue parses it when
                            // read.
                            this.SegmentText_ = (string)value;
                            this.Public_SegmentValue_SelectedIndexChanged(this, EventArgs.Empty);
                        }
                    }
                    else if (typeName == "Thickness")
                    {
                        if (Public_LineThicknessValue_SelectedIndexChanged != null)
                        {
                            this.LineThicknessValueText_ = (string)value;
                            this.Public_LineThicknessValue_SelectedIndexChanged(this, EventArgs.Empty);
                        }
                    }
                    else if (typeName == "LineType")
                    {
                        if (Public_LineTypeValue_SelectedIndexChanged != null)
                        {
                            this.LineTypeText_ = (string)value;
                            this.Public_LineTypeValue_SelectedIndexChanged(this, EventArgs.Empty);
                        }
                    }
                    break;
            }
        }

        /// <summary>
        /// Setting stores the state and mirrors it into the checkbox row; this setter raises no
        /// public event itself.
        /// </summary>
        public CheckState ChannelVisibility
        {
            get
            {
                return this.ChannelVisibility_;
            }
            set
            {
                this.ChannelVisibility_ = value;
                this.pcPropertyControl1.ChangeItem((int)ITEM.CHANNELISVISIBLE, null, this.ChannelVisibility_, null, null, null, null, null, double.NaN, double.NaN, null);
            }
        }

        public CheckState AxisVisibility
        {
            get
            {
                return this.AxisVisibility_;
            }
            set
            {
                this.AxisVisibility_ = value;
                this.pcPropertyControl1.ChangeItem((int)ITEM.AXISISVISIBLE, null, this.AxisVisibility_, null, null, null, null, null, double.NaN, double.NaN, null);
            }
        }

        public string MinimumString
        {
            get
            {
                return this.MinimumText_;
            }
            set
            {
                this.MinimumText_ = value;
                this.pcPropertyControl1.ChangeItem((int)ITEM.MINIMUMYAXIS, null, this.MinimumText_, null, null, null, null, null, double.NaN, double.NaN, null);
            }
        }

        /// <summary>
        /// Empty text is the cleared marker that MinimumIsCleared tests for.
        /// </summary>
        public void MinimumClear()
        {
            this.MinimumText_ = "";
            this.pcPropertyControl1.ChangeItem((int)ITEM.MINIMUMYAXIS, null, this.MinimumText_, null, null, null, null, null, double.NaN, double.NaN, null);
        }

        /// <summary>
        /// Before any value is set the field is null, so this returns false until MinimumString or
        /// MinimumClear has run.
        /// </summary>
        public bool MinimumIsCleared()
        {
            return this.MinimumText_ == "";
        }

        public string MaximumString
        {
            get
            {
                return this.MaximumText_;
            }
            set
            {
                this.MaximumText_ = value;
                this.pcPropertyControl1.ChangeItem((int)ITEM.MAXIMUMYAXIS, null, this.MaximumText_, null, null, null, null, null, double.NaN, double.NaN, null);
            }
        }

        public void MaximumClear() 
        {
            this.MaximumText_ = "";
            this.pcPropertyControl1.ChangeItem((int)ITEM.MAXIMUMYAXIS, null, this.MaximumText_, null, null, null, null, null, double.NaN, double.NaN, null);
        }

        /// <summary>
        /// Same rule as MinimumIsCleared: a null field reads as not cleared.
        /// </summary>
        public bool MaximumIsCleared()
        {
            return this.MaximumText_ == "";
        }

        /// <summary>
        /// Free text stored and shown unchanged; nothing here checks that it is a valid format.
        /// </summary>
        public string Format
        {
            get
            {
                return this.FormatText_;
            }
            set
            {
                this.FormatText_ = value;
                this.pcPropertyControl1.ChangeItem((int)ITEM.FORMAT, null, this.FormatText_, null, null, null, null, null, double.NaN, double.NaN, null);
            }
        }

        public void DisplayFormat(string minmaxformat)
        {
        }

        public void FormatClear()
        {
            this.FormatText_ = "";
            this.pcPropertyControl1.ChangeItem((int)ITEM.FORMAT, null, this.FormatText_, null, null, null, null, null, double.NaN, double.NaN, null);
        }

        /// <summary>
        /// Exposes the thickness as a number: empty text reads as -1, otherwise the text is parsed,
        /// e.g. "3" gives 3. Setting 1 to 5 stores its text, e.g. 4 becomes "4"; any other value,
        /// e.g. 0 or 7, stores empty text, so reading then yields -1. Before the first set the
        /// field is null, which Convert.ToInt32 reads as 0.
        /// </summary>
        public int LineThicknessValue
        {
            get
            {
                if (this.LineThicknessValueText_ == "")
                {
                    return -1;
                }

                return System.Convert.ToInt32(this.LineThicknessValueText_);
            }
            set
            {
                if (value >= 1 && value <= 5)
                {
                    this.LineThicknessValueText_ = value.ToString();
                    this.pcPropertyControl1.ChangeItem((int)ITEM.LINETHICKNESS, null, this.LineThicknessValueText_, null, null, null, null, null, double.NaN, double.NaN, null);
                }
                else
                {
                    this.LineThicknessValueText_ = "";
                    this.pcPropertyControl1.ChangeItem((int)ITEM.LINETHICKNESS, null, this.LineThicknessValueText_, null, null, null, null, null, double.NaN, double.NaN, null);
                }
            }
        }

        public void LineThicknessClear()
        {
            this.LineThicknessValueText_ = "";
            this.pcPropertyControl1.ChangeItem((int)ITEM.LINETHICKNESS, null, this.LineThicknessValueText_, null, null, null, null, null, double.NaN, double.NaN, null);
        }

        /// <summary>
        /// Maps between a position in LineTypes_ and the stored text by a linear search for an
        /// exact match; text not in the list gives -1. Setting 2 stores LineTypes_[2]. A negative
        /// value stores empty text, and since the list ends with an empty entry, the getter then
        /// returns that entry's position, 8, rather than -1. An index at or past the list's count
        /// throws ArgumentOutOfRangeException, as does any set before SetTexts fills the list.
        /// </summary>
        public int LineTypeIndex
        {
            get
            {
                for (int i = 0; i < this.LineTypes_.Count; i++)
                {
                    if (this.LineTypes_[i] == this.LineTypeText_)
                    {
                        return i;
                    }
                }
                return -1;
            }
            set
            {
                if (value >= 0)
                {
                    this.LineTypeText_ = this.LineTypes_[value];
                    this.pcPropertyControl1.ChangeItem((int)ITEM.LINETYPE, null, this.LineTypeText_, null, null, null, null, null, double.NaN, double.NaN, null);
                }
                else
                {
                    this.LineTypeText_ = "";
                    this.pcPropertyControl1.ChangeItem((int)ITEM.LINETYPE, null, this.LineTypeText_, null, null, null, null, null, double.NaN, double.NaN, null);
                }
            }
        }

        /// <summary>
        /// Read-only; the text changes through LineTypeIndex, LineTypeClear or an edit in the grid.
        /// </summary>
        public string LineTypeText { get {  return this.LineTypeText_; } }

        public void LineTypeClear()
        {
            this.LineTypeText_ = "";
            this.pcPropertyControl1.ChangeItem((int)ITEM.LINETYPE, null, this.LineTypeText_, null, null, null, null, null, double.NaN, double.NaN, null);
        }

        /// <summary>
        /// Any value of 1 or more is stored as its text, e.g. 8 becomes "8" even though the combo
        /// only lists 1 to 5; 0 or below stores empty text, which reads back as -1. Text that is
        /// not a number makes the getter throw FormatException.
        /// </summary>
        public int SegmentValue
        {
            get
            {
                string i = this.SegmentText_;
                if (i == "")
                {
                    return -1;
                }

                return System.Convert.ToInt32(i);
            }
            set
            {
                if (value >= 1)
                {
                    this.SegmentText_ = value.ToString();
                    this.pcPropertyControl1.ChangeItem((int)ITEM.SEGMENT, null, this.SegmentText_, null, null, null, null, null, double.NaN, double.NaN, null);
                }
                else
                {
                    this.SegmentText_ = "";
                    this.pcPropertyControl1.ChangeItem((int)ITEM.SEGMENT, null, this.SegmentText_, null, null, null, null, null, double.NaN, double.NaN, null);
                }
            }
        }

        public void SegmentClear()
        {
            this.SegmentText_ = "";
            this.pcPropertyControl1.ChangeItem((int)ITEM.SEGMENT, null, this.SegmentText_, null, null, null, null, null, double.NaN, double.NaN, null);
        }

        /// <summary>
        /// Forwards to the inner grid; being internal, only this assembly can call it.
        /// </summary>
        internal void SetOverallVisibility(bool isVisible)
        {
            this.pcPropertyControl1.SetOverallVisibility(isVisible);
        }

        /// <summary>
        /// Returns the inner grid's overall height as the grid itself computes it.
        /// </summary>
        public int BarOverallHeight()
        {
            return this.pcPropertyControl1.OverallHeight();
        }

        /// <summary>
        /// Disposes the designer container when managed state is being released; base disposal then
        /// releases the child controls, including the grid.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && this.components != null)
            {
                this.components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Creates the inner grid and docks it to fill the control. Layout is suspended while
        /// properties are set and resumed without forcing an immediate layout pass.
        /// AutoScaleMode.None keeps the 286 by 219 size from being rescaled for font or DPI.
        /// </summary>
        private void InitializeComponent()
        {
            this.pcPropertyControl1 = new PropertyControl();
            this.SuspendLayout();    
            // 
            // pcPropertyControl1
            // 
            this.pcPropertyControl1.Dock = DockStyle.Fill;
            this.pcPropertyControl1.Location = new Point(0, 0);
            this.pcPropertyControl1.Name = "CHP";
            this.pcPropertyControl1.Size = new Size(286, 219);
            this.pcPropertyControl1.TabIndex = 0;
            // 
            // ChannelPropertiesControl2
            // 
            this.AutoScaleMode = AutoScaleMode.None;
            this.Controls.Add(this.pcPropertyControl1);
            this.Name = "ChannelPropertiesControl2";
            this.Size = new Size(286, 219);
            this.ResumeLayout(false);
        }


        /// <summary>
        /// The backing fields hold the last value from either a setter or a subscribed edit; the
        /// properties read these fields, not the grid.
        /// </summary>
        private CheckState ChannelVisibility_;

        private CheckState AxisVisibility_;

        private string MinimumText_;

        private string MaximumText_;

        private string FormatText_;

        /// <summary>
        /// Segment and thickness are kept as text so that the empty cleared marker can share the
        /// field with the numbers.
        /// </summary>
        private string SegmentText_;

        private string LineThicknessValueText_;

        private string LineTypeText_;

        /// <summary>
        /// The option lists are shared with the combo rows, which were given these same objects in
        /// SetTexts.
        /// </summary>
        private List<string> SegmentValues_;

        private List<string> ThicknessValues_;

        private List<string> LineTypes_;

        private IContainer components;

        /// <summary>
        /// The grid that hosts every row; created in InitializeComponent and filled in SetTexts.
        /// </summary>
        private PropertyControl pcPropertyControl1;
    }
}
