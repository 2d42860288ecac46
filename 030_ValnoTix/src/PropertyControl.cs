//| ---
//| description: WinForms control to show property lists and handle events.
//| ---
namespace ValnoTix {

    using System;
    using System.Collections.Generic;
    using System.Drawing;
    using System.Windows.Forms;
    using System.Windows.Forms.Layout;
    using Interfaces;
    using static ValnoTix.Types;

    //' Property Control that has vertical Caption on First Column, and Editing Control on Second Column, and has scrollbars.
    public class PropertyControl:UserControl {
        //' Private Datamembers.
        private Dictionary<string, string> TranslatedString;
        private int innerMenuMouseOverRowIndex = -1;
        private int innerMenuMouseOverColumnIndex = -1;
        private ContextMenu cmMenuIntrarow;
        private bool Initialized = false;
        private Dictionary<int, propertyGroup> Groups;
        private readonly Color pcControlDisabledBackColor = SystemColors.Control;
        private readonly Color pcControlDisabledForeColor = SystemColors.GrayText;
        private readonly Color pcControlEnabledForeColor = SystemColors.WindowText;
        private readonly Color pcControlEnabledBackColor = SystemColors.Window;
        public Color enabledControlErrorBackColor = Color.Red;
        public Color disabledControlErrorBackColor = SystemColors.Control;
        private float fontScale;
        public event EventHandler? SomethingHasHappened;
        private int latestEvent_groupEnumIndex;
        private propertyGroup? latestEvent_group;
        private int latestEvent_itemEnumIndex;
        private propertyItem? latestEvent_item;
        private string? latestEvent_subcontrolname;
        private string? latestEvent_eventname;
        private object? latestEvent_newvalue;
        private System.Windows.Forms.Timer timer;
        private System.ComponentModel.IContainer components;
        private DataGridView DataGridView;
        private TableLayoutPanel MainLayout;
        private Label TitleLabel;
        private ContextMenuStrip ctxCMenu;
        private ToolStripMenuItem toolStripMenuItemCUT;
        private ToolStripMenuItem toolStripMenuItemCOPY;
        private ToolStripMenuItem toolStripMenuItemPASTE;
        private DataGridViewTextBoxColumn LabelColumn;
        private DataGridViewTextBoxColumn ValuesColumn;
        //' Public variables.
        public float FontScale {
            get {
                return this.fontScale;
            }
        }

        public Color EnabledControlForeColor {
            get {
                return this.pcControlEnabledForeColor;
            }
        }

        public Color EnabledControlBackColor {
            get {
                return this.pcControlEnabledBackColor;
            }
        }

        public Color DisabledControlBackColor {
            get {
                return this.pcControlDisabledBackColor;
            }
        }

        public Color DisabledControlForeColor {
            get {
                return this.pcControlDisabledForeColor;
            }
        }

        //' Public Initialize method.
        public PropertyControl() {
            // The field initializers already hold these values; the enabled fore and back colours
            // are replaced a few lines later, once InitializeComponent has built the grid and its
            // default cell style.
            this.innerMenuMouseOverRowIndex = -1;
            this.innerMenuMouseOverColumnIndex = -1;
            this.pcControlDisabledBackColor = SystemColors.Control;
            this.pcControlDisabledForeColor = SystemColors.GrayText;
            this.pcControlEnabledForeColor = SystemColors.WindowText;
            this.pcControlEnabledBackColor = SystemColors.Window;
            this.enabledControlErrorBackColor = Color.Red;
            this.disabledControlErrorBackColor = SystemColors.Control;
            // InitializeComponent must run first, because every later step in the constructor uses
            // the grid, the title label and the menu items it creates.
            this.InitializeComponent();
            //'
            ExtensionMethods.DoubleBuffered(this.DataGridView, true);
            // Enabled rows with no explicit colour use the grid's own default cell style. With the
            // designer settings that is ControlText on Window, so those cells look like plain grid
            // cells.
            this.pcControlEnabledForeColor = this.DataGridView.DefaultCellStyle.ForeColor;
            this.pcControlEnabledBackColor = this.DataGridView.DefaultCellStyle.BackColor;
            // Starts with an empty row list, so the first group title added by AddGroups gets row
            // index 0. Groups and items find their rows by these stored indices.
            this.DataGridView.Rows.Clear();
            // Every 250 ms the timer calls SetControlsLocation through Timer_ZorderRefresh, which
            // moves custom controls back over their cells. It runs from construction until Dispose
            // stops it, whether or not groups have been added.
            this.timer = new System.Windows.Forms.Timer();
            this.timer.Interval = 250;
            this.timer.Tick += this.timer_Tick;
            this.timer.Enabled = true;
            // Starts as an empty dictionary so the menu texts below can be looked up before Init
            // supplies real translations. SetIntrarowContextMenu looks the texts up again each
            // time a menu is prepared.
            this.TranslatedString = new Dictionary<string, string>();
            this.ctxCMenu.Opening += this.ctxCMenu_Opening;
            this.toolStripMenuItemCUT.Text = Menu.TranslatedString("CUTCellContents", this.TranslatedString);
            // All three grid-menu items start hidden. SetIntrarowContextMenu decides per row which
            // of them to show before the menu appears.
            this.toolStripMenuItemCUT.Visible = false;
            this.toolStripMenuItemCUT.Click += this.mnuCUT_Click;
            this.toolStripMenuItemCOPY.Text = Menu.TranslatedString("COPYCellContents", this.TranslatedString);
            this.toolStripMenuItemCOPY.Visible = false;
            this.toolStripMenuItemCOPY.Click += this.mnuCOPY_Click;
            this.toolStripMenuItemPASTE.Text = Menu.TranslatedString("PASTECellContents", this.TranslatedString);
            this.toolStripMenuItemPASTE.Visible = false;
            this.toolStripMenuItemPASTE.Click += this.mnuPASTE_Click;
            // The ContextMenuStrip serves cells that are not being edited. Editing controls get
            // the classic cmMenuIntrarow instead, assigned in
            // AssignContextMenuToCurrentEditableControl.
            this.DataGridView.ContextMenuStrip = this.ctxCMenu;
            //'
            this.cmMenuIntrarow = new ContextMenu();
            MenuItem cutMenuItem = new MenuItem(Menu.TranslatedString("CUTCellContents", this.TranslatedString));
            cutMenuItem.Name = "miCUT";
            cutMenuItem.Click += this.mnuCUT_Click;
            // The order of adding matters: SetIntrarowContextMenu addresses these items by
            // position, with 0 for cut, 1 for copy and 2 for paste.
            this.cmMenuIntrarow.MenuItems.Add(cutMenuItem);
            MenuItem copyMenuItem = new MenuItem(Menu.TranslatedString("COPYCellContents", this.TranslatedString));
            copyMenuItem.Name = "miCOPY";
            copyMenuItem.Click += this.mnuCOPY_Click;
            this.cmMenuIntrarow.MenuItems.Add(copyMenuItem);
            MenuItem pasteMenuItem = new MenuItem(Menu.TranslatedString("PASTECellContents", this.TranslatedString));
            pasteMenuItem.Name = "miPASTE";
            pasteMenuItem.Click += this.mnuPASTE_Click;
            this.cmMenuIntrarow.MenuItems.Add(pasteMenuItem);
            //'
        }

        //' Public Setup method.
        public void Init(string title,
                                 float _fontscale,
                                 Dictionary<string, string> IN_translatedstring) {
            // Init only clears Initialized and never sets it again; AddGroups sets it to true.
            // Call Init, then AddGroups, so no SomethingHasHappened event is raised before the
            // rows exist.
            this.Initialized = false;
            //'
            this.TranslatedString = IN_translatedstring;
            this.fontScale = _fontscale;
            //' Update text scalings.
            float floatfontsize = (float)(this.TitleLabel.Font.Size*this.fontScale);
            this.TitleLabel.Font = new Font(this.TitleLabel.Font.FontFamily, floatfontsize);
            // The absolute title row of the layout scales with the font. For example, the
            // designer's 46 px becomes 69 px at a scale of 1.5.
            this.MainLayout.RowStyles[0].Height = (this.MainLayout.RowStyles[0].Height*this.fontScale);
            floatfontsize = (float)(this.DataGridView.DefaultCellStyle.Font.Size*this.fontScale);
            this.DataGridView.DefaultCellStyle.Font = new Font(this.DataGridView.DefaultCellStyle.Font.FontFamily,
                        floatfontsize);
            // Row height is scaled by the font factor, reduced by 0.9 and truncated, with a floor
            // of 20 px. A template of 30 at scale 1.5 gives 40 (from 40.5), while 30 at scale 0.5
            // gives 13.5, which is raised to 20.
            int intNewHeight = (int)(this.DataGridView.RowTemplate.Height*this.fontScale*0.9);
            if((intNewHeight<20)) {
                intNewHeight = 20;
            }
            // The template only affects rows added after this point, so Init has to come before
            // AddGroups for the new height to reach the property rows.
            this.DataGridView.RowTemplate.Height = intNewHeight;
            //'
            this.TitleLabel.Text = title;
            // Only an exactly empty title collapses the title row to 0 px and hides the label. A
            // title of spaces still shows a blank title bar.
            if(title=="") {
                this.TitleLabel.Visible = false;
                this.MainLayout.RowStyles[0].Height = 0f;
            }
        }

        //' Public Setup method.
        public void AddGroups(Dictionary<int, propertyGroup> _groups) {
            // Initialized is false while rows are built, because building raises grid events. From
            // the moment it is set to true, user edits reach SomethingHasHappened.
            this.Initialized = false;
            _AddGroups(_groups);
            this.Initialized = true;
        }

        //'
        private void _AddGroups(Dictionary<int, propertyGroup> _groups) {
            // The caller's dictionary is kept by reference, and later changes to items are made on
            // those same objects. Rows are only appended, so calling AddGroups a second time adds
            // a new set of rows after the old ones.
            this.Groups = _groups;
            //'
            foreach(KeyValuePair<int, propertyGroup> tmpgroup in this.Groups) {
                // Each group's title row is added before its item rows. Items therefore sit in a
                // contiguous block that ends at the next title row or at the end of the grid.
                // ChangeGroup, CheckGroupVisibility and CallChangedEvent all walk forward from a
                // title on that assumption.
                tmpgroup.Value.PropertyControlAssignedIndex = this.AddSubTitleRow(tmpgroup.Value.Description);
                // New groups start expanded. Uivisible is the expanded or collapsed state that the
                // user toggles by clicking the title row.
                tmpgroup.Value.Uivisible = true;
                //'
                foreach(KeyValuePair<int, propertyItem> tmpitem in tmpgroup.Value.ItemDictionary) {
                    // Each item type gets its own kind of value cell, and the returned row index
                    // is stored on the item. Any item type without a case here gets no row.
                    switch(tmpitem.Value.PropertyItemType) {
                    case PROPERTYCONTROL_ITEMTYPE.LABEL:
                        tmpitem.Value.SetassignedControlIndex(this.AddLabelRow(tmpitem.Value.getDescription(),
                                ObjectUtilities.NotNullString(tmpitem.Value.getValue()),
                                tmpitem.Value.Enabled,
                                tmpitem.Value.Logicallyvisible,
                                tmpitem.Value.Foregroundcolor,
                                tmpitem.Value.Backgroundcolor,
                                tmpitem.Value.Tooltip));
                        break;
                    case PROPERTYCONTROL_ITEMTYPE.TEXT:
                        // TEXT and MULTILINETEXT go through the same AddTextRow call; only the
                        // multiLine flag differs.
                        tmpitem.Value.SetassignedControlIndex(this.AddTextRow(tmpitem.Value.getDescription(),
                                ObjectUtilities.NotNullString(tmpitem.Value.getValue()),
                                false,
                                tmpitem.Value.Enabled,
                                tmpitem.Value.Logicallyvisible,
                                tmpitem.Value.Foregroundcolor,
                                tmpitem.Value.Backgroundcolor,
                                tmpitem.Value.Tooltip));
                        break;
                    case PROPERTYCONTROL_ITEMTYPE.MULTILINETEXT:
                        tmpitem.Value.SetassignedControlIndex(this.AddTextRow(tmpitem.Value.getDescription(),
                                ObjectUtilities.NotNullString(tmpitem.Value.getValue()),
                                true,
                                tmpitem.Value.Enabled,
                                tmpitem.Value.Logicallyvisible,
                                tmpitem.Value.Foregroundcolor,
                                tmpitem.Value.Backgroundcolor,
                                tmpitem.Value.Tooltip));
                        break;
                    case PROPERTYCONTROL_ITEMTYPE.TRUEFALSECHECKBOX:
                        tmpitem.Value.SetassignedControlIndex(this.AddTrueFalseCheckBoxRow(tmpitem.Value.getDescription(),
                                ObjectUtilities.NotNullBoolean(tmpitem.Value.getValue()),
                                tmpitem.Value.Enabled,
                                tmpitem.Value.Logicallyvisible,
                                tmpitem.Value.Foregroundcolor,
                                tmpitem.Value.Backgroundcolor,
                                tmpitem.Value.Tooltip));
                        break;
                    case PROPERTYCONTROL_ITEMTYPE.THREESTATECHECKBOX:
                        tmpitem.Value.SetassignedControlIndex(this.AddThreeStateCheckBoxRow(tmpitem.Value.getDescription(),
                                ObjectUtilities.NotNullCheckState(tmpitem.Value.getValue()),
                                tmpitem.Value.Enabled,
                                tmpitem.Value.Logicallyvisible,
                                tmpitem.Value.Foregroundcolor,
                                tmpitem.Value.Backgroundcolor,
                                tmpitem.Value.Tooltip));
                        break;
                    case PROPERTYCONTROL_ITEMTYPE.COMBOBOX_WITH_STRING_ITEMS:
                        // The combo takes its choices from the item's data object and its selected
                        // text from the item's value.
                        tmpitem.Value.SetassignedControlIndex(this.AddComboBoxRowWithStrings(tmpitem.Value.getDescription(),
                                ObjectUtilities.NotNullStringList(tmpitem.Value.GetDataObject()),
                                ObjectUtilities.NotNullString(tmpitem.Value.getValue()),
                                tmpitem.Value.Enabled,
                                tmpitem.Value.Logicallyvisible,
                                tmpitem.Value.Foregroundcolor,
                                tmpitem.Value.Backgroundcolor,
                                tmpitem.Value.Tooltip,
                                tmpitem.Value.DoSortComboItems));
                        break;
                    case PROPERTYCONTROL_ITEMTYPE.CUSTOM:
                        // Custom rows pass a height and tooltip instead of colours. The hosted
                        // control handles its own look through
                        // SetContainedControlsLookBasedOnEnableAndErrorProperties.
                        tmpitem.Value.SetassignedControlIndex(this.AddCustomControlRow(tmpitem.Value.getDescription(),
                                tmpitem.Value.getCustomControl(),
                                tmpitem.Value.Enabled,
                                tmpitem.Value.Logicallyvisible,
                                tmpitem.Value.CustomHeight,
						tmpitem.Value.Tooltip));
						break;
                    case PROPERTYCONTROL_ITEMTYPE.COMMAND:
                        tmpitem.Value.SetassignedControlIndex(this.AddCommandRow(tmpitem.Value.getDescription(),
                                ObjectUtilities.NotNullString(tmpitem.Value.getValue()),
                                tmpitem.Value.Enabled,
                                tmpitem.Value.Logicallyvisible,
                                tmpitem.Value.Foregroundcolor,
                                tmpitem.Value.Backgroundcolor,
                                tmpitem.Value.Tooltip));
                        break;
                    }
                }
            }
        }

        /// <summary>
        /// Looks for the first group title row whose header text equals headertext and hides it
        /// rather than deleting it, so every stored row index stays valid.
        /// </summary>
        private void RemoveCurrentRow(string headertext) {
            foreach(DataGridViewRow tmpRow in this.DataGridView.Rows) {
                if(tmpRow.Tag!=null && (int)tmpRow.Tag==(int)PROPERTYCONTROL_ITEMTYPE.GROUPTITLE && (String)tmpRow.HeaderCell.Value==headertext) {
                    this.ChangeRowVisibility(tmpRow, false);
                    return;
                }
            }
        }

