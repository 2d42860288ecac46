// Stand-in for DotNetBar's AdvPropertyGrid, its property settings and value editors, the layout control and the
// AdvTree control as the displays program (027 MelriZa) uses them: the grid is a PropertyGrid showing the selected
// object's properties under the display names, descriptions and categories its PropertySettings give (hidden or
// read-only as they say); the layout control stacks its items' controls with their labels; AdvTree is a TreeView.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;

namespace DevComponents.DotNetBar
{
    /// <summary>An editor a property value is edited in.</summary>
    public interface IPropertyValueEditor
    {
        /// <summary>
        /// The grid wraps the selected object in a CustomTypeDescriptor before handing it to the
        /// base PropertyGrid, while the SelectedObject getter returns the unwrapped object. The
        /// property list comes from the object's own descriptors, matched to PropertySettings by
        /// property name when the grid asks for properties. A setting with Visible false hides its
        /// property. Its display name, description or category replaces the original only when not
        /// empty, and ReadOnly can only add read-only status. A ConvertPropertyValueToString
        /// handler that sets IsConverted overrides the shown text. The slider and integer editor
        /// attributes and ValueEditor are never read, so values use the standard grid editors.
        /// LayoutControl stacks only the root group's direct LayoutControlItems; nested groups are
        /// not laid out.
        /// </summary>
        object EditValue { get; set; }
        event EventHandler EditValueChanged;
        Font EditorFont { get; set; }
        void FocusEditor();
        bool IsEditorFocused { get; }
    }

    /// <summary>Makes the editor of a property value.</summary>
    public abstract class PropertyValueEditor : Attribute
    {
        public abstract IPropertyValueEditor CreateEditor(PropertyDescriptor propertyDescriptor, object targetObject);
    }

    /// <summary>Marks a number property edited with a slider between the given limits.</summary>
    [AttributeUsage(AttributeTargets.Property)]
    public class PropertySliderEditor : Attribute
    {
        public PropertySliderEditor(int minimum, int maximum) { Minimum = minimum; Maximum = maximum; }
        public int Minimum { get; }
        public int Maximum { get; }
    }

    /// <summary>Marks an integer property edited within the given limits.</summary>
    [AttributeUsage(AttributeTargets.Property)]
    public class PropertyIntegerEditor : Attribute
    {
        public PropertyIntegerEditor(int minimum, int maximum) { Minimum = minimum; Maximum = maximum; }
        public int Minimum { get; }
        public int Maximum { get; }
    }

    public class ConvertValueEventArgs : EventArgs
    {
        public ConvertValueEventArgs(string propertyName, object typedValue, string stringValue) { PropertyName = propertyName; TypedValue = typedValue; StringValue = stringValue; }
        public string PropertyName { get; }
        public object TypedValue { get; set; }
        public string StringValue { get; set; }
        public bool IsConverted { get; set; }
    }
    public delegate void ConvertValueEventHandler(object sender, ConvertValueEventArgs e);

    /// <summary>How one property of the selected object is shown.</summary>
    public class PropertySettings
    {
        public PropertySettings() { }
        public PropertySettings(string propertyName) { PropertyName = propertyName; }
        public string PropertyName { get; set; }
        public string Category { get; set; }
        public string Description { get; set; }
        public string DisplayName { get; set; }
        public bool ReadOnly { get; set; }
        public bool Visible { get; set; } = true;
        public PropertyValueEditor ValueEditor { get; set; }
        public event ConvertValueEventHandler ConvertPropertyValueToString;
        internal string Convert(object value)
        {
            var e = new ConvertValueEventArgs(PropertyName, value, System.Convert.ToString(value));
            ConvertPropertyValueToString?.Invoke(this, e);
            return e.IsConverted ? e.StringValue : null;
        }
    }

    public class PropertySettingsCollection : List<PropertySettings>
    {
        public PropertySettings this[string propertyName] => Find(p => p.PropertyName == propertyName);
    }

    public class AdvPropertyGridLocalization
    {
        public string SearchBoxWatermarkText { get; set; }
        public string CategorizeToolbarTooltip { get; set; }
        public string AlphabeticalToolbarTooltip { get; set; }
        public string ErrorSettingPropertyValueTooltip { get; set; }
    }

    /// <summary>A property grid that applies its PropertySettings to the selected object's properties.</summary>
    public class AdvPropertyGrid : PropertyGrid, ISupportInitialize
    {
        private object selected;
        public void BeginInit() { }
        public void EndInit() { }
        public Color GridLinesColor { get => LineColor; set => LineColor = value; }
        public ePropertyGridHelpType HelpType { get => HelpVisible ? ePropertyGridHelpType.Panel : ePropertyGridHelpType.HelpHidden; set => HelpVisible = value != ePropertyGridHelpType.HelpHidden && value != ePropertyGridHelpType.None; }
        public PropertySettingsCollection PropertySettings { get; } = new PropertySettingsCollection();
        public TextBoxItem SearchTextBoxItem { get; } = new TextBoxItem();
        public AdvPropertyGridLocalization SystemText { get; } = new AdvPropertyGridLocalization();

        public new object SelectedObject
        {
            get { return selected; }
            set { selected = value; base.SelectedObject = value == null ? null : new SettingsView(value, PropertySettings); }
        }

