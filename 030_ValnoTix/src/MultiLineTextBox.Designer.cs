using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace ValnoTix
{
    public class MultiLineTextBox: System.Windows.Forms.UserControl, ISomethingHasHappened
    {
        Dictionary<string, string> TranslatedString;
        System.Windows.Forms.ToolTip ValueToolTip;
        private string latestcontrolname;
        private string latesteventname;
        private object latestnewvalue;

        // Event Declaration
        public event System.EventHandler SomethingHasHappened;

        private readonly System.Drawing.Color COLOR_CTR_ENABLED = System.Drawing.SystemColors.Control;
        //textBox
        private readonly System.Drawing.Color COLOR_TXT_DISABLED_FORE =  System.Drawing.SystemColors.GrayText;
        private readonly System.Drawing.Color COLOR_TXT_ENABLED_FORE = System.Drawing.SystemColors.WindowText;
        private readonly System.Drawing.Color COLOR_TXT_ENABLED_BACK = System.Drawing.SystemColors.Window;
        private readonly System.Drawing.Color COLOR_CHK_ERROR_BACK = System.Drawing.Color.Red;

        public MultiLineTextBox(Dictionary<string, string> IN_translatedstring, string double_click_to_edit)
        {
            InitializeComponent();

            ValueToolTip = new System.Windows.Forms.ToolTip(this.components);
            TranslatedString = IN_translatedstring;

            myContextMenuStrip.Opening += myContextMenuStrip_Opening;

            cOPYToolStripMenuItem.Text = Menu.TranslatedString("COPY", TranslatedString);
            cOPYToolStripMenuItem.Visible = true;
            cOPYToolStripMenuItem.Click += cOPYToolStripMenuItem_Click;
            
            InnerTextBox.ContextMenuStrip = myContextMenuStrip;
            this.ObjectEditToolTip.SetToolTip(this.InnerTextBox, double_click_to_edit);
            this.ObjectEditToolTip.Active = false;
        }

        void myContextMenuStrip_Opening(object sender, CancelEventArgs e)
        {
            string textToCopy = this.InnerTextBox.Text;

            if (string.IsNullOrEmpty(textToCopy) == true)
            { e.Cancel = true; return; }

            this.cOPYToolStripMenuItem.Text = Menu.TranslatedString("COPY", TranslatedString) + " (" + textToCopy + ")";
            this.cOPYToolStripMenuItem.Visible = true;
        }

        void cOPYToolStripMenuItem_Click(object sender, EventArgs e)
        {
            if (string.IsNullOrEmpty(this.InnerTextBox.Text) == true)
            { return; }

            string textToCopy =this.InnerTextBox.Text;
            // copy to clipboard
            if (string.IsNullOrEmpty(textToCopy) == false)
            { Clipboard.SetText(textToCopy); }
        }

        private void MultiLineTextBox_Load(object sender, System.EventArgs e)
        {
        }

        public void SetContainedControlsLookBasedOnEnableAndErrorProperties(bool enabled, bool isInError)
        {
            InnerTextBox.Enabled =enabled;
            this.ObjectEditToolTip.Active = enabled;

            if (enabled == true)
            {
                if (InnerTextBox.ForeColor != COLOR_TXT_ENABLED_FORE)
                { InnerTextBox.ForeColor = COLOR_TXT_ENABLED_FORE; }
                if (isInError == true)
                {
                    if (InnerTextBox.BackColor != COLOR_CHK_ERROR_BACK)
                    { InnerTextBox.BackColor = COLOR_CHK_ERROR_BACK; }
                }
                else
                {
                    if (InnerTextBox.BackColor != COLOR_TXT_ENABLED_BACK)
                    { InnerTextBox.BackColor = COLOR_TXT_ENABLED_BACK; }
                }

            }
            else
            {
                if (InnerTextBox.ForeColor != COLOR_TXT_DISABLED_FORE)
                { InnerTextBox.ForeColor = COLOR_TXT_DISABLED_FORE; }
                if (InnerTextBox.BackColor != COLOR_CTR_ENABLED)
                { InnerTextBox.BackColor = COLOR_CTR_ENABLED; }

            }
        }

        private void RaiseSomethingHasHappened(string controlname, string eventname, object newvalue) { OnSomethingHasHappened(controlname, eventname, newvalue); }

        // Wrap event invocations inside a vProtected virtual method
        // to allow derived classes to override the event invocation behavior
        protected virtual void OnSomethingHasHappened(string controlname, string eventname, object newvalue)
        {
            this.latestcontrolname = controlname;
            this.latesteventname = eventname;
            this.latestnewvalue = newvalue;

            // Make a temporary copy of the event to avoid possibility of
            // a race condition if the last subscriber unsubscribes
            // immediately after the null check and before the event is raised.
            System.EventHandler handler = SomethingHasHappened;

            // Event will be null if there are no subscribers 
            if (handler != null)
            {
                // Use the () operator to raise the event.
                handler(this, System.EventArgs.Empty);
            }
        }

        public void GetLatestEventAttributes(out string controlname, out string eventname, out object newvalue)
        {
            controlname = this.latestcontrolname;
            eventname = this.latesteventname;
            newvalue = this.latestnewvalue;
        }

        private void InnerTextBox_TextChanged(object sender, System.EventArgs e)
        {
            RaiseSomethingHasHappened("InnerTextBox", "TextChanged", InnerTextBox.Text);
        }

        private void InnerTextBox_PreviewKeyDown(object sender, System.Windows.Forms.PreviewKeyDownEventArgs e)
        {
        }

        private void InnerTextBox_KeyDown(object sender, System.Windows.Forms.KeyEventArgs e)
        {
        }

        private void InnerTextBox_KeyPress(object sender, System.Windows.Forms.KeyPressEventArgs e)
        {
        }

        private void InnerTextBox_DoubleClick(object sender, System.EventArgs e)
        {
            OpenEditor(); 
        }

        private void OpenEditor()
        {

            SimpleEditor dlg =new SimpleEditor();

                dlg.TraslateButtonText("Ok", "Cancel");
            
            dlg.EditorText = this.InnerTextBox.Text;
            if (dlg.ShowDialog() == System.Windows.Forms.DialogResult.OK)
            {
                this.InnerTextBox.Text = dlg.EditorText;
            }
            dlg.Dispose();
        }

        public void SetValue(object value)
        {
            //Convert.ToString returns not null values for every input (if !null) -> use type casting instead!
            
            string svalue = value as string;

            if (svalue != null)
            {
                this.InnerTextBox.Text = svalue;
            }

            return;
        }
        public void SetTooltip(string tooltip)
        {
            ValueToolTip.SetToolTip(this.InnerTextBox, tooltip);
        }

        private void InnerTextBox_MouseClick(object sender, System.Windows.Forms.MouseEventArgs e)
        {
        }


        // Clean up any resources being used.
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Component Designer generated code

        /// <summary> 
        /// Required method for Designer support - do not modify 
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            this.InnerTextBox = new System.Windows.Forms.TextBox();
            this.myContextMenuStrip = new System.Windows.Forms.ContextMenuStrip(this.components);
            this.cOPYToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.ObjectEditToolTip = new System.Windows.Forms.ToolTip(this.components);
            this.myContextMenuStrip.SuspendLayout();
            this.SuspendLayout();
            // 
            // InnerTextBox
            // 
            this.InnerTextBox.AcceptsReturn = true;
            this.InnerTextBox.Dock = System.Windows.Forms.DockStyle.Fill;
            this.InnerTextBox.Location = new System.Drawing.Point(0, 0);
            this.InnerTextBox.Multiline = true;
            this.InnerTextBox.Name = "InnerTextBox";
            this.InnerTextBox.ReadOnly = true;
            this.InnerTextBox.ScrollBars = System.Windows.Forms.ScrollBars.Both;
            this.InnerTextBox.Size = new System.Drawing.Size(150, 150);
            this.InnerTextBox.TabIndex = 0;
            this.InnerTextBox.MouseClick += new System.Windows.Forms.MouseEventHandler(this.InnerTextBox_MouseClick);
            this.InnerTextBox.TextChanged += new System.EventHandler(this.InnerTextBox_TextChanged);
            this.InnerTextBox.DoubleClick += new System.EventHandler(this.InnerTextBox_DoubleClick);
            this.InnerTextBox.KeyDown += new System.Windows.Forms.KeyEventHandler(this.InnerTextBox_KeyDown);
            this.InnerTextBox.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.InnerTextBox_KeyPress);
            this.InnerTextBox.PreviewKeyDown += new System.Windows.Forms.PreviewKeyDownEventHandler(this.InnerTextBox_PreviewKeyDown);
            // 
            // myContextMenuStrip
            // 
            this.myContextMenuStrip.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.cOPYToolStripMenuItem});
            this.myContextMenuStrip.Name = "myContextMenuStrip";
            this.myContextMenuStrip.Size = new System.Drawing.Size(106, 26);
            // 
            // cOPYToolStripMenuItem
            // 
            this.cOPYToolStripMenuItem.Name = "cOPYToolStripMenuItem";
            this.cOPYToolStripMenuItem.Size = new System.Drawing.Size(105, 22);
            this.cOPYToolStripMenuItem.Text = "COPY";
            // 
            // ObjectEditToolTip
            // 
            this.ObjectEditToolTip.AutomaticDelay = 1000;
            // 
            // MultiLineTextBox
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.InnerTextBox);
            this.Name = "MultiLineTextBox";
            this.Load += new System.EventHandler(this.MultiLineTextBox_Load);
            this.myContextMenuStrip.ResumeLayout(false);
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion

        public System.Windows.Forms.TextBox InnerTextBox;
        private ContextMenuStrip myContextMenuStrip;
        private ToolStripMenuItem cOPYToolStripMenuItem;
        private System.Windows.Forms.ToolTip ObjectEditToolTip;
        private IContainer components;

    }
}