        /// <summary>
        /// A null text, visibility or enabled argument leaves that setting unchanged, and an
        /// unknown groupIndex is ignored. The group title row is found through the index stored on
        /// the group when it was added.
        /// </summary>
        public void ChangeGroup(int groupIndex, object? textObject, object? visibleObject, object? enabledObject=null) {
            if(!this.Groups.ContainsKey(groupIndex)) {
                return;
            }
            int rowindex = this.Groups[groupIndex].PropertyControlAssignedIndex;
            DataGridViewRow datagridviewrow = this.DataGridView.Rows[rowindex];
            //'
            if(textObject!=null && (Convert.ToString(datagridviewrow.HeaderCell.Value)!=Convert.ToString(textObject))) {
                datagridviewrow.HeaderCell.Value = Convert.ToString(textObject);
            }
            //'
            if(visibleObject!=null) {
                this.Groups[groupIndex].Logicallyisible = Convert.ToBoolean(visibleObject);
            }
            // Computed before the enabled flag is applied. It is false when the group is logically
            // hidden or collapsed, and in both cases all of its item rows are hidden below.
            bool show_groupcaption = (this.Groups[groupIndex].Logicallyisible && this.Groups[groupIndex].Uivisible);
            if(enabledObject!=null) {
                this.Groups[groupIndex].Enabled = Convert.ToBoolean(enabledObject);
            }
            //'
            bool groupstrueVisibility = false;
            // Walks the group's block of rows, stopping at the next title row or the end of the
            // grid. A row whose Tag cannot be cast to int throws, and the catch ends the walk.
            for(int i = (rowindex+1); (i<this.DataGridView.Rows.Count); i++) {
                try {
                    if((int)this.DataGridView.Rows[i].Tag!=(int)PROPERTYCONTROL_ITEMTYPE.GROUPTITLE) {
                        //' Reset visibility condition.
                        foreach(KeyValuePair<int, propertyItem> tmpitem in this.Groups[groupIndex].ItemDictionary) {
                            // Records whether at least one item in the group is logically visible.
                            // That decides whether the title row is worth showing.
                            if(tmpitem.Value.Getassignedrowindex()==i) {
                                if(tmpitem.Value.Logicallyvisible) {
                                    groupstrueVisibility = true;
                                }
                                break;
                            }
                        }
                        // When the group is hidden or collapsed, each item row is hidden directly.
                        // The items' own visibility flags are left alone, so expanding the group
                        // later restores them.
                        if(!show_groupcaption) {
                            try {
                                this.ChangeRowVisibility(this.DataGridView.Rows[i], false);
                            } catch(Exception ex) {
                                break;
                            }
                            continue;
                        }
                        //' Find item related item.
                        foreach(KeyValuePair<int, propertyItem> tmpitem in this.Groups[groupIndex].ItemDictionary) {
                            if(tmpitem.Value.Getassignedrowindex()==i) {
                                // Otherwise the item is rendered again with its current state
                                // through ChangeItem. That pushes the new group Enabled value into
                                // the row, since every Change*Row receives item.Enabled &&
                                // group.Enabled. Each ChangeItem call also sets Initialized to
                                // true as it returns.
                                this.ChangeItem(tmpitem.Key, tmpitem.Value.getCustomControl(), tmpitem.Value.getValue(), tmpitem.Value.GetDataObject(), null, null, null, null, Double.NaN, Double.NaN, null);
                                break;
                            }
                        }
                    } else {
                        break;
                    }
                } catch(Exception ex) {
                    break;
                }
            }
            // The title row shows only if the group is logically visible, at least one item is
            // logically visible and the header text is not "". A group whose items are all hidden
            // therefore loses its title as well.
            bool tmpShowGroup = this.Groups[groupIndex].Logicallyisible && groupstrueVisibility && ((string)datagridviewrow.HeaderCell.Value!="");
            // Runs after the ChangeItem calls, each of which ends in CheckGroupVisibility. This
            // rule therefore decides the title row's final visibility for the call.
            this.ChangeRowVisibility(datagridviewrow, tmpShowGroup);
            // Showing or hiding rows moves the rows below, so the custom controls hosted over
            // cells have to be placed again.
            this.SetControlsLocation();
        }

        /// <summary>
        /// groupIndex must be a key of Groups; unlike ChangeGroup there is no check, and the
        /// dictionary indexer throws for an unknown key.
        /// </summary>
        public void CheckGroupVisibility(int groupIndex) {
            int rowindex = this.Groups[groupIndex].PropertyControlAssignedIndex;
            DataGridViewRow datagridviewrow = this.DataGridView.Rows[rowindex];
            var groupShown = this.Groups[groupIndex].Logicallyisible && this.Groups[groupIndex].Uivisible;
            bool groupstrueVisibility = false;
            // Items are only scanned when the group is logically visible and expanded. A collapsed
            // group keeps groupstrueVisibility false.
            if(groupShown) {
                for(int i = (rowindex+1); (i<this.DataGridView.Rows.Count); i++) {
                    try {
                        if((int)this.DataGridView.Rows[i].Tag!=(int)PROPERTYCONTROL_ITEMTYPE.GROUPTITLE) {
                            //' Reset visibility condition.
                            foreach(KeyValuePair<int, propertyItem> tmpitem in this.Groups[groupIndex].ItemDictionary) {
                                //'
                                if(tmpitem.Value.Getassignedrowindex()==i) {
                                    // An item row that is not logically visible does not count
                                    // toward showing the title.
                                    if(!tmpitem.Value.Logicallyvisible) {
                                        break;
                                    }
                                    groupstrueVisibility = true;
                                    break;
                                }
                            }
                        } else {
                            break;
                        }
                    } catch(Exception ex) {
                        break;
                    }
                }
            }
            // The title shows when the group is logically visible and collapsed, or when some item
            // is visible; in both cases the header text must also not be "". A collapsed group
            // keeps its title so it can be expanded again. An expanded group whose items are all
            // hidden loses its title.
            var tmpShowGroup = ((this.Groups[groupIndex].Logicallyisible && !this.Groups[groupIndex].Uivisible) || groupstrueVisibility) && ((string)datagridviewrow.HeaderCell.Value!="");
            this.ChangeRowVisibility(datagridviewrow, tmpShowGroup);
            this.SetControlsLocation();
        }

        /// <summary>
        /// Items are matched by key across every group, and the first match in enumeration order
        /// wins. An item only counts as in error while it is enabled, and an unknown key gives
        /// false.
        /// </summary>
        public bool GetItemIsInError(int itemEnumIndex) {
            foreach(KeyValuePair<int, propertyGroup> tmpgroup in this.Groups) {
                foreach(KeyValuePair<int, propertyItem> tmpitem in tmpgroup.Value.ItemDictionary) {
                    if(tmpitem.Key==itemEnumIndex) {
                        return (tmpitem.Value.Enabled && tmpitem.Value.IsInError);
                    }
                }
            }
            return false;
        }

        /// <summary>
        /// Sets the flag on the first item with this key and then renders it again. Colours are
        /// chosen from IsInError inside each Change*Row, so the error back colour appears only on
        /// enabled rows. An unknown key does nothing.
        /// </summary>
        public void SetItemIsInError(int itemEnumIndex,
                              bool isInError) {
            bool found = false;
            foreach(KeyValuePair<int, propertyGroup> tmpgroup in this.Groups) {
                foreach(KeyValuePair<int, propertyItem> tmpitem in tmpgroup.Value.ItemDictionary) {
                    if(tmpitem.Key==itemEnumIndex) {
                        found = true;
                        //'
                        tmpitem.Value.IsInError = isInError;
                        // Every other argument is null or NaN, so only the current item state,
                        // including the new error flag, is applied again.
                        this.ChangeItem(itemEnumIndex, null, null, null, null, null, null, null, Double.NaN, Double.NaN, null);
                        //'
                        break;
                    }
                }
                if(found) {
                    break;
                }
            }
            return;
        }

        /// <summary>
        /// Returns the value held by the item, not the cell text. Within this class that value
        /// changes only through ChangeItem; a user edit only raises SomethingHasHappened. Returns
        /// null when no item has the key.
        /// </summary>
        public object? GetItemvalue(int itemEnumIndex) {
            foreach(KeyValuePair<int, propertyGroup> tmpgroup in this.Groups) {
                foreach(KeyValuePair<int, propertyItem> tmpitem in tmpgroup.Value.ItemDictionary) {
                    if(tmpitem.Key==itemEnumIndex) {
                        return tmpitem.Value.getValue();
                    }
                }
            }
            return null;
        }

        /// <summary>
        /// The two-character sequence \n in headerText becomes Environment.NewLine, so "Max\nvalue"
        /// shows as two lines in the row header. Only the first item with the key is changed.
        /// </summary>
        public void ChangeItemHeaderText(int itemEnumIndex,
                                 string headerText) {
            bool found = false;
            foreach(KeyValuePair<int, propertyGroup> tmpgroup in this.Groups) {
                foreach(KeyValuePair<int, propertyItem> tmpitem in tmpgroup.Value.ItemDictionary) {
                    if(tmpitem.Key==itemEnumIndex) {
                        DataGridViewRow datagridviewrow = this.DataGridView.Rows[tmpitem.Value.Getassignedrowindex()];
                        string tmpitemheadertext = headerText.Replace("\\n", Environment.NewLine);
                        if((string)datagridviewrow.HeaderCell.Value!=tmpitemheadertext) {
                            datagridviewrow.HeaderCell.Value = tmpitemheadertext;
                        }
                        found = true;
                        break;
                    }
                }
                if(found) {
                    break;
                }
            }
        }

        /// <summary>
        /// A null or NaN argument means "keep the current setting". Nothing happens before
        /// AddGroups has set Groups. Initialized is held false during the update so the grid events
        /// raised by rewriting cells do not reach SomethingHasHappened, and it is set to true
        /// afterwards even if it was false before the call.
        /// </summary>
        public void ChangeItem(int itemEnumIndex,
                                object? ctrl=null,
                                object? value=null,
                                object? values=null,
                                object? enabled=null,
                                object? logicallyvisible=null,
                                object? forecolor=null,
                                object? backcolor=null,
                                double minimum=Double.NaN,
                                double maximum=Double.NaN,
                                object? tooltip=null) {
            if(this.Groups==null) {
                return;
            }
            //'
            this.Initialized = false;
            // The returned control is whatever _ChangeItem placed for a custom item: the new one
            // when ctrl was given, otherwise the previous one.
            ctrl = this._ChangeItem(itemEnumIndex,
                    ctrl,
                    value,
                    values,
                    enabled,
                    logicallyvisible,
                    forecolor,
                    backcolor,
                    minimum,
                    maximum,
                    tooltip);
            this.Initialized = true;
        }