        /// <summary>The selected object seen through the grid's property settings.</summary>
        private sealed class SettingsView : CustomTypeDescriptor
        {
            private readonly object target;
            private readonly PropertySettingsCollection settings;
            public SettingsView(object target, PropertySettingsCollection settings) : base(TypeDescriptor.GetProvider(target).GetTypeDescriptor(target)) { this.target = target; this.settings = settings; }
            public override PropertyDescriptorCollection GetProperties(Attribute[] attributes) => GetProperties();
            public override PropertyDescriptorCollection GetProperties()
            {
                var list = new List<PropertyDescriptor>();
                foreach (PropertyDescriptor p in TypeDescriptor.GetProperties(target))
                {
                    PropertySettings s = settings[p.Name];
                    if (s != null && !s.Visible) continue;
                    list.Add(s == null ? p : new SettingsProperty(p, s));
                }
                return new PropertyDescriptorCollection(list.ToArray());
            }
            public override object GetPropertyOwner(PropertyDescriptor pd) => target;
        }

        private sealed class SettingsProperty : PropertyDescriptor
        {
            private readonly PropertyDescriptor inner;
            private readonly PropertySettings s;
            public SettingsProperty(PropertyDescriptor inner, PropertySettings s) : base(inner) { this.inner = inner; this.s = s; }
            public override string DisplayName => string.IsNullOrEmpty(s.DisplayName) ? inner.DisplayName : s.DisplayName;
            public override string Description => string.IsNullOrEmpty(s.Description) ? inner.Description : s.Description;
            public override string Category => string.IsNullOrEmpty(s.Category) ? inner.Category : s.Category;
            public override bool IsReadOnly => s.ReadOnly || inner.IsReadOnly;
            public override Type ComponentType => inner.ComponentType;
            public override Type PropertyType => inner.PropertyType;
            public override bool CanResetValue(object component) => false;
            public override object GetValue(object component) => inner.GetValue(component);
            public override void ResetValue(object component) { }
            public override void SetValue(object component, object value) => inner.SetValue(component, value);
            public override bool ShouldSerializeValue(object component) => false;
            public override TypeConverter Converter => new ShownConverter(inner.Converter, s);
        }

        /// <summary>Shows a value as its ConvertPropertyValueToString handler says.</summary>
        private sealed class ShownConverter : TypeConverter
        {
            private readonly TypeConverter inner;
            private readonly PropertySettings s;
            public ShownConverter(TypeConverter inner, PropertySettings s) { this.inner = inner; this.s = s; }
            public override bool CanConvertFrom(ITypeDescriptorContext c, Type t) => inner.CanConvertFrom(c, t);
            public override object ConvertFrom(ITypeDescriptorContext c, System.Globalization.CultureInfo ci, object v) => inner.ConvertFrom(c, ci, v);
            public override bool CanConvertTo(ITypeDescriptorContext c, Type t) => inner.CanConvertTo(c, t);
            public override object ConvertTo(ITypeDescriptorContext c, System.Globalization.CultureInfo ci, object v, Type t)
                => t == typeof(string) ? s.Convert(v) ?? inner.ConvertTo(c, ci, v, t) : inner.ConvertTo(c, ci, v, t);
            public override bool GetStandardValuesSupported(ITypeDescriptorContext c) => inner.GetStandardValuesSupported(c);
            public override bool GetStandardValuesExclusive(ITypeDescriptorContext c) => inner.GetStandardValuesExclusive(c);
            public override StandardValuesCollection GetStandardValues(ITypeDescriptorContext c) => inner.GetStandardValues(c);
            public override bool GetPropertiesSupported(ITypeDescriptorContext c) => inner.GetPropertiesSupported(c);
            public override PropertyDescriptorCollection GetProperties(ITypeDescriptorContext c, object v, Attribute[] a) => inner.GetProperties(c, v, a);
        }
    }
}

namespace DevComponents.DotNetBar.Layout
{
    public enum eLayoutSizeType { Absolute, Percent }

    /// <summary>An item of a layout control.</summary>
    public class LayoutItemBase
    {
        public string Name { get; set; }
        public string Text { get; set; }
        public int Height { get; set; }
        public int Width { get; set; }
        public eLayoutSizeType WidthType { get; set; }
        public eLayoutSizeType HeightType { get; set; }
        public Size MinSize { get; set; }
        public Padding Padding { get; set; }
        public bool Visible { get; set; } = true;
    }

    /// <summary>An item holding one control, with its text as a label.</summary>
    public class LayoutControlItem : LayoutItemBase
    {
        public Control Control { get; set; }
    }

    public class LayoutGroup : LayoutItemBase
    {
        public List<LayoutItemBase> Items { get; } = new List<LayoutItemBase>();
    }

    /// <summary>Lays out its items' controls one under the other, each after its label.</summary>
    public class LayoutControl : Panel
    {
        public LayoutGroup RootGroup { get; } = new LayoutGroup();

        protected override void OnLayout(LayoutEventArgs e)
        {
            base.OnLayout(e);
            int y = 0;
            foreach (LayoutControlItem item in RootGroup.Items.OfType<LayoutControlItem>())
            {
                if (item.Control == null) continue;
                item.Control.Visible = item.Visible;
                if (!item.Visible) continue;
                int h = Math.Max(item.Height, item.MinSize.Height);
                int labelWidth = string.IsNullOrEmpty(item.Text) ? 0 : TextRenderer.MeasureText(item.Text, Font).Width + 4;
                int w = item.WidthType == eLayoutSizeType.Percent ? ClientSize.Width * Math.Max(1, item.Width) / 100 : item.Width;
                item.Control.SetBounds(item.Padding.Left + labelWidth, y + item.Padding.Top, Math.Max(10, w - labelWidth - item.Padding.Horizontal), h - item.Padding.Vertical);
                y += h;
            }
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            foreach (LayoutControlItem item in RootGroup.Items.OfType<LayoutControlItem>())
                if (item.Visible && item.Control != null && !string.IsNullOrEmpty(item.Text))
                    TextRenderer.DrawText(e.Graphics, item.Text, Font, new Point(item.Padding.Left, item.Control.Top), ForeColor);
        }
    }
}
