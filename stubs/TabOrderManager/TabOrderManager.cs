// Stand-in for the SMcMaster TabOrderManager (not served): numbers the controls of a container, and of each
// container inside it, in the order the scheme asks for (across a row first, or down a column first).
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Windows.Forms;

namespace SMcMaster
{
    public class TabOrderManager
    {
        public enum TabScheme { None, AcrossFirst, DownFirst }

        private readonly Control container;
        public TabOrderManager(Control container) { this.container = container; }

        /// <summary>Gives the container's controls their TabIndex by position (None leaves them), then their children's.</summary>
        public void SetTabOrder(TabScheme scheme)
        {
            if (scheme == TabScheme.None) return;
            IEnumerable<Control> controls = container.Controls.Cast<Control>();
            controls = scheme == TabScheme.AcrossFirst ? controls.OrderBy(c => c.Top).ThenBy(c => c.Left) : controls.OrderBy(c => c.Left).ThenBy(c => c.Top);
            int index = 0;
            foreach (Control c in controls.ToList())
            {
                c.TabIndex = index++;
                if (c.Controls.Count > 0) new TabOrderManager(c).SetTabOrder(scheme);
            }
        }
    }

    /// <summary>The designer's extender that keeps a form's tab scheme.</summary>
    [ProvideProperty("TabScheme", typeof(Form))]
    public class TabSchemeProvider : Component, IExtenderProvider
    {
        private readonly Dictionary<Form, TabOrderManager.TabScheme> schemes = new Dictionary<Form, TabOrderManager.TabScheme>();
        public bool CanExtend(object extendee) => extendee is Form;
        public TabOrderManager.TabScheme GetTabScheme(Form form) => schemes.TryGetValue(form, out var s) ? s : TabOrderManager.TabScheme.None;
        public void SetTabScheme(Form form, TabOrderManager.TabScheme scheme) { schemes[form] = scheme; new TabOrderManager(form).SetTabOrder(scheme); }
    }
}