        private object? _ChangeItem(int itemEnumIndex,
                                      object? ctrl,
                                      object? value,
                                object? values,
                                object? enabled,
                                object? logicallyvisible,
                                object? forecolor,
                                object? backcolor,
                                double minimum,
                                double maximum,
                                object? tooltip) {
            // The whole search sits in a try whose catch ignores errors. A wrong argument type,
            // such as a string passed as enabled, throws at its cast, and the assignments made
            // before it stay in place.
            bool found = false;
            try {
                foreach(KeyValuePair<int, propertyGroup> tmpgroup in this.Groups) {
                    foreach(KeyValuePair<int, propertyItem> tmpitem in tmpgroup.Value.ItemDictionary) {
                        if(tmpitem.Key==itemEnumIndex) {
                            found = true;
                            Control? currentControl = null;
                            // ActiveControl is the child that currently has focus. Focus is parked
                            // on the title label while the row is rewritten and is returned to
                            // that control after the switch.
                            if(this.ActiveControl!=null) {
                                try {
                                    currentControl = this.ActiveControl;
                                    //'
                                    TitleLabel.Focus();
                                    //'
                                } catch(Exception ex) {
                                }
                            }
                            //'
                            switch(tmpitem.Value.PropertyItemType) {
                            case PROPERTYCONTROL_ITEMTYPE.LABEL:
                                if(value!=null) {
                                    tmpitem.Value.setValue(value);
                                }
                                if(enabled!=null) {
                                    // The casts need exact boxed types: bool for enabled and
                                    // logicallyvisible, Color for the colours and string for the
                                    // tooltip.
                                    tmpitem.Value.Enabled = (bool)enabled;
                                }
                                if(logicallyvisible!=null) {
                                    tmpitem.Value.Logicallyvisible = (bool)logicallyvisible;
                                }
                                if(forecolor!=null) {
                                    tmpitem.Value.Foregroundcolor = (Color)forecolor;
                                }
                                if(backcolor!=null) {
                                    tmpitem.Value.Backgroundcolor = (Color)backcolor;
                                }
                                if((tooltip!=null)) {
                                    tmpitem.Value.Tooltip = (string)tooltip;
                                }
                                this.ChangeLabelRow(tmpitem.Value.Getassignedrowindex(), tmpitem.Value.getValue(), (tmpitem.Value.Enabled && tmpgroup.Value.Enabled), tmpitem.Value.Logicallyvisible, tmpitem.Value.Uivisible, tmpgroup.Value.Logicallyisible, tmpitem.Value.Foregroundcolor, tmpitem.Value.Backgroundcolor, tmpitem.Value.Tooltip, tmpitem.Value.IsInError);
                                break;
                            case PROPERTYCONTROL_ITEMTYPE.TEXT:
                            case PROPERTYCONTROL_ITEMTYPE.MULTILINETEXT:
                                if(value!=null) {
                                    tmpitem.Value.setValue(value);
                                }
                                // Minimum and Maximum apply only to text items. They cannot be set
                                // back to NaN here, because NaN means "unchanged".
                                if(!Double.IsNaN(minimum)) {
                                    tmpitem.Value.Minimum = minimum;
                                }
                                if(!Double.IsNaN(maximum)) {
                                    tmpitem.Value.Maximum = maximum;
                                }
                                if(enabled!=null) {
                                    tmpitem.Value.Enabled = (bool)enabled;
                                }
                                if(logicallyvisible!=null) {
                                    tmpitem.Value.Logicallyvisible = (bool)logicallyvisible;
                                }
                                if(forecolor!=null) {
                                    tmpitem.Value.Foregroundcolor = (Color)forecolor;
                                }
                                if(backcolor!=null) {
                                    tmpitem.Value.Backgroundcolor = (Color)backcolor;
                                }
                                if((tooltip!=null)) {
                                    tmpitem.Value.Tooltip = (string)tooltip;
                                }
                                this.ChangeTextRow(tmpitem.Value.Getassignedrowindex(), tmpitem.Value.getValue(), (tmpitem.Value.Enabled && tmpgroup.Value.Enabled), tmpitem.Value.Logicallyvisible, tmpitem.Value.Uivisible, tmpgroup.Value.Logicallyisible, tmpitem.Value.Foregroundcolor, tmpitem.Value.Backgroundcolor, tmpitem.Value.Tooltip, tmpitem.Value.IsInError);
                                break;
                            case PROPERTYCONTROL_ITEMTYPE.TRUEFALSECHECKBOX:
                                if(value!=null) {
                                    tmpitem.Value.setValue(value);
                                }
                                if(enabled!=null) {
                                    tmpitem.Value.Enabled = (bool)enabled;
                                }
                                if(logicallyvisible!=null) {
                                    tmpitem.Value.Logicallyvisible = (bool)logicallyvisible;
                                }
                                if(forecolor!=null) {
                                    tmpitem.Value.Foregroundcolor = (Color)forecolor;
                                }
                                if(backcolor!=null) {
                                    tmpitem.Value.Backgroundcolor = (Color)backcolor;
                                }
                                if((tooltip!=null)) {
                                    tmpitem.Value.Tooltip = (string)tooltip;
                                }
                                this.ChangeTrueFalseCheckBoxRow(tmpitem.Value.Getassignedrowindex(), tmpitem.Value.getValue(), (tmpitem.Value.Enabled && tmpgroup.Value.Enabled), tmpitem.Value.Logicallyvisible, tmpitem.Value.Uivisible, tmpgroup.Value.Logicallyisible, tmpitem.Value.Foregroundcolor, tmpitem.Value.Backgroundcolor, tmpitem.Value.Tooltip, tmpitem.Value.IsInError);
                                break;
                            case PROPERTYCONTROL_ITEMTYPE.THREESTATECHECKBOX:
                                if(value!=null) {
                                    tmpitem.Value.setValue(value);
                                }
                                if(enabled!=null) {
                                    tmpitem.Value.Enabled = (bool)enabled;
                                }
                                if(logicallyvisible!=null) {
                                    tmpitem.Value.Logicallyvisible = (bool)logicallyvisible;
                                }
                                if(forecolor!=null) {
                                    tmpitem.Value.Foregroundcolor = (Color)forecolor;
                                }
                                if(backcolor!=null) {
                                    tmpitem.Value.Backgroundcolor = (Color)backcolor;
                                }
                                if((tooltip!=null)) {
                                    tmpitem.Value.Tooltip = (String)tooltip;
                                }
                                this.ChangeThreeStateCheckBoxRow(tmpitem.Value.Getassignedrowindex(), tmpitem.Value.getValue(), (tmpitem.Value.Enabled && tmpgroup.Value.Enabled), tmpitem.Value.Logicallyvisible, tmpitem.Value.Uivisible, tmpgroup.Value.Logicallyisible, tmpitem.Value.Foregroundcolor, tmpitem.Value.Backgroundcolor, tmpitem.Value.Tooltip, tmpitem.Value.IsInError);
                                break;
                            case PROPERTYCONTROL_ITEMTYPE.COMBOBOX_WITH_STRING_ITEMS:
                                if(value!=null) {
                                    tmpitem.Value.setValue(value);
                                }
                                if(values!=null) {
                                    // A new list replaces the data object, and
                                    // ChangeComboBoxRowStringList then builds a new combo cell
                                    // from it.
                                    tmpitem.Value.SetDataObject(values);
                                }
                                if(enabled!=null) {
                                    tmpitem.Value.Enabled = (bool)enabled;
                                }
                                if(logicallyvisible!=null) {
                                    tmpitem.Value.Logicallyvisible = (bool)logicallyvisible;
                                }
                                if(forecolor!=null) {
                                    tmpitem.Value.Foregroundcolor = (Color)forecolor;
                                }
                                if(backcolor!=null) {
                                    tmpitem.Value.Backgroundcolor = (Color)backcolor;
                                }
                                if((tooltip!=null)) {
                                    tmpitem.Value.Tooltip = (string)tooltip;
                                }
                                this.ChangeComboBoxRowStringList(tmpitem.Value.Getassignedrowindex(), tmpitem.Value.GetDataObject(), tmpitem.Value.getValue(), (tmpitem.Value.Enabled && tmpgroup.Value.Enabled), tmpitem.Value.Logicallyvisible, tmpitem.Value.Uivisible, tmpgroup.Value.Logicallyisible, tmpitem.Value.Foregroundcolor, tmpitem.Value.Backgroundcolor, tmpitem.Value.Tooltip, tmpitem.Value.IsInError, tmpitem.Value.DoSortComboItems);
                                break;
                            case PROPERTYCONTROL_ITEMTYPE.CUSTOM:
                                if(value!=null) {
                                    tmpitem.Value.setValue(value);
                                }
                                if(enabled!=null) {
                                    tmpitem.Value.Enabled = (bool)enabled;
                                }
                                if(logicallyvisible!=null) {
                                    tmpitem.Value.Logicallyvisible = (bool)logicallyvisible;
                                }
                                if(forecolor!=null) {
                                    tmpitem.Value.Foregroundcolor = (Color)forecolor;
                                }
                                if(backcolor!=null) {
                                    tmpitem.Value.Backgroundcolor = (Color)backcolor;
                                }
                                if((tooltip!=null)) {
                                    tmpitem.Value.Tooltip = (string)tooltip;
                                }
								// ctrl is passed by reference. A new control replaces the hosted
								// one, while null keeps the previous control. Afterwards the item
								// records whichever control ctrl ends up holding.
								this.ChangeCustomControlRow(tmpitem.Value.Getassignedrowindex(),
                                tmpitem.Value.getCustomControl(),
                                ref ctrl,
                                tmpitem.Value.getValue(),
                                (tmpitem.Value.Enabled && tmpgroup.Value.Enabled),
                                tmpitem.Value.Logicallyvisible,
                                tmpitem.Value.Uivisible,
                                tmpgroup.Value.Logicallyisible,
                                tmpitem.Value.CustomHeight,
                                tmpitem.Value.Tooltip,
                                tmpitem.Value.IsInError);
                                //'
                tmpitem.Value.SetCustomControl((Control)ctrl);
                                break;
                            case PROPERTYCONTROL_ITEMTYPE.COMMAND:
                                // Command items take no value from this call; the button text is
                                // whatever the item's value already holds.
                                if(enabled!=null) {
                                    tmpitem.Value.Enabled = (bool)enabled;
                                }
                                if(logicallyvisible!=null) {
                                    tmpitem.Value.Logicallyvisible = (bool)logicallyvisible;
                                }
                                if(forecolor!=null) {
                                    tmpitem.Value.Foregroundcolor = (Color)forecolor;
                                }
                                if(backcolor!=null) {
                                    tmpitem.Value.Backgroundcolor = (Color)backcolor;
                                }
                                if((tooltip!=null)) {
                                    tmpitem.Value.Tooltip = (string)tooltip;
                                }
                                this.ChangeCommandRow(tmpitem.Value.Getassignedrowindex(), (String)tmpitem.Value.getValue(), (tmpitem.Value.Enabled && tmpgroup.Value.Enabled), tmpitem.Value.Logicallyvisible, tmpitem.Value.Uivisible, tmpgroup.Value.Logicallyisible, tmpitem.Value.Foregroundcolor, tmpitem.Value.Backgroundcolor, tmpitem.Value.Tooltip, tmpitem.Value.IsInError);
                                break;
                            }
                            //'
                            if((currentControl!=null)) {
                                try {
                                    currentControl.Focus();
                                } catch(Exception ex) {
                                }
                            }
                            // After any item change, the group title's visibility is worked out
                            // again, since it depends on whether any item is still visible.
                            this.CheckGroupVisibility(tmpgroup.Key);
                            //'
                            break;
                        }
                    }
                    if(found) {
                        break;
                    }
                }
            } catch(Exception ex) {
            }
            return ctrl;
        }

        /// <summary>
        /// Appends a group title row and returns its index. A blank or whitespace-only text hides
        /// the row. The header font is 1.2 times the default size, and the row height is 1.2 times
        /// the template, truncated; a 24 px template gives 28.
        /// </summary>
        public int AddSubTitleRow(string testo) {
            int rowidx = this.DataGridView.Rows.Add(1);
            DataGridViewRow datagridviewrow = this.DataGridView.Rows[rowidx];
            this.ChangeRowVisibility(datagridviewrow, testo.Trim()!="");
            datagridviewrow.Tag = PROPERTYCONTROL_ITEMTYPE.GROUPTITLE;
            float floatfontsize = (float)(this.DataGridView.DefaultCellStyle.Font.Size*1.2);
            Font gridFont = new Font(this.DataGridView.DefaultCellStyle.Font.FontFamily,
                        floatfontsize);
            datagridviewrow.Height = (int)(this.DataGridView.RowTemplate.Height*1.2);
            datagridviewrow.HeaderCell.Style.Font = gridFont;
            datagridviewrow.HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleLeft;
            datagridviewrow.HeaderCell.Value = testo;
            datagridviewrow.HeaderCell.Style.ForeColor = Color.MidnightBlue;
            datagridviewrow.HeaderCell.Style.BackColor = Color.FromArgb(219, 234, 255);
            // The value cell becomes a flat button cell in the title colours. Clicks on it raise
            // CellContentClick, which leads to the expand and collapse logic in CallChangedEvent,
            // and CellPainting draws the arrow over it.
            DataGridViewButtonCell cell1 = new DataGridViewButtonCell();
            cell1.FlatStyle = FlatStyle.Flat;
            cell1.Style.ForeColor = Color.MidnightBlue;
            cell1.Style.BackColor = Color.FromArgb(219, 234, 255);
            datagridviewrow.Cells[1].Style.Font = gridFont;
            datagridviewrow.Cells[1] = cell1;
            // The alignment applies to the newly assigned button cell.
            datagridviewrow.Cells[1].Style.Alignment = DataGridViewContentAlignment.MiddleRight;
            return rowidx;
        }

        /// <summary>
        /// The value cell is read-only. A non-Empty colour always wins over the defaults, whether
        /// or not the row is enabled. For example, a disabled row with Color.Blue text shows blue,
        /// while a disabled row with Color.Empty uses GrayText on Control. Returns the new row
        /// index.
        /// </summary>
        public int AddLabelRow(string descriptiontext,
                               string text,
                               bool enabled,
                               bool visible,
                               Color foregroundcolor,
                               Color backgroundcolor,
                               string tooltip) {
            int rownumber = this.DataGridView.Rows.Add(1);
            DataGridViewRow row = this.DataGridView.Rows[rownumber];
            row.Tag = PROPERTYCONTROL_ITEMTYPE.LABEL;
            row.HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleLeft;
            row.HeaderCell.Value = descriptiontext;
            row.Cells[1].ReadOnly = true;
            row.Cells[1].Value = text;
            row.Cells[1].Style.Alignment = DataGridViewContentAlignment.MiddleCenter;
            row.Cells[1].ToolTipText = tooltip;
            if(enabled) {
                if(foregroundcolor!=Color.Empty) {
                    row.Cells[1].Style.ForeColor = foregroundcolor;
                } else {
                    row.Cells[1].Style.ForeColor = this.pcControlEnabledForeColor;
                }
                if(backgroundcolor!=Color.Empty) {
                    row.Cells[1].Style.BackColor = backgroundcolor;
                } else {
                    row.Cells[1].Style.BackColor = this.pcControlEnabledBackColor;
                }
            } else {
                if(foregroundcolor!=Color.Empty) {
                    row.Cells[1].Style.ForeColor = foregroundcolor;
                } else {
                    row.Cells[1].Style.ForeColor = this.pcControlDisabledForeColor;
                }
                if(backgroundcolor!=Color.Empty) {
                    row.Cells[1].Style.BackColor = backgroundcolor;
                } else {
                    row.Cells[1].Style.BackColor = this.pcControlDisabledBackColor;
                }
            }
            this.ChangeRowVisibility(row, visible);
            //'
            return rownumber;
        }

        /// <summary>
        /// Here the row is shown only when the group is logically visible, the item is logically
        /// visible and its group is expanded (Uivisible). An enabled item in error gets
        /// enabledControlErrorBackColor, which replaces any custom back colour.
        /// </summary>
        public void ChangeLabelRow(int rowindex,
                                   object? text,
                                   bool enabled,
                                   bool logicallyvisible,
                                   bool uivisible,
                                   bool groupLogicallyisible,
                                   Color foregroundcolor,
                                   Color backgroundcolor,
                                   string tooltip,
                                   bool isInError) {
            DataGridViewRow datagridviewrow = this.DataGridView.Rows[rowindex];
            //'
            if((text!=null)) {
                // The text must be a string or null; any other type fails the cast.
                datagridviewrow.Cells[1].Value = (string)text;
            }
            if(enabled) {
                if(foregroundcolor!=Color.Empty) {
                    datagridviewrow.Cells[1].Style.ForeColor = foregroundcolor;
                } else {
                    datagridviewrow.Cells[1].Style.ForeColor = this.pcControlEnabledForeColor;
                }
                if(isInError) {
                    datagridviewrow.Cells[1].Style.BackColor = this.enabledControlErrorBackColor;
                } else {
                    if(backgroundcolor!=Color.Empty) {
                        datagridviewrow.Cells[1].Style.BackColor = backgroundcolor;
                    } else {
                        datagridviewrow.Cells[1].Style.BackColor = this.pcControlEnabledBackColor;
                    }
                }
            } else {
                if(foregroundcolor!=Color.Empty) {
                    datagridviewrow.Cells[1].Style.ForeColor = foregroundcolor;
                } else {
                    datagridviewrow.Cells[1].Style.ForeColor = this.pcControlDisabledForeColor;
                }
                if(backgroundcolor!=Color.Empty) {
                    datagridviewrow.Cells[1].Style.BackColor = backgroundcolor;
                } else {
                    datagridviewrow.Cells[1].Style.BackColor = this.pcControlDisabledBackColor;
                }
            }
            // The tooltip is assigned only when it changed.
            if(datagridviewrow.Cells[1].ToolTipText!=tooltip) {
                datagridviewrow.Cells[1].ToolTipText = tooltip;
            }
            this.ChangeRowVisibility(datagridviewrow, (groupLogicallyisible && logicallyvisible && uivisible));
        }

        /// <summary>
        /// Hides or shows the grid only; the title label is left as it is.
        /// </summary>
        public void SetOverallVisibility(bool v) {
            this.DataGridView.Visible = v;
        }

        /// <summary>
        /// A disabled text row is made read-only so it cannot be edited. A multi-line row gets a
        /// height of ten times the font size, truncated; 8.25 pt gives 82 px. It also wraps text,
        /// which EditingControlShowing and the double-click editor both check.
        /// </summary>
        public int AddTextRow(string descriptiontext,
                              string text,
                              bool multiLine,
                              bool enabled,
                              bool visible,
                              Color foregroundcolor,
                              Color backgroundcolor,
                              string tooltip) {
            int rownumber = this.DataGridView.Rows.Add(1);
            DataGridViewRow row = this.DataGridView.Rows[rownumber];
            if(multiLine) {
                row.Tag = PROPERTYCONTROL_ITEMTYPE.MULTILINETEXT;
            } else {
                row.Tag = PROPERTYCONTROL_ITEMTYPE.TEXT;
            }
            row.HeaderCell.Value = descriptiontext;
            row.HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleLeft;
            row.Cells[1].ReadOnly = !enabled;
            row.Cells[1].Value = text;
            row.Cells[1].ToolTipText = tooltip;
            if(multiLine) {
                row.Cells[1].Style.Alignment = DataGridViewContentAlignment.TopLeft;
                row.Cells[1].Style.WrapMode = DataGridViewTriState.True;
                row.Height = (int)(this.DataGridView.DefaultCellStyle.Font.Size*10);
            } else {
                row.Cells[1].Style.Alignment = DataGridViewContentAlignment.MiddleCenter;
                row.Cells[1].Style.WrapMode = DataGridViewTriState.False;
            }
            if(enabled) {
                if(foregroundcolor!=Color.Empty) {
                    row.Cells[1].Style.ForeColor = foregroundcolor;
                } else {
                    row.Cells[1].Style.ForeColor = this.pcControlEnabledForeColor;
                }
                if(backgroundcolor!=Color.Empty) {
                    row.Cells[1].Style.BackColor = backgroundcolor;
                } else {
                    row.Cells[1].Style.BackColor = this.pcControlEnabledBackColor;
                }
            } else {
                if(foregroundcolor!=Color.Empty) {
                    row.Cells[1].Style.ForeColor = foregroundcolor;
                } else {
                    row.Cells[1].Style.ForeColor = this.pcControlDisabledForeColor;
                }
                if(backgroundcolor!=Color.Empty) {
                    row.Cells[1].Style.BackColor = backgroundcolor;
                } else {
                    row.Cells[1].Style.BackColor = this.pcControlDisabledBackColor;
                }
            }
            this.ChangeRowVisibility(row, visible);
            //'
            return rownumber;
        }

        /// <summary>
        /// ReadOnly follows the enabled state every time. A null text leaves the cell as it is. The
        /// row height set by AddTextRow is not recalculated.
        /// </summary>
        public void ChangeTextRow(int rowindex,
                                  object? text,
                                  bool enabled,
                                  bool logicallyvisible,
                                  bool uivisible,
                                  bool groupLogicallyisible,
                                  Color foregroundcolor,
                                  Color backgroundcolor,
                                  string tooltip,
                                  bool isInError) {
            DataGridViewRow row = this.DataGridView.Rows[rowindex];
            row.Cells[1].ReadOnly = !enabled;
            if((text!=null)) {
                row.Cells[1].Value = (string)text;
            }
            if(enabled) {
                if(foregroundcolor!=Color.Empty) {
                    row.Cells[1].Style.ForeColor = foregroundcolor;
                } else {
                    row.Cells[1].Style.ForeColor = this.pcControlEnabledForeColor;
                }
                if(isInError) {
                    row.Cells[1].Style.BackColor = this.enabledControlErrorBackColor;
                } else {
                    if(backgroundcolor!=Color.Empty) {
                        row.Cells[1].Style.BackColor = backgroundcolor;
                    } else {
                        row.Cells[1].Style.BackColor = this.pcControlEnabledBackColor;
                    }
                }
            } else {
                if(foregroundcolor!=Color.Empty) {
                    row.Cells[1].Style.ForeColor = foregroundcolor;
                } else {
                    row.Cells[1].Style.ForeColor = this.pcControlDisabledForeColor;
                }
                if(backgroundcolor!=Color.Empty) {
                    row.Cells[1].Style.BackColor = backgroundcolor;
                } else {
                    row.Cells[1].Style.BackColor = this.pcControlDisabledBackColor;
                }
            }
            if(row.Cells[1].ToolTipText!=tooltip) {
                row.Cells[1].ToolTipText = tooltip;
            }
            this.ChangeRowVisibility(row, (groupLogicallyisible && logicallyvisible && uivisible));
        }

