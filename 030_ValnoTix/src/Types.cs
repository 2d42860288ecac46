/*
 * Holds the plain data that describes rows of a property panel: propertyGroup gathers a titled set
 * of propertyItem entries keyed by int, each propertyItem carries a row's key, kind, value,
 * separate data object, colours, height, numeric bounds, tooltip and error flag, and
 * PROPERTYCONTROL_ITEMTYPE names the row kind. The classes only store state; none of their members
 * validates or reacts to a change, so every rule about these fields lives in the code that reads
 * them. Visibility is split into a logical flag the caller sets and a UI flag that each new group
 * or item starts as true.
 */
namespace ValnoTix
{
    using System;
    using System.Collections.Generic;
    using System.Windows.Forms;
    using System.Drawing;
    using ValnoTix.Properties;

    public static class Types
    {


        //
        // Gruppo di contenuti sulla user interface
        //

        public class propertyGroup
        {
            string m_Description;
            /// <summary>
            /// Never set by the constructor, so it starts at the int default 0, unlike
            /// propertyItem, which starts its index at -1.
            /// </summary>
            int m_PropertyControlAssignedIndex;
            /// <summary>
            /// Kept apart from m_Uivisible: the constructor takes the logical value from the caller
            /// but always starts the UI value as true.
            /// </summary>
            bool m_Logicallyisible;
            bool m_Uivisible;
            bool m_Enabled;
            Dictionary<int, propertyItem> m_itemDictionary;

            //
            // Creatore
            //
            public propertyGroup(string description, Dictionary<int, propertyItem> itemDictionary, bool logicallyvisible = true, bool enabled = true)
            {
                // Stores the caller's dictionary reference itself, so entries the caller adds or
                // removes later show through ItemDictionary, and a null argument leaves
                // ItemDictionary null.
                this.m_itemDictionary = itemDictionary;
                m_Description = description;
                m_Logicallyisible = logicallyvisible;
                m_Enabled = enabled;
                m_Uivisible = true;
            }

            public Dictionary<int, propertyItem> ItemDictionary
            {
                get { return m_itemDictionary; }
                set { m_itemDictionary = value; }
            }

            public string Description
            {
                get { return m_Description; }
                set { m_Description = value; }
            }

            public int PropertyControlAssignedIndex
            {
                get { return m_PropertyControlAssignedIndex; }
                set { m_PropertyControlAssignedIndex = value; }
            }



            public bool Logicallyisible
            {
                get { return m_Logicallyisible; }
                set { m_Logicallyisible = value; }
            }

            public bool Uivisible
            {
                get { return m_Uivisible; }
                set { m_Uivisible = value; }
            }

            public bool Enabled
            {
                get { return m_Enabled; }
                set { m_Enabled = value; }
            }
        }


        //
        // Gruppi di propriet¡ che puo' essere mostrata all'utente
        //
        public class propertyItem
        {
            String m_PropertyKey;
            PROPERTYCONTROL_ITEMTYPE m_PropertyType;
            Int32 m_PropertyControlAssignedIndex;
            Control m_Control;
            String m_Description;
            /// <summary>
            /// m_PropertyValue is the row's own value; m_PropertyValues is a separate object,
            /// reached through PropertyValues and GetDataObject; both are null unless passed.
            /// </summary>
            Object m_PropertyValue;
            Object m_PropertyValues;

            bool m_Enabled;
            bool m_Logicallyvisible;
            bool m_Uivisible;

            /// <summary>
            /// Both colours are Color.Empty when the caller passes none, and Color.IsEmpty tells
            /// that case apart from any real colour.
            /// </summary>
            private Color m_Backgroundcolor;
            private Color m_Foregroundcolor;
            /// <summary>
            /// -1 when the caller passes no height.
            /// </summary>
            private int m_CustomHeight;

            // Proprietà aggiunte in quanto alcuni controlli di tipo
            // Numeric avevano i max/min non solo null ma anche NotANumber che mandava error
            private double m_Minimum;
            private double m_Maximum;

            // Il testo del tooltip
            private string m_tooltip;