        /// <summary>
        /// The value cell is replaced by a DataGridViewDisableButtonCell whose Enabled follows the
        /// row. Clicks are handled in CallChangedEvent, which raises the event only when the item
        /// itself is enabled.
        /// </summary>
        public int AddCommandRow(string descriptiontext,
                                string text,
                                bool enabled,
                                bool visible,
                                Color foregroundcolor,
                                Color backgroundcolor,
                                string tooltip) {
            int rownumber = this.DataGridView.Rows.Add(1);
            DataGridViewRow row = this.DataGridView.Rows[rownumber];
            row.Tag = PROPERTYCONTROL_ITEMTYPE.COMMAND;
            row.HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleLeft;
            row.HeaderCell.Value = descriptiontext;
            DataGridViewDisableButtonCell disablecell = new DataGridViewDisableButtonCell();
            disablecell.Enabled = enabled;
            row.Cells[1] = disablecell;
            row.Cells[1].Value = text;
            row.Cells[1].Style.Alignment = DataGridViewContentAlignment.MiddleCenter;
            row.Cells[1].ToolTipText = tooltip;
            if(enabled) {
                if(foregroundcolor!=Color.Empty) {
                    row.Cells[1].Style.ForeColor = foregroundcolor;
                } else {
                    row.Cells[1].Style.ForeColor = this.pcControlEnabledForeColor;
                }
                if(backgroundcolor!=Color.Empty) {
                    row.Cells[1].Style.BackColor = backgroundcolor;
                } else {
                    row.Cells[1].Style.BackColor = this.pcControlEnabledBackColor;
                }
            } else {
                if(foregroundcolor!=Color.Empty) {
                    row.Cells[1].Style.ForeColor = foregroundcolor;
                } else {
                    row.Cells[1].Style.ForeColor = this.pcControlDisabledForeColor;
                }
                if(backgroundcolor!=Color.Empty) {
                    row.Cells[1].Style.BackColor = backgroundcolor;
                } else {
                    row.Cells[1].Style.BackColor = this.pcControlDisabledBackColor;
                }
            }
            this.ChangeRowVisibility(row, visible);
            //'
            return rownumber;
        }

        /// <summary>
        /// Cells[1] must still be the button cell set by AddCommandRow, since it is cast to
        /// DataGridViewDisableButtonCell. The text is always assigned, so a null text empties the
        /// button.
        /// </summary>
        public void ChangeCommandRow(int rowindex,
                                    string text,
                                    bool enabled,
                                    bool logicallyvisible,
                                    bool uivisible,
                                    bool groupLogicallyisible,
                                    Color foregroundcolor,
                                    Color backgroundcolor,
                                    string tooltip,
                                    bool isInError) {
            DataGridViewRow datagridviewrow = this.DataGridView.Rows[rowindex];
            ((DataGridViewDisableButtonCell)datagridviewrow.Cells[1]).Enabled = enabled;
            datagridviewrow.Cells[1].Value = text;
            if(enabled) {
                if(foregroundcolor!=Color.Empty) {
                    datagridviewrow.Cells[1].Style.ForeColor = foregroundcolor;
                } else {
                    datagridviewrow.Cells[1].Style.ForeColor = this.pcControlEnabledForeColor;
                }
                if(isInError) {
                    datagridviewrow.Cells[1].Style.BackColor = this.enabledControlErrorBackColor;
                } else {
                    if(backgroundcolor!=Color.Empty) {
                        datagridviewrow.Cells[1].Style.BackColor = backgroundcolor;
                    } else {
                        datagridviewrow.Cells[1].Style.BackColor = this.pcControlEnabledBackColor;
                    }
                }
            } else {
                if(foregroundcolor!=Color.Empty) {
                    datagridviewrow.Cells[1].Style.ForeColor = foregroundcolor;
                } else {
                    datagridviewrow.Cells[1].Style.ForeColor = this.pcControlDisabledForeColor;
                }
                if(backgroundcolor!=Color.Empty) {
                    datagridviewrow.Cells[1].Style.BackColor = backgroundcolor;
                } else {
                    datagridviewrow.Cells[1].Style.BackColor = this.pcControlDisabledBackColor;
                }
            }
            if(datagridviewrow.Cells[1].ToolTipText!=tooltip) {
                datagridviewrow.Cells[1].ToolTipText = tooltip;
            }
            this.ChangeRowVisibility(datagridviewrow, (groupLogicallyisible && logicallyvisible && uivisible));
        }

        /// <summary>
        /// The value is stored as a CheckState rather than a bool: true gives CheckState.Checked
        /// and false gives Unchecked.
        /// </summary>
        public int AddTrueFalseCheckBoxRow(
                            string descriptiontext,
                            bool status,
                            bool enabled,
                            bool visible,
                            Color foregroundcolor,
                            Color backgroundcolor,
                            string tooltip) {
            //'
            int rownumber = this.DataGridView.Rows.Add(1);
            DataGridViewRow row = this.DataGridView.Rows[rownumber];
            this.DataGridView.AutoResizeRow(rownumber);
            row.Tag = PROPERTYCONTROL_ITEMTYPE.TRUEFALSECHECKBOX;
            row.HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleLeft;
            row.HeaderCell.Value = descriptiontext;
            //'
            DataGridViewCheckBoxCell checkboxCell = new DataGridViewCheckBoxCell();
            row.Cells[1].ReadOnly = !enabled;
            row.Cells[1] = checkboxCell;
            if(status) {
                row.Cells[1].Value = CheckState.Checked;
            } else {
                row.Cells[1].Value = CheckState.Unchecked;
            }
            row.Cells[1].Style.Alignment = DataGridViewContentAlignment.MiddleCenter;
            row.Cells[1].ToolTipText = tooltip;
            if(enabled) {
                if(foregroundcolor!=Color.Empty) {
                    row.Cells[1].Style.ForeColor = foregroundcolor;
                } else {
                    row.Cells[1].Style.ForeColor = this.pcControlEnabledForeColor;
                }
                if(backgroundcolor!=Color.Empty) {
                    row.Cells[1].Style.BackColor = backgroundcolor;
                } else {
                    row.Cells[1].Style.BackColor = this.pcControlEnabledBackColor;
                }
            } else {
                if(foregroundcolor!=Color.Empty) {
                    row.Cells[1].Style.ForeColor = foregroundcolor;
                } else {
                    row.Cells[1].Style.ForeColor = this.pcControlDisabledForeColor;
                }
                if(backgroundcolor!=Color.Empty) {
                    row.Cells[1].Style.BackColor = backgroundcolor;
                } else {
                    row.Cells[1].Style.BackColor = this.pcControlDisabledBackColor;
                }
            }
            this.ChangeRowVisibility(row, visible);
            //'
            return rownumber;
        }

        /// <summary>
        /// status must be a boxed bool or null; null leaves the check mark unchanged. ReadOnly
        /// follows enabled, so disabled rows cannot be toggled.
        /// </summary>
        public void ChangeTrueFalseCheckBoxRow(int rowindex,
                                               object? status,
                                               bool enabled,
                                               bool logicallyvisible,
                                               bool uivisible,
                                               bool groupLogicallyisible,
                                               Color foregroundcolor,
                                               Color backgroundcolor,
                                               string tooltip,
                                               bool isInError) {
            DataGridViewRow row = this.DataGridView.Rows[rowindex];
            row.Cells[1].ReadOnly = !enabled;
            if((status!=null)) {
                if((bool)status) {
                    row.Cells[1].Value = CheckState.Checked;
                } else {
                    row.Cells[1].Value = CheckState.Unchecked;
                }
            }
            if(enabled) {
                if(foregroundcolor!=Color.Empty) {
                    row.Cells[1].Style.ForeColor = foregroundcolor;
                } else {
                    row.Cells[1].Style.ForeColor = this.pcControlEnabledForeColor;
                }
                if(isInError) {
                    row.Cells[1].Style.BackColor = this.enabledControlErrorBackColor;
                } else {
                    if(backgroundcolor!=Color.Empty) {
                        row.Cells[1].Style.BackColor = backgroundcolor;
                    } else {
                        row.Cells[1].Style.BackColor = this.pcControlEnabledBackColor;
                    }
                }
            } else {
                if(foregroundcolor!=Color.Empty) {
                    row.Cells[1].Style.ForeColor = foregroundcolor;
                } else {
                    row.Cells[1].Style.ForeColor = this.pcControlDisabledForeColor;
                }
                if(backgroundcolor!=Color.Empty) {
                    row.Cells[1].Style.BackColor = backgroundcolor;
                } else {
                    row.Cells[1].Style.BackColor = this.pcControlDisabledBackColor;
                }
            }
            if(row.Cells[1].ToolTipText!=tooltip) {
                row.Cells[1].ToolTipText = tooltip;
            }
            this.ChangeRowVisibility(row, (groupLogicallyisible && logicallyvisible && uivisible));
        }

        /// <summary>
        /// ThreeState is set on the new cell so the cell can also hold CheckState.Indeterminate.
        /// The incoming CheckState is stored unchanged.
        /// </summary>
        public int AddThreeStateCheckBoxRow(
                                    string descriptiontext,
                                    CheckState status,
                                    bool enabled,
                                    bool visible,
                                    Color foregroundcolor,
                                    Color backgroundcolor,
                                    string tooltip) {
            int rownumber = this.DataGridView.Rows.Add(1);
            DataGridViewRow row = this.DataGridView.Rows[rownumber];
            this.DataGridView.AutoResizeRow(rownumber);
            row.Tag = PROPERTYCONTROL_ITEMTYPE.THREESTATECHECKBOX;
            row.HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleLeft;
            row.HeaderCell.Value = descriptiontext;
            DataGridViewCheckBoxCell checkboxCell = new DataGridViewCheckBoxCell();
            checkboxCell.ThreeState = true;
            row.Cells[1].ReadOnly = !enabled;
            row.Cells[1] = checkboxCell;
            row.Cells[1].Value = status;
            row.Cells[1].Style.Alignment = DataGridViewContentAlignment.MiddleCenter;
            row.Cells[1].ToolTipText = tooltip;
            if(enabled) {
                if(foregroundcolor!=Color.Empty) {
                    row.Cells[1].Style.ForeColor = foregroundcolor;
                } else {
                    row.Cells[1].Style.ForeColor = this.pcControlEnabledForeColor;
                }
                if(backgroundcolor!=Color.Empty) {
                    row.Cells[1].Style.BackColor = backgroundcolor;
                } else {
                    row.Cells[1].Style.BackColor = this.pcControlEnabledBackColor;
                }
            } else {
                if(foregroundcolor!=Color.Empty) {
                    row.Cells[1].Style.ForeColor = foregroundcolor;
                } else {
                    row.Cells[1].Style.ForeColor = this.pcControlDisabledForeColor;
                }
                if(backgroundcolor!=Color.Empty) {
                    row.Cells[1].Style.BackColor = backgroundcolor;
                } else {
                    row.Cells[1].Style.BackColor = this.pcControlDisabledBackColor;
                }
            }
            this.ChangeRowVisibility(row, visible);
            //'
            return rownumber;
        }

        /// <summary>
        /// status must be a boxed CheckState or null; null leaves the current state.
        /// </summary>
        public void ChangeThreeStateCheckBoxRow(int rowindex,
                                                object? status,
                                                bool enabled,
                                                bool logicallyvisible,
                                                bool uivisible,
                                                bool groupLogicallyisible,
                                                Color foregroundcolor,
                                                Color backgroundcolor,
                                                string tooltip,
                                                bool isInError) {
            DataGridViewRow row = this.DataGridView.Rows[rowindex];
            row.Cells[1].ReadOnly = !enabled;
            if((status!=null)) {
                row.Cells[1].Value = (CheckState)status;
            }
            if(enabled) {
                if(foregroundcolor!=Color.Empty) {
                    row.Cells[1].Style.ForeColor = foregroundcolor;
                } else {
                    row.Cells[1].Style.ForeColor = this.pcControlEnabledForeColor;
                }
                if(isInError) {
                    row.Cells[1].Style.BackColor = this.enabledControlErrorBackColor;
                } else {
                    if(backgroundcolor!=Color.Empty) {
                        row.Cells[1].Style.BackColor = backgroundcolor;
                    } else {
                        row.Cells[1].Style.BackColor = this.pcControlEnabledBackColor;
                    }
                }
            } else {
                if(foregroundcolor!=Color.Empty) {
                    row.Cells[1].Style.ForeColor = foregroundcolor;
                } else {
                    row.Cells[1].Style.ForeColor = this.pcControlDisabledForeColor;
                }
                if(backgroundcolor!=Color.Empty) {
                    row.Cells[1].Style.BackColor = backgroundcolor;
                } else {
                    row.Cells[1].Style.BackColor = this.pcControlDisabledBackColor;
                }
            }
            if(row.Cells[1].ToolTipText!=tooltip) {
                row.Cells[1].ToolTipText = tooltip;
            }
            this.ChangeRowVisibility(row, (groupLogicallyisible && logicallyvisible && uivisible));
        }

        /// <summary>
        /// The cell starts at "" and takes defaulttext only if it is one of the choices. For
        /// choices {"A","B"} and default "C" the combo shows empty. Sorted changes only the order
        /// of the choices in the list.
        /// </summary>
        public int AddComboBoxRowWithStrings(
                                string descriptiontext,
                                List<string> combotexts,
                                string defaulttext,
                                bool enabled,
                                bool visible,
                                Color foregroundcolor,
                                Color backgroundcolor,
                                string tooltip,
                                bool doSortComboItems) {
            //'
            int rownumber = this.DataGridView.Rows.Add(1);
            DataGridViewRow row = this.DataGridView.Rows[rownumber];
            row.Tag = PROPERTYCONTROL_ITEMTYPE.COMBOBOX_WITH_STRING_ITEMS;
            row.HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleLeft;
            row.HeaderCell.Value = descriptiontext;
            DataGridViewComboBoxCell comboCell = new DataGridViewComboBoxCell();
            comboCell.Sorted = doSortComboItems;
            comboCell.Value = "";
            comboCell.Items.AddRange(combotexts.ToArray());
            if(combotexts.Contains(defaulttext)) {
                comboCell.Value = defaulttext;
            }
            this._AddComboBoxRowWithStrings(enabled, visible, foregroundcolor, backgroundcolor, tooltip, row, comboCell);
            return rownumber;
        }

        /// <summary>
        /// The cell is placed in the row before it is styled, so comboCell and row.Cells[1] are the
        /// same object. Styling either one has the same effect.
        /// </summary>
        private void _AddComboBoxRowWithStrings(bool enabled, bool visible, Color foregroundcolor, Color backgroundcolor, string tooltip, DataGridViewRow row, DataGridViewComboBoxCell comboCell) {
            comboCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter;
            comboCell.FlatStyle = FlatStyle.Flat;
            row.Cells[1] = comboCell;
            //'
            comboCell.ReadOnly = !enabled;
            row.Cells[1].Style.Alignment = DataGridViewContentAlignment.MiddleCenter;
            row.Cells[1].ToolTipText = tooltip;
            if(enabled) {
                if(foregroundcolor!=Color.Empty) {
                    comboCell.Style.ForeColor = foregroundcolor;
                } else {
                    comboCell.Style.ForeColor = this.pcControlEnabledForeColor;
                }
                if(backgroundcolor!=Color.Empty) {
                    comboCell.Style.BackColor = backgroundcolor;
                } else {
                    comboCell.Style.BackColor = this.pcControlEnabledBackColor;
                }
            } else {
                if(foregroundcolor!=Color.Empty) {
                    row.Cells[1].Style.ForeColor = foregroundcolor;
                } else {
                    row.Cells[1].Style.ForeColor = this.pcControlDisabledForeColor;
                }
                if(backgroundcolor!=Color.Empty) {
                    row.Cells[1].Style.BackColor = backgroundcolor;
                } else {
                    row.Cells[1].Style.BackColor = this.pcControlDisabledBackColor;
                }
            }
            this.ChangeRowVisibility(row, visible);
        }

        /// <summary>
        /// Builds a fresh combo cell every time instead of editing the old one. A null list gives a
        /// cell with no choices and the value "". combotexts must be a List&lt;string&gt;.
        /// </summary>
        public void ChangeComboBoxRowStringList(int rowindex,
                                                object? combotexts,
                                                object? defaulttext,
                                                bool enabled,
                                                bool logicallyvisible,
                                                bool uivisible,
                                                bool groupLogicallyisible,
                                                Color foregroundcolor,
                                                Color backgroundcolor,
                                                string tooltip,
                                                bool isInError,
                                                bool doSortComboItems) {
            DataGridViewRow row = this.DataGridView.Rows[rowindex];
            DataGridViewComboBoxCell comboCell = new DataGridViewComboBoxCell();
            comboCell.Sorted = doSortComboItems;
            comboCell.Value = "";
            //'
            if((combotexts!=null)) {
                comboCell.Items.AddRange(((List<string>)combotexts).ToArray());
            }
            // The previous selection is dropped unless defaulttext appears in the new list.
            if(((combotexts!=null) && (defaulttext!=null)) && ((List<string>)combotexts).Contains((string)defaulttext)) {
                comboCell.Value = (string)defaulttext;
            }
            this._ChangeComboBoxRowStringList(enabled, logicallyvisible, uivisible, groupLogicallyisible, foregroundcolor, backgroundcolor, tooltip, isInError, row, comboCell);
        }

        /// <summary>
        /// Same styling as the add path, plus the error back colour for enabled items and
        /// visibility from group, item and expanded state.
        /// </summary>
        private void _ChangeComboBoxRowStringList(bool enabled, bool logicallyvisible, bool uivisible, bool groupLogicallyisible, Color foregroundcolor, Color backgroundcolor, string tooltip, bool isInError, DataGridViewRow row, DataGridViewComboBoxCell comboCell) {
            comboCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter;
            comboCell.FlatStyle = FlatStyle.Flat;
            row.Cells[1] = comboCell;
            comboCell.ReadOnly = !enabled;
            row.Cells[1].Style.Alignment = DataGridViewContentAlignment.MiddleCenter;
            if(enabled) {
                if(foregroundcolor!=Color.Empty) {
                    comboCell.Style.ForeColor = foregroundcolor;
                } else {
                    comboCell.Style.ForeColor = this.pcControlEnabledForeColor;
                }
                if(isInError) {
                    comboCell.Style.BackColor = this.enabledControlErrorBackColor;
                } else {
                    if(backgroundcolor!=Color.Empty) {
                        comboCell.Style.BackColor = backgroundcolor;
                    } else {
                        comboCell.Style.BackColor = this.pcControlEnabledBackColor;
                    }
                }
            } else {
                if(foregroundcolor!=Color.Empty) {
                    row.Cells[1].Style.ForeColor = foregroundcolor;
                } else {
                    row.Cells[1].Style.ForeColor = this.pcControlDisabledForeColor;
                }
                if(backgroundcolor!=Color.Empty) {
                    row.Cells[1].Style.BackColor = backgroundcolor;
                } else {
                    row.Cells[1].Style.BackColor = this.pcControlDisabledBackColor;
                }
            }
            if(row.Cells[1].ToolTipText!=tooltip) {
                row.Cells[1].ToolTipText = tooltip;
            }
            this.ChangeRowVisibility(row, groupLogicallyisible && logicallyvisible && uivisible);
        }

        /// <summary>
        /// The control is not a grid cell: it is added as a child of the grid and laid over the
        /// value cell, and its Tag holds the row index. SetControlsLocation, CallChangedEvent and
        /// CustomControl_SomethingHasHappened find it through that Tag. ctrl must implement
        /// ICustomPropertyControl, or the casts below throw.
        /// </summary>
        public int AddCustomControlRow(string descriptiontext,
                                Control ctrl,
                                bool enabled,
                                bool visible,
                                int customHeight,
                                string tooltip) {
            //'
            int rownumber = this.DataGridView.Rows.Add(1);
            DataGridViewRow row = this.DataGridView.Rows[rownumber];
            row.Tag = PROPERTYCONTROL_ITEMTYPE.CUSTOM;
            row.HeaderCell.Value = descriptiontext;
            //'
            this.DataGridView.Controls.Add(ctrl);
            ctrl.Tag = rownumber;
            // GetCellDisplayRectangle returns an empty rectangle for a cell that is not on screen,
            // so such a control starts at (0,0). SetControlsLocation hides any control whose cell
            // gives X = 0.
            ctrl.Location = this.DataGridView.GetCellDisplayRectangle(1, rownumber, true).Location;
            // A negative customHeight keeps the template row height; any other value sets the row
            // height before the control is sized to the cell.
            if(customHeight<0) {
                ctrl.Size = this.DataGridView.GetCellDisplayRectangle(1, rownumber, true).Size;
            } else {
                row.Height = customHeight;
                ctrl.Size = this.DataGridView.GetCellDisplayRectangle(1, rownumber, true).Size;
            }
            //'
            ((ICustomPropertyControl)ctrl).SetTooltip(tooltip);
            ((ICustomPropertyControl)ctrl).SetContainedControlsLookBasedOnEnableAndErrorProperties(enabled, false);
            ((ICustomPropertyControl)ctrl).SomethingHasHappened += this.CustomControl_SomethingHasHappened;
            //'
            this.ChangeRowVisibility(row, visible);
            //'
            return rownumber;
        }

        /// <summary>
        /// A non-null ctrl replaces previousctrl: the old control is unsubscribed and removed, and
        /// the new one is added hidden, tagged with the row and subscribed. A null ctrl is set to
        /// previousctrl, so the caller learns which control is in use.
        /// </summary>
        public void ChangeCustomControlRow(int rowindex,
                                    Control previousctrl,
                                    ref object? ctrl,
                                    object? value,
                                    bool enabled,
                                    bool logicallyvisible,
                                    bool uivisible,
                                    bool groupLogicallyisible,
                                    int customHeight,
                                    string tooltip,
                                    bool isInError) {
            DataGridViewRow datagridviewrow = this.DataGridView.Rows[rowindex];
            //'
            if(ctrl!=null) {
                if(previousctrl!=null) {
                    ((ICustomPropertyControl)previousctrl).SomethingHasHappened -= this.CustomControl_SomethingHasHappened;
                    this.DataGridView.Controls.Remove(previousctrl);
                }
                //'
                try {
                    ((Control)ctrl).Visible = false;
                } catch(Exception ex) {
                }
                this.DataGridView.Controls.Add((Control)ctrl);
                ((Control)ctrl).Tag = rowindex;
                ((Control)ctrl).Location = this.DataGridView.GetCellDisplayRectangle(1, rowindex, true).Location;
                //'
                ((ICustomPropertyControl)ctrl).SomethingHasHappened += this.CustomControl_SomethingHasHappened;
            } else {
                ctrl = previousctrl;
            }
            // A zero or negative customHeight sizes the control to the template row height.
            // Otherwise the row height is set first and the control gets that height. The width
            // comes from row 0's value cell, since all rows share the value column.
            if(customHeight<=0) {
                if(((Control)ctrl).Size.Height!=this.DataGridView.RowTemplate.Height) {
                    ((Control)ctrl).Size = new Size(this.DataGridView.Rows[0].Cells[1].Size.Width, this.DataGridView.RowTemplate.Height);
                }
            } else {
                if(datagridviewrow.Height!=customHeight) {
                    datagridviewrow.Height = customHeight;
                }
                if(((Control)ctrl).Size.Width!=this.DataGridView.Rows[0].Cells[1].Size.Width || ((Control)ctrl).Size.Height!=customHeight) {
                    ((Control)ctrl).Size = new Size(this.DataGridView.Rows[0].Cells[1].Size.Width, customHeight);
                }
            }
            // The value goes to the hosted control through ICustomPropertyControl.SetValue.
            // Enabled and error state are left to the control's own
            // SetContainedControlsLookBasedOnEnableAndErrorProperties.
            if(value!=null) {
                ((ICustomPropertyControl)ctrl).SetValue(value);
            }
            ((ICustomPropertyControl)ctrl).SetContainedControlsLookBasedOnEnableAndErrorProperties(enabled, isInError);
            //'
            var tmpShowItem = groupLogicallyisible && logicallyvisible && uivisible;
            // The control is not part of the row, so hiding the row does not hide it; its
            // visibility is set on its own with the same rule as the row.
            if(((Control)ctrl).Visible!=tmpShowItem) {
                ((Control)ctrl).Visible = tmpShowItem;
            }
            //'
            if(datagridviewrow.Cells[1].ToolTipText!=tooltip) {
                datagridviewrow.Cells[1].ToolTipText = tooltip;
            }
            //'
            if(datagridviewrow.Visible!=tmpShowItem) {
                // The row's visibility is changed only when it differs.
                this.ChangeRowVisibility(datagridviewrow, tmpShowItem);
            }
        }

        /// <summary>
        /// The sender must be a Control whose Tag is its row index. The item assigned to that row
        /// is looked up; if none is found, the event is dropped. Otherwise the control's own event
        /// details are read and raised again as SomethingHasHappened.
        /// </summary>
        private void CustomControl_SomethingHasHappened(
                                            object? sender,
                                            EventArgs e) {
            int intgroupkey = 0;
            propertyGroup? group = null;
            int intitemkey = 0;
            propertyItem? item = null;
            Control dummyControl = ((Control)sender);
            int introwindex = (int)dummyControl.Tag;
            bool found = false;
            foreach(KeyValuePair<int, propertyGroup> tmpgroup in this.Groups) {
                foreach(KeyValuePair<int, propertyItem> tmpitem in tmpgroup.Value.ItemDictionary) {
                    if(tmpitem.Value.Getassignedrowindex()==introwindex) {
                        intgroupkey = tmpgroup.Key;
                        group = tmpgroup.Value;
                        intitemkey = tmpitem.Key;
                        item = tmpitem.Value;
                        found = true;
                        break;
                    }
                }
                if(found) {
                    break;
                }
            }
            if(found) {
                ((ICustomPropertyControl)sender).GetLatestEventAttributes(out string? subcontrolname, out string? eventname, out object? newvalue);
                this.OnSomethingHasHappened(
                            intgroupkey,
                            group,
                            intitemkey,
                            item,
                            subcontrolname,
                            eventname,
                            newvalue);
            }
        }

        /// <summary>
        /// Raises nothing while Initialized is false, which covers AddGroups and every ChangeItem.
        /// The details are stored before the event fires so handlers can read them with
        /// GetLatestEventAttributes; a later event overwrites them.
        /// </summary>
        protected virtual void OnSomethingHasHappened(
                                                int groupEnumIndex,
                                                propertyGroup? group,
                                                int itemEnumIndex,
                                                propertyItem? item,
                                                string? subcontrolname,
                                                string? eventname,
                                                object? newvalue) {
            //'
            if(!this.Initialized) {
                return;
            }
            //'
            this.latestEvent_groupEnumIndex = groupEnumIndex;
            this.latestEvent_group = group;
            this.latestEvent_itemEnumIndex = itemEnumIndex;
            this.latestEvent_item = item;
            this.latestEvent_subcontrolname = subcontrolname;
            this.latestEvent_eventname = eventname;
            this.latestEvent_newvalue = newvalue;
            //'
            this.SomethingHasHappened?.Invoke(this, EventArgs.Empty);
        }

        /// <summary>
        /// Returns the details of the most recent event. Before any event, the indices are 0 and
        /// the references are null.
        /// </summary>
        public void GetLatestEventAttributes(out int groupEnumIndex,
                                             out propertyGroup? group,
                                             out int itemEnumIndex,
                                             out propertyItem? item,
                                             out string? subcontrolname,
                                             out string? eventname,
                                             out object? newvalue) {
            groupEnumIndex = this.latestEvent_groupEnumIndex;
            group = this.latestEvent_group;
            itemEnumIndex = this.latestEvent_itemEnumIndex;
            item = this.latestEvent_item;
            subcontrolname = this.latestEvent_subcontrolname;
            eventname = this.latestEvent_eventname;
            newvalue = this.latestEvent_newvalue;
        }

        /// <summary>
        /// Committing as soon as the cell becomes dirty makes a check box toggle or combo selection
        /// raise CellValueChanged immediately, instead of when the cell is left.
        /// </summary>
        private void DataGridView_CurrentCellDirtyStateChanged(object? sender, EventArgs e) {
            if(this.DataGridView.IsCurrentCellDirty) {
                this.DataGridView.CommitEdit(DataGridViewDataErrorContexts.Commit);
            }
        }

        private void DataGridView_CellContentClick(object? sender,
                                                             DataGridViewCellEventArgs e) {
            // Clicks on button-cell content, such as group titles and commands, go to the same
            // handler that the Enter key uses.
            this.CallChangedEvent(e.RowIndex, e.ColumnIndex);
        }