            // Per mostrare tutti i campi in errore (in rosso) contemporaneamente.
            private bool m_isInError;

            // Indica se gli elementi del combo vanno ordinati
            private bool m_DoSortComboItems;


            //
            // Creatore
            //
            public propertyItem(String name, String description, PROPERTYCONTROL_ITEMTYPE pcit, Control customControl, Object value = null,
                Object values = null, bool enabled = true, bool visible = true, Color foregroundColor = default, Color backgroundColor = default, int customHeight = -1, double minimum = double.NaN, double maximum = double.NaN, string tooltip = "", bool isInError = false, bool doSortComboItems = false)
            {
                m_PropertyKey = name;
                m_Description = description;
                m_PropertyType = pcit;
                m_Control = customControl;
                m_PropertyValue = value;
                m_PropertyValues = values;
                m_Enabled = enabled;
                m_Logicallyvisible = visible;
                m_Foregroundcolor = foregroundColor;
                m_Backgroundcolor = backgroundColor;
                m_CustomHeight = customHeight;
                m_Minimum = minimum;
                m_Maximum = maximum;
                m_tooltip = tooltip;
                m_isInError = isInError;
                m_DoSortComboItems = doSortComboItems;
                m_Uivisible = true;
                // -1 marks an item with no control row assigned yet; SetassignedControlIndex or
                // the internal property replaces it.
                m_PropertyControlAssignedIndex = -1;
            }

            /// <summary>
            /// Read-only: the key given to the constructor cannot change afterwards, while every
            /// other field has a setter.
            /// </summary>
            public String Name
            {
                get { return m_PropertyKey; }
            }

            public bool Enabled
            {
                get { return m_Enabled; }
                set { m_Enabled = value; }
            }

            public bool Logicallyvisible
            {
                get { return m_Logicallyvisible; }
                set { m_Logicallyvisible = value; }
            }

            public bool Uivisible
            {
                get { return m_Uivisible; }
                set { m_Uivisible = value; }
            }

            public Color Backgroundcolor
            {
                get { return m_Backgroundcolor; }
                set { m_Backgroundcolor = value; }
            }

            public Color Foregroundcolor
            {
                get { return m_Foregroundcolor; }
                set { m_Foregroundcolor = value; }
            }


            // I custom Height dei controlli adibiti al'inserimento
            public int CustomHeight
            {
                get { return m_CustomHeight; }
                set { m_CustomHeight = value; }
            }

            /// <summary>
            /// Internal, so only this assembly sees it; the public pair Getassignedrowindex and
            /// SetassignedControlIndex reads and writes the same field.
            /// </summary>
            internal Int32 PropertyControlAssignedIndex
            {
                get { return m_PropertyControlAssignedIndex; }
                set { m_PropertyControlAssignedIndex = value; }
            }

            public PROPERTYCONTROL_ITEMTYPE PropertyItemType
            {
                get { return m_PropertyType; }
                set { m_PropertyType = value; }
            }

            internal String Description
            {
                get { return m_Description; }
                set { m_Description = value; }
            }

            internal Control Control
            {
                get { return m_Control; }
                set { m_Control = value; }
            }

            internal Object PropertyValue
            {
                get { return m_PropertyValue; }
                set { m_PropertyValue = value; }
            }

            internal Object PropertyValues
            {
                get { return m_PropertyValues; }
                set { m_PropertyValues = value; }
            }

            /// <summary>
            /// NaN when not passed; NaN is unequal even to itself, so double.IsNaN is the way to
            /// tell an unset bound from a real one.
            /// </summary>
            public double Minimum
            {
                get { return m_Minimum; }
                set { m_Minimum = value; }
            }

            public double Maximum
            {
                get { return m_Maximum; }
                set { m_Maximum = value; }
            }

            public string Tooltip
            {
                get { return m_tooltip; }
                set { m_tooltip = value; }
            }

            public bool IsInError
            {
                get { return m_isInError; }
                set { m_isInError = value; }
            }

            public bool DoSortComboItems
            {
                get { return m_DoSortComboItems; }
                set { m_DoSortComboItems = value; }
            }