        /// <summary>
        /// Commits any pending edit first. Returns early when the row's Tag is not an int or the
        /// row index is invalid. Only clicks in the value column count: a title row expands or
        /// collapses its group, and a command row raises a Button/Click event.
        /// </summary>
        private void CallChangedEvent(int eventRowIndex, int eventColumnIndex) {
            this.DataGridView.CommitEdit(DataGridViewDataErrorContexts.Commit);
            int intRowIndex = eventRowIndex;
            int intPropertyControlIndex = -1;
            try {
                intPropertyControlIndex = (int)this.DataGridView.Rows[intRowIndex].Tag;
            } catch(Exception ex) {
                return;
            }
            if(eventColumnIndex==1) {
                switch(intPropertyControlIndex) {
                case (int)PROPERTYCONTROL_ITEMTYPE.GROUPTITLE:
                    //' It's a group title.
                    int intFoundGroupKey = -1;
                    foreach(KeyValuePair<int, propertyGroup> keyvalue in this.Groups) {
                        if((keyvalue.Value.PropertyControlAssignedIndex==intRowIndex)) {
                            intFoundGroupKey = keyvalue.Key;
                            break;
                        }
                    }
                    if(intFoundGroupKey>=0) {
                        // Collapse: every row up to the next title is hidden, and each item's
                        // Uivisible is cleared so later Change*Row calls keep it hidden.
                        if(this.Groups[intFoundGroupKey].Uivisible) {
                            //' Turn invisible.
                            for(int intNextRowLoop = (intRowIndex+1); (intNextRowLoop<this.DataGridView.Rows.Count);
                                    intNextRowLoop++) {
                                try {
                                    //' Next until ecounter another group title or reaching the end.
                                    if((int)this.DataGridView.Rows[intNextRowLoop].Tag!=(int)PROPERTYCONTROL_ITEMTYPE.GROUPTITLE) {
                                        //' Turn invisible.
                                        this.ChangeRowVisibility(this.DataGridView.Rows[intNextRowLoop], false);
                                        //' Set property item menu index to not visible.
                                        int tmpgroupkey;
                                        propertyGroup? tmpgroup;
                                        int tmpitemkey;
                                        propertyItem? tmpitem;
                                        if(this.GetItemByRowIndex_UIVisibility_PassedByRef(
                                                        intNextRowLoop,
                                                        out tmpgroupkey,
                                                        out tmpgroup,
                                                        out tmpitemkey,
                                                        out tmpitem)) {
                                            //' Change Value on the Dictionary.
                                            propertyItem auxitem = this.Groups[tmpgroupkey].ItemDictionary[tmpitemkey];
                                            auxitem.Uivisible = false;
                                            this.Groups[tmpgroupkey].ItemDictionary[tmpitemkey] = auxitem;
                                        }
                                        //' Turn explicitly custom controls non visible since in that control type logic "COMMONAL" is based on Enabled property.
                                        foreach(Control tmpcontrol in this.DataGridView.Controls) {
                                            try {
                                                if((tmpcontrol!=null) && (tmpcontrol.Tag!=null) && ((int)tmpcontrol.Tag==intNextRowLoop)) {
                                                    tmpcontrol.Visible = false;
                                                }
                                            } catch(Exception ex) {
                                            }
                                        }
                                    } else {
                                        break;
                                    }
                                } catch(Exception ex) {
                                    break;
                                }
                            }
                            this.Groups[intFoundGroupKey].Uivisible = false;
                        } else {
                            //' Turn visible.
                            for(int intNextRowLoop = (intRowIndex+1); (intNextRowLoop<this.DataGridView.Rows.Count);
                                    intNextRowLoop++) {
                                try {
                                    //' Next until ecounter another group title or reaching the end.
                                    if((int)this.DataGridView.Rows[intNextRowLoop].Tag!=(int)PROPERTYCONTROL_ITEMTYPE.GROUPTITLE) {
                                        //' Get Item visibility UI property to inherit visibility.
                                        int tmpgroupkey;
                                        propertyGroup? tmpgroup;
                                        int tmpitemkey;
                                        propertyItem? tmpitem;
                                        if(this.GetItemByRowIndex_UIVisibility_PassedByRef(
                                                        intNextRowLoop,
                                                        out tmpgroupkey,
                                                        out tmpgroup,
                                                        out tmpitemkey,
                                                        out tmpitem)) {
                                            this.ChangeRowVisibility(this.DataGridView.Rows[intNextRowLoop], tmpitem.Logicallyvisible);
                                            //' Change Value on the Dictionary.
                                            propertyItem auxitem = this.Groups[tmpgroupkey].ItemDictionary[tmpitemkey];
                                            auxitem.Uivisible = true;
                                            this.Groups[tmpgroupkey].ItemDictionary[tmpitemkey] = auxitem;
                                            //' Set custom controls visibility explicitly.
                                            foreach(Control tmpcontrol in this.DataGridView.Controls) {
                                                try {
                                                    if((tmpcontrol!=null) && (tmpcontrol.Tag!=null) && ((int)tmpcontrol.Tag==intNextRowLoop)) {
                                                        tmpcontrol.Visible = tmpitem.Logicallyvisible;
                                                        //'   Relocate control upon group visibility change.
                                                        tmpcontrol.Location = this.DataGridView.GetCellDisplayRectangle(1, intNextRowLoop, true).Location;
                                                        tmpcontrol.Size = this.DataGridView.GetCellDisplayRectangle(1, intNextRowLoop, true).Size;
                                                    }
                                                } catch(Exception ex) {
                                                }
                                            }
                                        }
                                    } else {
                                        break;
                                    }
                                } catch(Exception ex) {
                                    break;
                                }
                            }
                            // The flag is set after the loop. CellPainting reads it to choose the
                            // up or down arrow, and CheckGroupVisibility reads it to keep a
                            // collapsed group's title visible.
                            this.Groups[intFoundGroupKey].Uivisible = true;
                        }
                        this.SetControlsLocation();
                    }
                    break;
                case (int)PROPERTYCONTROL_ITEMTYPE.COMMAND:
                    //' Get Item visibility UI property to inherit visibility.
                    propertyGroup? fgrp;
                    int fkey;
                    propertyItem? fitem;
                    if(this.GetItemByRowIndex_UIVisibility_PassedByRef(
                                intRowIndex,
                                out int tmpgroupkey1,
                                out fgrp,
                                out fkey,
                                out fitem)) {
                        // A disabled command item raises nothing, whether the click came from the
                        // mouse or from Enter.
                        if(fitem.Enabled) {
                            //' Check current item found.
                            this.OnSomethingHasHappened(tmpgroupkey1, fgrp, fkey, fitem, "Button", "Click", null);
                        }
                    }
                    break;
                }
            }
        }

        private void DataGridView_CellMouseClick(
                                object? sender,
                                DataGridViewCellMouseEventArgs e) {
        }

        /// <summary>
        /// Fires for programmatic writes too, which is why ChangeItem holds Initialized false.
        /// Header-row changes (row -1) and changes outside the value column are ignored. Check
        /// boxes and combos raise SomethingHasHappened at once, and combo values go through
        /// NotNullString.
        /// </summary>
        private void DataGridView_CellValueChanged(object? sender, DataGridViewCellEventArgs e) {
            int intRowIndex = e.RowIndex;
            int intPropertyControlIndex = -1;
            if(intRowIndex==-1) {
                return;
            }
            try {
                intPropertyControlIndex = (int)this.DataGridView.Rows[intRowIndex].Tag;
            } catch(Exception ex) {
                return;
            }
            if(e.ColumnIndex!=1) {
                return;
            }
            switch(intPropertyControlIndex) {
            case (int)PROPERTYCONTROL_ITEMTYPE.TRUEFALSECHECKBOX:
                DataGridViewCheckBoxCell currentcell = (DataGridViewCheckBoxCell)this.DataGridView.Rows[intRowIndex].Cells[1];
                //'
                int intFoundGroupKey;
                propertyGroup? grp;
                int intitemkey;
                propertyItem? item;
                if(this.GetItemByRowIndex_UIVisibility_PassedByRef(
                                    intRowIndex,
                                    out intFoundGroupKey,
                                    out grp,
                                    out intitemkey,
                                    out item)) {
                    //'
                    this.OnSomethingHasHappened(
                            intFoundGroupKey,
                            grp,
                            intitemkey,
                            item,
                            "CheckBox",
                            "ValueChanged",
                            currentcell.Value);
                }
                break;
            case (int)PROPERTYCONTROL_ITEMTYPE.THREESTATECHECKBOX:
                DataGridViewCheckBoxCell fcell = (DataGridViewCheckBoxCell)this.DataGridView.Rows[intRowIndex].Cells[1];
                //'
                int typecode;
                propertyGroup? fgroup;
                int fKey;
                propertyItem? fitem;
                if(this.GetItemByRowIndex_UIVisibility_PassedByRef(
                                    intRowIndex,
                                    out typecode,
                                    out fgroup,
                                    out fKey,
                                    out fitem)) {
                    //'
                    this.OnSomethingHasHappened(typecode,
                            fgroup,
                            fKey,
                            fitem,
                            "CheckBox",
                            "ValueChanged",
                            fcell.Value);
                }
                break;
            case (int)PROPERTYCONTROL_ITEMTYPE.COMBOBOX_WITH_STRING_ITEMS:
                DataGridViewComboBoxCell comboboxcell = (DataGridViewComboBoxCell)this.DataGridView.Rows[intRowIndex].Cells[1];
                //'
                int intGroupFoundKey;
                propertyGroup? group;
                int intItemFoundKey;
                propertyItem? item1;
                if(this.GetItemByRowIndex_UIVisibility_PassedByRef(
                                    intRowIndex,
                                    out intGroupFoundKey,
                                    out group,
                                    out intItemFoundKey,
                                    out item1)) {
                    //'
                    this.OnSomethingHasHappened(
                            intGroupFoundKey,
                            group,
                            intItemFoundKey,
                            item1,
                            "ComboBox",
                            "ValueChanged",
                            ObjectUtilities.NotNullString(comboboxcell.Value));
                }
                break;
            // Text rows raise no event here. Only the row header is marked: bold Navy when the
            // cell differs from the stored value, bold Red when a range is set and the number is
            // outside it. With Minimum 0 and Maximum 10, "5" gives Navy, "12" gives Red, and text
            // equal to the stored value returns to regular.
            case (int)PROPERTYCONTROL_ITEMTYPE.TEXT:
            case (int)PROPERTYCONTROL_ITEMTYPE.MULTILINETEXT:
                DataGridViewTextBoxCell txtboxcell = (DataGridViewTextBoxCell)this.DataGridView.Rows[intRowIndex].Cells[1];
                //'
                int intgroup;
                propertyGroup? fGroup;
                int intitemKey;
                propertyItem? fItem;
                if(this.GetItemByRowIndex_UIVisibility_PassedByRef(
                                    intRowIndex,
                                    out intgroup,
                                    out fGroup,
                                    out intitemKey,
                                    out fItem)) {
                    //'
                    if(Convert.ToString(fItem.getValue())==Convert.ToString(txtboxcell.Value)) {
                        this.SetHeaderFontStyle(this.DataGridView.Rows[intRowIndex], FontStyle.Regular);
                        this.DataGridView.Rows[intRowIndex].HeaderCell.Style.ForeColor = this.DataGridView.DefaultCellStyle.ForeColor;
                    } else {
                        //'
                        Color headercolor = Color.Navy;
                        if(!Double.IsNaN(fItem.Minimum) && !Double.IsNaN(fItem.Maximum)) {
                            // Text that does not parse counts as 0, so "abc" with a Minimum of 1
                            // turns the header red.
                            double val = this.ConvertStringToDouble(Convert.ToString(txtboxcell.Value));
                            if(val<fItem.Minimum || val>fItem.Maximum) {
                                headercolor = Color.Red;
                            }
                        }
                        //'
                        this.SetHeaderFontStyle(this.DataGridView.Rows[intRowIndex], FontStyle.Bold);
                        this.DataGridView.Rows[intRowIndex].HeaderCell.Style.ForeColor = headercolor;
                        //'
                    }
                }
                break;
            }
        }

        /// <summary>
        /// Gives the row header a font of the requested style, reusing the current one when it
        /// already has that style and releasing the one it replaces.
        /// </summary>
        private void SetHeaderFontStyle(DataGridViewRow row, FontStyle style) {
            Font? oldFont = row.HeaderCell.Style.Font;
            // Returns early when the style already matches, so no new Font is created or disposed.
            if(oldFont!=null && oldFont.Style==style) {
                return;
            }
            row.HeaderCell.Style.Font = new Font(this.DataGridView.DefaultCellStyle.Font, style);
            oldFont?.Dispose();
        }

        /// <summary>
        /// Commas become dots before an invariant-culture parse, so "1,5" reads as 1.5. "1.234,5"
        /// becomes "1.234.5", which does not parse and gives 0. null and "" also give 0.
        /// </summary>
        private double ConvertStringToDouble(string? inputValue) {
            //'
            if(inputValue==null) {
                return 0;
            }
            //'
            inputValue = inputValue.Replace(",", ".");
            double i = 0;
            if(inputValue=="") {
                i = 0;
            } else {
                try {
                    // When TryParse fails it sets i to 0 and returns false; the result is
                    // discarded because 0 is the wanted fallback.
                    _ = Double.TryParse(inputValue, System.Globalization.NumberStyles.Float, System.Globalization.CultureInfo.InvariantCulture, out i);
                } catch(Exception ex) {
                    i = 0;
                }
            }
            //'
            return i;
        }

        /// <summary>
        /// When editing ends, the text rules run: clamping to the range and raising the change
        /// event.
        /// </summary>
        private void DataGridView_CellEndEdit(object? sender, DataGridViewCellEventArgs e) {
            this.DataGridViewTextCellBecameVisible(e.ColumnIndex, e.RowIndex);
        }

        private void DataGridView_CellLeave(object? sender,
                                                         DataGridViewCellEventArgs e) {
        }

        /// <summary>
        /// Used after an edit ends and after cut, paste and the multi-line editor. For a text row
        /// it resets the header, clamps the value to the item's range and raises
        /// TextBox/ValueChanged only if the cell now differs from the stored value. Returns early
        /// for rows whose Tag is not an int.
        /// </summary>
        private void DataGridViewTextCellBecameVisible(int intColumnIndex, int intRowIndex) {
            //'
            int intPropertyControlIndex = -1;
            try {
                intPropertyControlIndex = (int)this.DataGridView.Rows[intRowIndex].Tag;
            } catch(Exception ex) {
                return;
            }
            if(intColumnIndex!=1) {
                return;
            }
            switch(intPropertyControlIndex) {
            case (int)PROPERTYCONTROL_ITEMTYPE.TEXT:
            case (int)PROPERTYCONTROL_ITEMTYPE.MULTILINETEXT:
                bool found = false;
                DataGridViewTextBoxCell ObjDataGridViewTextBoxCell = (DataGridViewTextBoxCell)this.DataGridView.Rows[intRowIndex].Cells[1];
                foreach(KeyValuePair<int, propertyGroup> tmpgroup in this.Groups) {
                    foreach(KeyValuePair<int, propertyItem> tmpitem in tmpgroup.Value.ItemDictionary) {
                        if(tmpitem.Value.Getassignedrowindex()==intRowIndex) {
                            this.SetHeaderFontStyle(this.DataGridView.Rows[intRowIndex], FontStyle.Regular);
                            this.DataGridView.Rows[intRowIndex].HeaderCell.Style.ForeColor = this.DataGridView.DefaultCellStyle.ForeColor;
                            //'
                            if(!Double.IsNaN(tmpitem.Value.Minimum) && !Double.IsNaN(tmpitem.Value.Maximum)) {
                                double val = this.ConvertStringToDouble(Convert.ToString(ObjDataGridViewTextBoxCell.Value));
                                if(val<tmpitem.Value.Minimum) {
                                    ObjDataGridViewTextBoxCell.Value = tmpitem.Value.Minimum.ToString("R");
                                }
                                if(val>tmpitem.Value.Maximum) {
                                    ObjDataGridViewTextBoxCell.Value = tmpitem.Value.Maximum.ToString("R");
                                }
                            }
                            //'
                            if(Convert.ToString(tmpitem.Value.getValue())!=Convert.ToString(ObjDataGridViewTextBoxCell.Value)) {
                                this.OnSomethingHasHappened(tmpgroup.Key,
                                        tmpgroup.Value,
                                        tmpitem.Key,
                                        tmpitem.Value,
                                        "TextBox",
                                        "ValueChanged",
                                        ObjDataGridViewTextBoxCell.Value);
                            }
                            found = true;
                            break;
                        }
                    }
                    if(found) {
                        break;
                    }
                }
                break;
            }
        }

        /// <summary>
        /// Public way to re-run the same layout pass that the timer performs, for callers that
        /// change custom controls.
        /// </summary>
        public void PropertyControlRefresh() {
            this.Timer_ZorderRefresh();
            return;
        }

        private void Timer_ZorderRefresh() {
            //' It is used after some control like buttons cahnge text on the fly.
            //' Reset custom row lines.
            this.SetControlsLocation();
            return;
        }

        /// <summary>
        /// Scrolling hides every child control of the grid. The next timer tick, at most 250 ms
        /// later, shows the custom controls again at their new cell positions.
        /// </summary>
        private void DataGridView_Scroll(object? sender, ScrollEventArgs e) {
            this.ResetCustomControlsZorder();
            return;
        }

        /// <summary>
        /// Ticks keep custom controls lined up with their cells after scrolling, resizing or row
        /// changes.
        /// </summary>
        private void timer_Tick(object? sender, EventArgs e) {
            //' Repetitive Reset for custom rows lines.
            this.Timer_ZorderRefresh();
        }

        /// <summary>
        /// Does nothing while the control is not visible. Otherwise it first raises too-short rows
        /// to the template height, then places, sizes and shows or hides each tagged child control.
        /// </summary>
        private void SetControlsLocation() {
            if(this.Visible==false) {
                return;
            }
            foreach(DataGridViewRow tmprow in this.DataGridView.Rows) {
                //' Other condition for wrong height ; if was visible height is 0.
                if((tmprow.Visible) && tmprow.Height>0 && tmprow.Height<this.DataGridView.RowTemplate.Height) {
                    tmprow.Height = this.DataGridView.RowTemplate.Height;
                }
            }
            //'
            foreach(Control tmpcontrol in this.DataGridView.Controls) {
                int rowindex = -1;
                // Only controls with a Tag are considered. A Tag that is not an int throws at the
                // cast, and the catch skips that control.
                if(tmpcontrol.Tag!=null) {
                    try {
                        //' It's one of the custom controls embedded in control.
                        rowindex = (int)tmpcontrol.Tag;
                        bool found = false;
                        foreach(KeyValuePair<int, propertyGroup> tmpgroup in this.Groups) {
                            foreach(KeyValuePair<int, propertyItem> tmpitem in tmpgroup.Value.ItemDictionary) {
                                if(tmpitem.Value.Getassignedrowindex()==rowindex) {
                                    found = true;
                                    //'
                                    if(tmpitem.Value.PropertyItemType!=PROPERTYCONTROL_ITEMTYPE.CUSTOM) {
                                        //' It's not a Custom one. Continue the search in the collection.
                                        break;
                                    } else {
                                        // A control is shown only when its item is logically
                                        // visible and its group is expanded. It is then moved to
                                        // the cell's display position and given the cell's size.
                                        if(tmpitem.Value.Logicallyvisible && tmpitem.Value.Uivisible) {
                                            //' Check relocation.
                                            Point tmpcontrollocation = this.DataGridView.GetCellDisplayRectangle(1, rowindex, true).Location;
                                            if(tmpcontrol.Location.X!=tmpcontrollocation.X || tmpcontrol.Location.Y!=tmpcontrollocation.Y) {
                                                tmpcontrol.Location = tmpcontrollocation;
                                            }
                                            //' Check Resizing.
                                            Size tmpcontrolsize = this.DataGridView.Rows[rowindex].Cells[1].Size;
                                            if(tmpcontrol.Width!=tmpcontrolsize.Width || tmpcontrol.Height!=tmpcontrolsize.Height) {
                                                tmpcontrol.Size = tmpcontrolsize;
                                            }
                                            //'
                                            if(tmpcontrollocation.X!=0) {
                                                if(!tmpcontrol.Visible) {
                                                    try {
                                                        tmpcontrol.Visible = true;
                                                    } catch(Exception ex) {
                                                    }
                                                }
                                            } else {
                                                try {
                                                    tmpcontrol.Visible = false;
                                                } catch(Exception ex) {
                                                }
                                            }
                                        } else {
                                            //' Turn control visibility off.
                                            if(tmpcontrol.Visible) {
                                                try {
                                                    tmpcontrol.Visible = false;
                                                } catch(Exception ex) {
                                                }
                                            }
                                        }
                                        break;
                                    }
                                }
                            }
                            if(found) {
                                break;
                            }
                        }
                    } catch(Exception ex) {
                    }
                }
            }
        }

        /// <summary>
        /// Hides every direct child of the grid, not only the tagged custom controls. Exceptions
        /// from individual controls are ignored.
        /// </summary>
        private void ResetCustomControlsZorder() {
            //' Set all custom controls non visibile.
            foreach(Control tmpcontrol in this.DataGridView.Controls) {
                try {
                    tmpcontrol.Visible = false;
                } catch(Exception ex) {
                }
            }
        }

        /// <summary>
        /// The grid reuses its editing controls. A combo box is set up once, marked by setting its
        /// Tag to true: owner drawing, list-only selection and the DrawItem handler. A text editor
        /// in a wrapping cell becomes multi-line with scroll bars.
        /// </summary>
        private void DataGridView_EditingControlShowing(
                    object? sender,
                    DataGridViewEditingControlShowingEventArgs e) {
            //' Editing control handle -- None for buttons or non editables fields.
            //'
            if(e.Control.GetType()==typeof(DataGridViewComboBoxEditingControl)) {
                //'
                ComboBox? DataGridViewCombo = e.Control as ComboBox;
                if(DataGridViewCombo!=null) {
                    if(DataGridViewCombo.Tag==null) {
                        DataGridViewCombo.Tag = true;
                        DataGridViewCombo.DrawMode = DrawMode.OwnerDrawFixed;
                        DataGridViewCombo.DropDownStyle = ComboBoxStyle.DropDownList;
                        DataGridViewCombo.DrawItem += this.DataGridViewCombo_DrawItem;
                    }
                }
            } else {
                if(e.Control.GetType()==typeof(DataGridViewTextBoxEditingControl)) {
                    //'
                    if(e.CellStyle.WrapMode==DataGridViewTriState.True) {
                        TextBox DataGridTextBox = (TextBox)e.Control;
                        DataGridTextBox.Multiline = true;
                        DataGridTextBox.ScrollBars = ScrollBars.Both;
                    }
                }
            }
            // The cell under the pointer is recorded before the editing control's menu is chosen.
            this.GetMouseOverCell();
            //'
            //'
            if(e.Control!=null) {
                this.AssignContextMenuToCurrentEditableControl(e.Control);
            }
        }

        /// <summary>
        /// Chooses the menu from the cell under the pointer, not the current cell. An empty
        /// ContextMenu is assigned when the cell does not qualify, so that editing control offers
        /// no menu items; otherwise it gets cmMenuIntrarow.
        /// </summary>
        private void AssignContextMenuToCurrentEditableControl(Control visibiblecontrol) {
            //'
            this.GetMouseOverCell();
            //'
            int currentRowIndex = this.innerMenuMouseOverRowIndex;
            if(currentRowIndex<0 || currentRowIndex>=this.DataGridView.Rows.Count) {
                return;
            }
            int propertyControlIndex = -1;
            try {
                propertyControlIndex = (int)this.DataGridView.Rows[currentRowIndex].Tag;
            } catch(Exception ex) {
                visibiblecontrol.ContextMenu = new ContextMenu();
                return;
            }
            if(this.innerMenuMouseOverColumnIndex!=1) {
                visibiblecontrol.ContextMenu = new ContextMenu();
                return;
            }
            //'
            if(!this.AssignComboBoxContextMenu(propertyControlIndex, currentRowIndex)) {
                visibiblecontrol.ContextMenu = new ContextMenu();
                return;
            }
            //'
            visibiblecontrol.ContextMenu = this.cmMenuIntrarow;
        }

        /// <summary>
        /// Draws each combo item centred, in the combo's fore colour, or in HighlightText when
        /// selected. An index of -1, meaning no item, gets only the background.
        /// </summary>
        private void DataGridViewCombo_DrawItem(object? sender,
                                                       System.Windows.Forms.DrawItemEventArgs e) {
            //' ComboBox fix back and foreground colors for element item
            ComboBox? comboBox = sender as ComboBox;
            //'
            if(comboBox!=null) {
                //'
                //' Draw the default background
                e.DrawBackground();
                //' The ComboBox is bound to a string array, so the item is a string
                if(e.Index>=0) {
                    using StringFormat stringFormat = new StringFormat();
                    stringFormat.LineAlignment = StringAlignment.Center;
                    stringFormat.Alignment = StringAlignment.Center;
                    using SolidBrush foreBrush = new SolidBrush(comboBox.ForeColor);
                    // Only foreBrush is created here, so only it sits in a using. The
                    // SystemBrushes brush is shared by the system and is not disposed.
                    SolidBrush brush = foreBrush;
                    //'
                    if((e.State & DrawItemState.Selected)==DrawItemState.Selected) {
                        brush = (SolidBrush)SystemBrushes.HighlightText;
                    }
                    e.Graphics.DrawString(comboBox.Items[e.Index].ToString(),
                                                    comboBox.Font,
                                                    brush,
                                                    e.Bounds,
                                                    stringFormat);
                }
            }
        }

        /// <summary>
        /// Enter is always suppressed, so the grid never acts on the key itself. On a group title
        /// or command row, Enter does what a click on the value cell does.
        /// </summary>
        private void DataGridView_KeyDown(object? sender,
                                                       KeyEventArgs e) {
            //' Handles enter key to show combobox
            if(e.KeyCode==Keys.Return) {
                e.SuppressKeyPress = true;
                //' Check current item found.
                if((this.DataGridView.CurrentRow!=null)) {
                    PROPERTYCONTROL_ITEMTYPE iType = PROPERTYCONTROL_ITEMTYPE.LABEL;
                    try {
                        iType = (PROPERTYCONTROL_ITEMTYPE)this.DataGridView.CurrentRow.Tag;
                    } catch(Exception ex) {
                        return;
                    }
                    if(((int)iType==(int)PROPERTYCONTROL_ITEMTYPE.GROUPTITLE || iType==PROPERTYCONTROL_ITEMTYPE.COMMAND)) {
                        this.CallChangedEvent(this.DataGridView.CurrentRow.Index, 1);
                    }
                }
            }
        }

        /// <summary>
        /// Returns early for rows whose Tag cannot be cast, including the header row at index -1.
        /// Only the value cell of a known group title is custom-painted.
        /// </summary>
        private void DataGridView_CellPainting(
                        object? sender,
                        DataGridViewCellPaintingEventArgs e) {
            int rowIndex = e.RowIndex;
            PROPERTYCONTROL_ITEMTYPE iType = PROPERTYCONTROL_ITEMTYPE.LABEL;
            try {
                iType = (PROPERTYCONTROL_ITEMTYPE)this.DataGridView.Rows[rowIndex].Tag;
            } catch(Exception ex) {
                return;
            }
            if(e.ColumnIndex!=1) {
                return;
            }
            //'
            if((int)iType==(int)PROPERTYCONTROL_ITEMTYPE.GROUPTITLE) {
                //' Paint group title collapse minimize with "+" "-" sign, so it's perceived as a button.
                //' Find group, and see if it is visible.
                int key = -1;
                foreach(KeyValuePair<int, propertyGroup> tmpgroup in this.Groups) {
                    if(tmpgroup.Value.PropertyControlAssignedIndex==rowIndex) {
                        key = tmpgroup.Key;
                        break;
                    }
                }
                if(key>-1) {
                    // The normal cell is painted first, and the arrow image is drawn over it.
                    e.Paint(e.CellBounds, DataGridViewPaintParts.All);
                    //'
                    var plusImage = Properties.Resources.ArrowsDown;
                    var minusImage = Properties.Resources.ArrowsUp;
                    //'
                    Image signImage;
                    // ArrowsUp is used for an expanded, visible group and ArrowsDown otherwise.
                    // The image is centred vertically and placed 1.5 image widths from the cell's
                    // right edge. For a cell ending at 480 px and a 16 px image, that is x = 456.
                    if(this.Groups[key].Logicallyisible && this.Groups[key].Uivisible) {
                        //' later  "-"
                        signImage = minusImage;
                    } else {
                        //' later  "+"
                        signImage = plusImage;
                    }
                    int signWidth = signImage.Width;
                    int signHeight = signImage.Height;
                    //'
                    int posX = e.CellBounds.Right - (int)(signWidth * 1.5);
                    int posY = e.CellBounds.Top + ((e.CellBounds.Height - signHeight) / 2);
                    e.Graphics.DrawImage(signImage, new Rectangle(posX, posY, signWidth, signHeight));
                    //'
                    e.Handled = true;
                }
            }
        }

        /// <summary>
        /// Returns the first item whose assigned row equals rowindex, with its group. On a miss it
        /// returns false with -1 and null, which is always the case for group title rows. When it
        /// returns true, item and group are set.
        /// </summary>
        private bool GetItemByRowIndex_UIVisibility_PassedByRef(
                                    int rowindex,
                                    out int groupEnumIndex,
                                    out propertyGroup? group,
                                    out int itemEnumIndex,
                                    out propertyItem? item) {
            //'
            bool found = false;
            groupEnumIndex = -1;
            group = null;
            itemEnumIndex = -1;
            item = null;
            bool breakfor = false;
            foreach(KeyValuePair<int, propertyGroup> tmpgroup in this.Groups) {
                foreach(KeyValuePair<int, propertyItem> tmpitem in tmpgroup.Value.ItemDictionary) {
                    if(tmpitem.Value.Getassignedrowindex()==rowindex) {
                        found = true;
                        groupEnumIndex = tmpgroup.Key;
                        group = tmpgroup.Value;
						itemEnumIndex = tmpitem.Key;
						item = tmpitem.Value;
						//'
						breakfor = true;
						break;
                    }
                }
                if(breakfor) {
                    break;
                }
            }
            //'
            return found;
        }

        /// <summary>
        /// Before hiding the row that holds the current cell, the current cell is moved to the
        /// first other visible row. The row is hidden only once the current cell has actually left
        /// it. If no other row is visible, the row stays shown. Any exception is ignored.
        /// </summary>
        private void ChangeRowVisibility(DataGridViewRow row, bool v) {
            try {
                //'
                if(v) {
                    row.Visible = true;
                } else {
                    if(row.DataGridView.CurrentCell==null) {
                        row.Visible = false;
                    } else {
                        if(row.Index==row.DataGridView.CurrentCell.RowIndex) {
                            //' Try not to selected the hidden row.
                            foreach(DataGridViewRow tmprow in row.DataGridView.Rows) {
                                if(tmprow.Visible && (tmprow.Index!=row.Index)) {
                                    try {
                                        row.DataGridView.CurrentCell = tmprow.Cells[1];
                                        if(row.Index!=row.DataGridView.CurrentCell.RowIndex) {
                                            row.Visible = false;
                                            break;
                                        }
                                    } catch(Exception ex) {
                                    }
                                }
                            }
                        } else {
                            row.Visible = false;
                        }
                    }
                }
            } catch(Exception ex) {
            }
        }

        /// <summary>
        /// Adds the title label height, when visible, to the heights of all visible rows. A 46 px
        /// title and rows of 24, 24 and 28 px give 122 px; borders and scroll bars are not counted.
        /// </summary>
        public int OverallHeight() {
            int rv = 0;
            if(this.TitleLabel.Visible) {
                rv = rv + this.TitleLabel.Height;
            }
            foreach(DataGridViewRow tmpitem in this.DataGridView.Rows) {
                if(tmpitem.Visible) {
                    rv = rv + tmpitem.Height;
                }
            }
            return rv;
        }

        /// <summary>
        /// Keeps both menus in step. Copy is always shown; cut and paste only when
        /// includeOtherColumns is true. Texts are looked up again each time so the translations
        /// given to Init apply.
        /// </summary>
        private void SetIntrarowContextMenu(bool includeOtherColumns) {
            if(includeOtherColumns) {
                this.toolStripMenuItemCUT.Text = Menu.TranslatedString("CUTCellContents", this.TranslatedString);
                this.toolStripMenuItemCUT.Visible = true;
                this.cmMenuIntrarow.MenuItems[0].Text = Menu.TranslatedString("CUTCellContents", this.TranslatedString);
                this.cmMenuIntrarow.MenuItems[0].Visible = true;
            } else {
                this.toolStripMenuItemCUT.Text = Menu.TranslatedString("CUTCellContents", this.TranslatedString);
                this.toolStripMenuItemCUT.Visible = false;
                this.cmMenuIntrarow.MenuItems[0].Text = Menu.TranslatedString("CUTCellContents", this.TranslatedString);
                this.cmMenuIntrarow.MenuItems[0].Visible = false;
            }
            this.toolStripMenuItemCOPY.Text = Menu.TranslatedString("COPYCellContents", this.TranslatedString);
            this.toolStripMenuItemCOPY.Visible = true;
            this.cmMenuIntrarow.MenuItems[1].Text = Menu.TranslatedString("COPYCellContents", this.TranslatedString);
            this.cmMenuIntrarow.MenuItems[1].Visible = true;
            if(includeOtherColumns) {
                this.toolStripMenuItemPASTE.Text = Menu.TranslatedString("PASTECellContents", this.TranslatedString);
                this.toolStripMenuItemPASTE.Visible = true;
                this.cmMenuIntrarow.MenuItems[2].Text = Menu.TranslatedString("PASTECellContents", this.TranslatedString);
                this.cmMenuIntrarow.MenuItems[2].Visible = true;
            } else {
                this.toolStripMenuItemPASTE.Text = Menu.TranslatedString("PASTECellContents", this.TranslatedString);
                this.toolStripMenuItemPASTE.Visible = false;
                this.cmMenuIntrarow.MenuItems[2].Text = Menu.TranslatedString("PASTECellContents", this.TranslatedString);
                this.cmMenuIntrarow.MenuItems[2].Visible = false;
            }
        }

        /// <summary>
        /// Works on the value cell of the row under the pointer when the menu was prepared. A value
        /// that is not a string counts as "".
        /// </summary>
        private void mnuCUT_Click(object? sender, EventArgs e) {
            DataGridViewCell tmp1 = this.DataGridView.Rows[this.innerMenuMouseOverRowIndex].Cells[1];
            string currentValue = (tmp1.Value as string);
            if(string.IsNullOrEmpty(currentValue)) {
                currentValue = "";
            }
            // Clipboard.SetText rejects an empty string, so an empty cell clears the clipboard
            // instead.
            if(!string.IsNullOrEmpty(currentValue)) {
                Clipboard.SetText(currentValue);
            } else {
                Clipboard.Clear();
            }
            // After the cell is emptied, RefreshEdit shows the new value in any open editor. The
            // end-of-edit logic then applies the range and raises the change event.
            tmp1.Value = "";
            this.DataGridView.RefreshEdit();
            //'
            this.DataGridViewTextCellBecameVisible(1, this.innerMenuMouseOverRowIndex);
            //'
        }