            // The accessors PropertyControl reads and writes the item through.
            public Object getValue() { return m_PropertyValue; }
            /// <summary>
            /// Each get/set method here shares its field with a property above, for example
            /// setValue(x) followed by reading PropertyValue returns x.
            /// </summary>
            public void setValue(Object value) { m_PropertyValue = value; }
            public String getDescription() { return m_Description; }
            public Control getCustomControl() { return m_Control; }
            public void SetCustomControl(Control control) { m_Control = control; }
            public Object GetDataObject() { return m_PropertyValues; }
            public void SetDataObject(Object values) { m_PropertyValues = values; }
            public Int32 Getassignedrowindex() { return m_PropertyControlAssignedIndex; }
            public void SetassignedControlIndex(Int32 index) { m_PropertyControlAssignedIndex = index; }

        }

        /// <summary>
        /// Pairs a display name with an int code; ToString returns Name, so a list control that
        /// draws items through ToString shows the name while Code travels with the selected object.
        /// </summary>
        public class ComboBoxCellTaggedItem
        {
            public string Name { get; set; }
            public int Code { get; set; }

            public ComboBoxCellTaggedItem(string sInName, int inCode)
            {
                this.Name = sInName;
                this.Code = inCode;
            }

            public override string ToString()
            {
                return Name;
            }
        }


        //
        // I Tipi di Proprieta' ritornati
        //

        public enum PROPERTYCONTROL_ITEMTYPE : int
        {
            /// <summary>
            /// Implicit values: GROUPTITLE 0, LABEL 1, TEXT 2, MULTILINETEXT 3, TRUEFALSECHECKBOX
            /// 4, THREESTATECHECKBOX 5, COMBOBOX_WITH_STRING_ITEMS 6; 7 has no name, because
            /// COMMAND is pinned to 8 and CUSTOM follows as 9.
            /// </summary>
            GROUPTITLE,
            LABEL,
            TEXT,
            MULTILINETEXT,
            TRUEFALSECHECKBOX,
            THREESTATECHECKBOX,
            COMBOBOX_WITH_STRING_ITEMS,
            COMMAND = 8,
            CUSTOM,
            // The device editor's (020) names of the same row kinds.
            edittext_read_only = LABEL, StaticString = LABEL, SECTION_TITLE = LABEL,
            /// <summary>
            /// Every alias equals one base member, for example NumericTextBox is 3 like
            /// MULTILINETEXT, so a switch treats it as multiline text, two aliases of one value
            /// cannot both be case labels in the same switch, and Enum.ToString may print either
            /// name for that value.
            /// </summary>
            edit = TEXT, StringValue = TEXT, STANDARD_TEXT = TEXT, TEXT_BOX = TEXT, TextBox = TEXT, HexadecimalValue = TEXT, SHOW_LABEL = TEXT,
            TEXT_LARGE = MULTILINETEXT, DescriptionTextBox = MULTILINETEXT, OPEN_DIALOGX_NOTES = MULTILINETEXT, NumericTextBox = MULTILINETEXT,
            CheckBox = TRUEFALSECHECKBOX, CheckEdit = TRUEFALSECHECKBOX, CheckedComboBoxValue = TRUEFALSECHECKBOX, EditableFlag = TRUEFALSECHECKBOX, STANDARD_LOGIC = TRUEFALSECHECKBOX, comboBoxBoleano = TRUEFALSECHECKBOX,
            ComboBox = COMBOBOX_WITH_STRING_ITEMS, comboBoxString = COMBOBOX_WITH_STRING_ITEMS, ValueInList = COMBOBOX_WITH_STRING_ITEMS, OPTION_COMBO_TEXT = COMBOBOX_WITH_STRING_ITEMS, EditableStaticStringList = COMBOBOX_WITH_STRING_ITEMS,
            Button = CUSTOM, ButtonEdit = CUSTOM, ComplexControl = CUSTOM, editselectrow = CUSTOM, SCALING_OR_FORMULA = CUSTOM, DYNAMIC = CUSTOM,
            SetButton = COMMAND
        };
    }
}