        /// <summary>
        /// Same clipboard handling as cut, but the cell is left unchanged.
        /// </summary>
        private void mnuCOPY_Click(object? sender, EventArgs e) {
            string currentValue = (this.DataGridView.Rows[this.innerMenuMouseOverRowIndex].Cells[1].Value as string);
            if(string.IsNullOrEmpty(currentValue)) {
                currentValue = "";
            }
            if(!string.IsNullOrEmpty(currentValue)) {
                Clipboard.SetText(currentValue);
            } else {
                Clipboard.Clear();
            }
            this.DataGridView.RefreshEdit();
        }

        /// <summary>
        /// Clipboard.GetText returns "" when the clipboard holds no text, so pasting then empties
        /// the cell. The end-of-edit logic runs as for a typed change.
        /// </summary>
        private void mnuPASTE_Click(object? sender, EventArgs e) {
            string tmp1 = Clipboard.GetText();
            this.DataGridView.Rows[this.innerMenuMouseOverRowIndex].Cells[1].Value = tmp1;
            this.DataGridView.RefreshEdit();
            //'
            this.DataGridViewTextCellBecameVisible(1, this.innerMenuMouseOverRowIndex);
            //'
        }

        /// <summary>
        /// With the grid in EditOnEnter mode, making the value cell current on any mouse button
        /// starts editing it. Clicks outside a value cell are ignored.
        /// </summary>
        private void DataGridView_MouseDown(object? sender, MouseEventArgs e) {
            this.GetMouseOverCell();
            if(this.innerMenuMouseOverRowIndex<0 || this.innerMenuMouseOverRowIndex>=this.DataGridView.Rows.Count) {
                return;
            }
            if(this.innerMenuMouseOverColumnIndex!=1) {
                return;
            }
            try {
                this.DataGridView.Rows[this.innerMenuMouseOverRowIndex].Selected = true;
                this.DataGridView.CurrentCell = this.DataGridView.Rows[this.innerMenuMouseOverRowIndex].Cells[this.innerMenuMouseOverColumnIndex];
            } catch(Exception ex) {
            }
        }

        /// <summary>
        /// Converts the screen mouse position to grid coordinates and hit-tests it. A point outside
        /// any cell gives -1, and the row header gives column -1.
        /// </summary>
        private void GetMouseOverCell() {
            Point? position = this.DataGridView.PointToClient(Control.MousePosition);
            DataGridView.HitTestInfo? hittestinfo = this.DataGridView.HitTest(position.Value.X, position.Value.Y);
            this.innerMenuMouseOverRowIndex = hittestinfo.RowIndex;
            this.innerMenuMouseOverColumnIndex = hittestinfo.ColumnIndex;
        }

        /// <summary>
        /// Cancels the grid's menu when the pointer is not on a column-1 cell of a row with an int
        /// Tag, when AssignComboBoxContextMenu rejects the row type, or when the pointer is outside
        /// the rows.
        /// </summary>
        private void ctxCMenu_Opening(object? sender, System.ComponentModel.CancelEventArgs e) {
            this.GetMouseOverCell();
            int currentRowindex = this.innerMenuMouseOverRowIndex;
            if(currentRowindex<0 || currentRowindex>=this.DataGridView.Rows.Count) {
                e.Cancel = true;
                return;
            }
            int propertyControlIndex = -1;
            try {
                propertyControlIndex = (int)this.DataGridView.Rows[currentRowindex].Tag;
            } catch(Exception ex) {
                e.Cancel = true;
                return;
            }
            if(this.innerMenuMouseOverColumnIndex!=1) {
                e.Cancel = true;
                return;
            }
            if(!this.AssignComboBoxContextMenu(propertyControlIndex, currentRowindex)) {
                e.Cancel = true;
            }
        }

        /// <summary>
        /// Prepares the shared cut/copy/paste menus for a row and reports whether to show them.
        /// Text and multi-line rows get the full menu when the item and its group are enabled and
        /// copy only otherwise. Type code 1 gets copy only. Every other type returns false.
        /// </summary>
        private bool AssignComboBoxContextMenu(int intPropertyControlIndex,
                                               int introwindex) {
            bool retval = false;
            if(intPropertyControlIndex!=1) {
                if(intPropertyControlIndex==(int)PROPERTYCONTROL_ITEMTYPE.TEXT || intPropertyControlIndex==(int)PROPERTYCONTROL_ITEMTYPE.MULTILINETEXT) {
                    int intFoundGroupKey;
                    propertyGroup? grp;
                    int intitemkey;
                    propertyItem? item;
                    if(this.GetItemByRowIndex_UIVisibility_PassedByRef(
                                        introwindex,
                                        out intFoundGroupKey,
                                        out grp,
                                        out intitemkey,
                                        out item)) {
                        // Both the item and its group must be enabled, which matches how text rows
                        // are rendered, since ChangeTextRow receives item.Enabled &&
                        // group.Enabled.
                        if(item.Enabled && grp.Enabled) {
                            this.SetIntrarowContextMenu(true);
                        } else {
                            this.SetIntrarowContextMenu(false);
                        }
                        retval = true;
                    }
                }
            } else {
                this.SetIntrarowContextMenu(false);
                retval = true;
            }
            return retval;
        }

        /// <summary>
        /// Only applies to multi-line text rows that still wrap. Accepting the modal editor writes
        /// its text into the cell and runs the same end-of-edit logic as a typed change.
        /// </summary>
        private void DataGridView_CellDoubleClick(object? sender, DataGridViewCellEventArgs e) {
            int intPropertyControlIndex = -1;
            int intRowIndex = e.RowIndex;
            int intColumnIndex = e.ColumnIndex;
            try {
                intPropertyControlIndex = (int)this.DataGridView.Rows[intRowIndex].Tag;
            } catch(Exception ex) {
                return;
            }
            if(intColumnIndex!=1) {
                return;
            }
            if(intPropertyControlIndex==(int)PROPERTYCONTROL_ITEMTYPE.MULTILINETEXT) {
                DataGridViewTextBoxCell currentcell = (DataGridViewTextBoxCell)this.DataGridView.Rows[intRowIndex].Cells[1];
                if(currentcell.Style.WrapMode==DataGridViewTriState.True) {
                    using SimpleEditor ed = new SimpleEditor();
                    ed.TraslateButtonText("Ok", "Cancel");
                    ed.EditorText = ObjectUtilities.NotNullString(currentcell.Value);
                    if(ed.ShowDialog()==DialogResult.OK) {
                        this.DataGridView.Rows[intRowIndex].Cells[1].Value = ed.EditorText;
                        this.DataGridView.RefreshEdit();
                        //'
                        this.DataGridViewTextCellBecameVisible(e.ColumnIndex, e.RowIndex);
                        //'
                    }
                }
            }
        }

        /// <summary>
        /// Having a handler at all stops the grid from showing its default data-error dialog; such
        /// errors are simply dropped.
        /// </summary>
        private void DataGridView_DataError(object? sender, DataGridViewDataErrorEventArgs e) {
        }

        private void DataGridView_RowEnter(object? sender, DataGridViewCellEventArgs e) {
        }

        /// <summary>
        /// The timer is not part of components, so it is stopped and disposed separately. Stopping
        /// it prevents a tick from calling into a control being torn down.
        /// </summary>
        protected override void Dispose(bool disposing) {
            if(disposing && (this.components!=null)) {
                this.components.Dispose();
            }
            if(disposing && (this.timer!=null)) {
                this.timer.Stop();
                this.timer.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// The first grid column is hidden; each row's caption lives in its row header, which is
        /// sized to fit every header. The second column fills the rest. Editing starts when a cell
        /// becomes current, and one full row is selected at a time. The layout's first row holds
        /// the title at an absolute 46 px, which Init scales.
        /// </summary>
        private void InitializeComponent() {
            this.components = new System.ComponentModel.Container();
            DataGridViewCellStyle dataGridViewCellStyle1 = new DataGridViewCellStyle();
            DataGridViewCellStyle dataGridViewCellStyle2 = new DataGridViewCellStyle();
            this.DataGridView = new System.Windows.Forms.DataGridView();
            this.LabelColumn = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.ValuesColumn = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.MainLayout = new System.Windows.Forms.TableLayoutPanel();
            this.TitleLabel = new System.Windows.Forms.Label();
            this.ctxCMenu = new System.Windows.Forms.ContextMenuStrip(this.components);
            this.toolStripMenuItemCUT = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStripMenuItemCOPY = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStripMenuItemPASTE = new System.Windows.Forms.ToolStripMenuItem();
            ((System.ComponentModel.ISupportInitialize)(this.DataGridView)).BeginInit();
            this.MainLayout.SuspendLayout();
            this.ctxCMenu.SuspendLayout();
            this.SuspendLayout();
            // 
            // DataGridView
            // 
            this.DataGridView.AllowUserToAddRows = false;
            this.DataGridView.AllowUserToDeleteRows = false;
            this.DataGridView.AllowUserToResizeColumns = false;
            this.DataGridView.AllowUserToResizeRows = false;
            this.DataGridView.ClipboardCopyMode = System.Windows.Forms.DataGridViewClipboardCopyMode.EnableWithoutHeaderText;
            dataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft;
            dataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Control;
            dataGridViewCellStyle1.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            dataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.WindowText;
            dataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight;
            dataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText;
            dataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.False;
            this.DataGridView.ColumnHeadersDefaultCellStyle = dataGridViewCellStyle1;
            this.DataGridView.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this.DataGridView.ColumnHeadersVisible = false;
            this.DataGridView.Columns.AddRange(new System.Windows.Forms.DataGridViewColumn[] {
            this.LabelColumn,
            this.ValuesColumn});
            dataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft;
            dataGridViewCellStyle2.BackColor = System.Drawing.SystemColors.Window;
            dataGridViewCellStyle2.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            dataGridViewCellStyle2.ForeColor = System.Drawing.SystemColors.ControlText;
            dataGridViewCellStyle2.SelectionBackColor = System.Drawing.SystemColors.Highlight;
            dataGridViewCellStyle2.SelectionForeColor = System.Drawing.SystemColors.HighlightText;
            dataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.True;
            this.DataGridView.DefaultCellStyle = dataGridViewCellStyle2;
            this.DataGridView.Dock = System.Windows.Forms.DockStyle.Fill;
            this.DataGridView.EditMode = System.Windows.Forms.DataGridViewEditMode.EditOnEnter;
            this.DataGridView.EnableHeadersVisualStyles = false;
            this.DataGridView.GridColor = System.Drawing.SystemColors.ControlLight;
            this.DataGridView.Location = new System.Drawing.Point(0, 46);
            this.DataGridView.Margin = new System.Windows.Forms.Padding(0);
            this.DataGridView.MultiSelect = false;
            this.DataGridView.Name = "propertyGrid";
            this.DataGridView.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.AutoSizeToAllHeaders;
            this.DataGridView.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect;
            this.DataGridView.Size = new System.Drawing.Size(492, 432);
            this.DataGridView.TabIndex = 0;
            this.DataGridView.CellContentClick += this.DataGridView_CellContentClick;
            this.DataGridView.CellDoubleClick += this.DataGridView_CellDoubleClick;
            this.DataGridView.CellEndEdit += this.DataGridView_CellEndEdit;
            this.DataGridView.CellLeave += this.DataGridView_CellLeave;
            this.DataGridView.CellMouseClick += this.DataGridView_CellMouseClick;
            this.DataGridView.CellPainting += this.DataGridView_CellPainting;
            this.DataGridView.CellValueChanged += this.DataGridView_CellValueChanged;
            this.DataGridView.CurrentCellDirtyStateChanged += this.DataGridView_CurrentCellDirtyStateChanged;
            this.DataGridView.DataError += this.DataGridView_DataError;
            this.DataGridView.EditingControlShowing += this.DataGridView_EditingControlShowing;
            this.DataGridView.RowEnter += this.DataGridView_RowEnter;
            this.DataGridView.Scroll += this.DataGridView_Scroll;
            this.DataGridView.KeyDown += this.DataGridView_KeyDown;
            this.DataGridView.MouseDown += this.DataGridView_MouseDown;
            // 
            // LabelColumn
            // 
            this.LabelColumn.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCellsExceptHeader;
            this.LabelColumn.HeaderText = "LC";
            this.LabelColumn.MinimumWidth = 8;
            this.LabelColumn.Name = "LabelColumn";
            this.LabelColumn.ReadOnly = true;
            this.LabelColumn.Resizable = System.Windows.Forms.DataGridViewTriState.False;
            this.LabelColumn.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable;
            this.LabelColumn.Visible = false;
            this.LabelColumn.Width = 150;
            // 
            // ValuesColumn
            // 
            this.ValuesColumn.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill;
            this.ValuesColumn.HeaderText = "VC";
            this.ValuesColumn.MinimumWidth = 8;
            this.ValuesColumn.Name = "VC";
            this.ValuesColumn.Resizable = System.Windows.Forms.DataGridViewTriState.False;
            this.ValuesColumn.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable;
            // 
            // MainLayout
            // 
            this.MainLayout.ColumnCount = 1;
            this.MainLayout.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.MainLayout.Controls.Add(this.DataGridView, 0, 1);
            this.MainLayout.Controls.Add(this.TitleLabel, 0, 0);
            this.MainLayout.Dock = System.Windows.Forms.DockStyle.Fill;
            this.MainLayout.Location = new System.Drawing.Point(0, 0);
            this.MainLayout.Margin = new System.Windows.Forms.Padding(4, 5, 4, 5);
            this.MainLayout.Name = "MainLayout";
            this.MainLayout.RowCount = 2;
            this.MainLayout.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 46F));
            this.MainLayout.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.MainLayout.Size = new System.Drawing.Size(492, 478);
            this.MainLayout.TabIndex = 1;
            // 
            // TitleLabel
            // 
            this.TitleLabel.AutoSize = true;
            this.TitleLabel.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(219)))), ((int)(((byte)(234)))), ((int)(((byte)(255)))));
            this.TitleLabel.Dock = System.Windows.Forms.DockStyle.Fill;
            this.TitleLabel.Font = new System.Drawing.Font("Microsoft Sans Serif", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.TitleLabel.ForeColor = System.Drawing.Color.MidnightBlue;
            this.TitleLabel.Location = new System.Drawing.Point(0, 0);
            this.TitleLabel.Margin = new System.Windows.Forms.Padding(0);
            this.TitleLabel.Name = "TitleLabel";
            this.TitleLabel.Size = new System.Drawing.Size(492, 46);
            this.TitleLabel.TabIndex = 1;
            this.TitleLabel.Text = "T";
            this.TitleLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // ctxCMenu
            // 
            this.ctxCMenu.ImageScalingSize = new System.Drawing.Size(24, 24);
            this.ctxCMenu.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.toolStripMenuItemCUT,
            this.toolStripMenuItemCOPY,
            this.toolStripMenuItemPASTE});
            this.ctxCMenu.Name = "myContextMenuStrip";
            this.ctxCMenu.Size = new System.Drawing.Size(134, 100);
            // 
            // toolStripMenuItemCUT
            // 
            this.toolStripMenuItemCUT.Name = "cUTToolStripMenuItem";
            this.toolStripMenuItemCUT.Size = new System.Drawing.Size(133, 32);
            this.toolStripMenuItemCUT.Text = "CUT";
            // 
            // toolStripMenuItemCOPY
            // 
            this.toolStripMenuItemCOPY.Name = "cOPYToolStripMenuItem";
            this.toolStripMenuItemCOPY.Size = new System.Drawing.Size(133, 32);
            this.toolStripMenuItemCOPY.Text = "COPY";
            // 
            // toolStripMenuItemPASTE
            // 
            this.toolStripMenuItemPASTE.Name = "pASTEToolStripMenuItem";
            this.toolStripMenuItemPASTE.Size = new System.Drawing.Size(133, 32);
            this.toolStripMenuItemPASTE.Text = "PASTE";
            // 
            // PropertyControl
            // 
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None;
            this.Controls.Add(this.MainLayout);
            this.DoubleBuffered = true;
            this.Margin = new System.Windows.Forms.Padding(4, 5, 4, 5);
            this.Name = "PropertyControl";
            this.Size = new System.Drawing.Size(492, 478);
            ((System.ComponentModel.ISupportInitialize)(this.DataGridView)).EndInit();
            this.MainLayout.ResumeLayout(false);
            this.MainLayout.PerformLayout();
            this.ctxCMenu.ResumeLayout(false);
            this.ResumeLayout(false);
        }
    }
}
