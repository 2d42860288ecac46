namespace ValnoTix
{
    public class EditSelectScalingAndFormulaRowControl : System.Windows.Forms.UserControl, ISomethingHasHappened
    {
        private System.Windows.Forms.ToolTip ObjectEditToolTip;

        private string latestcontrolname;
        private string latesteventname;
        private object latestnewvalue;

        private string sourceObjectName;

        // Event Declaration
        public event System.EventHandler SomethingHasHappened;

        private readonly System.Drawing.Color COLOR_CTR_ENABLED = System.Drawing.SystemColors.Control;
        //textBox
        private readonly System.Drawing.Color COLOR_TXT_DISABLED_FORE =  System.Drawing.SystemColors.GrayText;
        private readonly System.Drawing.Color COLOR_TXT_ENABLED_FORE = System.Drawing.SystemColors.WindowText;
        private readonly System.Drawing.Color COLOR_TXT_ENABLED_BACK = System.Drawing.SystemColors.Window;
        private readonly System.Drawing.Color COLOR_CHK_ERROR_BACK = System.Drawing.Color.Red;

        public string SourceObjectName
        { get { return this.sourceObjectName; } }

        public EditSelectScalingAndFormulaRowControl()
        {
            InitializeComponent();
            ObjectEditToolTip = new System.Windows.Forms.ToolTip();
            this.sourceObjectName = "";
        }

        public void SetContainedControlsLookBasedOnEnableAndErrorProperties(bool enabled, bool isInError)
        {
            if (this.EditScalingOrFormula.Enabled != enabled)
            { this.EditScalingOrFormula.Enabled = enabled; }
            if (this.SelectScaling.Enabled != enabled)
            { this.SelectScaling.Enabled = enabled; }
            if (this.SelectFormula.Enabled != enabled)
            { this.SelectFormula.Enabled = enabled; }

            if (enabled == true)
            {
                if (this.ScalingFormula_Name.ForeColor != COLOR_TXT_ENABLED_FORE)
                { this.ScalingFormula_Name.ForeColor = COLOR_TXT_ENABLED_FORE; }
                if (isInError == true)
                {
                    if (this.ScalingFormula_Name.BackColor != COLOR_CHK_ERROR_BACK)
                    { this.ScalingFormula_Name.BackColor = COLOR_CHK_ERROR_BACK; }
                }
                else
                {
                    if (this.ScalingFormula_Name.BackColor != COLOR_TXT_ENABLED_BACK)
                    { this.ScalingFormula_Name.BackColor = COLOR_TXT_ENABLED_BACK; }
                }

            }
            else
            {
                if (this.ScalingFormula_Name.ForeColor != COLOR_TXT_DISABLED_FORE)
                { this.ScalingFormula_Name.ForeColor = COLOR_TXT_DISABLED_FORE; }
                if (this.ScalingFormula_Name.BackColor != COLOR_CTR_ENABLED)
                { this.ScalingFormula_Name.BackColor = COLOR_CTR_ENABLED; }

            }
        }

        public void SetSourceObjectName(string sourceObejctName)
        { this.sourceObjectName = sourceObejctName; }

        private void EditScalingOrFormula_Click(object sender, System.EventArgs e)
        {
            RaiseSomethingHasHappened(((System.Windows.Forms.Control)sender).Name, "Click", ScalingFormula_Name.Text);
        }

        private void SelectScaling_Click(object sender, System.EventArgs e)
        {
            RaiseSomethingHasHappened(((System.Windows.Forms.Control)sender).Name, "Click", ScalingFormula_Name.Text);
        }

        private void SelectFormula_Click(object sender, System.EventArgs e)
        {
            RaiseSomethingHasHappened(((System.Windows.Forms.Control)sender).Name, "Click", ScalingFormula_Name.Text);
        }

        private void RaiseSomethingHasHappened(string controlname, string eventname, object newvalue)
        { OnSomethingHasHappened(controlname, eventname, newvalue); }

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

        public void SetValue(object value)
        {
            string svalue = value as string;

            if (svalue != null)
            {
                this.ScalingFormula_Name.Text = svalue;
            }

            return;
        }
        public void SetTooltip(string tooltip)
        {
            ObjectEditToolTip.SetToolTip(this.ScalingFormula_Name, tooltip);
        }

        private void EditScalingOrFormula_VisibleChanged(object sender, System.EventArgs e)
        {
            if (EditScalingOrFormula.Visible == true)
            { MainLayout.ColumnStyles[0].Width = 35; }
            else
            { MainLayout.ColumnStyles[0].Width = 0; }
        }

        private void SelectScaling_VisibleChanged(object sender, System.EventArgs e)
        {
            if (SelectScaling.Visible == true)
            { MainLayout.ColumnStyles[2].Width = 35; }
            else
            { MainLayout.ColumnStyles[2].Width = 0; }
        }

        private void SelectFormula_VisibleChanged(object sender, System.EventArgs e)
        {
            if (SelectFormula.Visible == true)
            { MainLayout.ColumnStyles[3].Width = 35; }
            else
            { MainLayout.ColumnStyles[3].Width = 0; }
        }


        // Clean up any resources being used.
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            if (disposing && (ObjectEditToolTip != null))
            {
                ObjectEditToolTip.Dispose();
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
            this.MainLayout = new System.Windows.Forms.TableLayoutPanel();
            this.EditScalingOrFormula = new System.Windows.Forms.Button();
            this.SelectScaling = new System.Windows.Forms.Button();
            this.ScalingFormula_Name = new System.Windows.Forms.Label();
            this.SelectFormula = new System.Windows.Forms.Button();
            this.MainLayout.SuspendLayout();
            this.SuspendLayout();
            // 
            // MainLayout
            // 
            this.MainLayout.ColumnCount = 4;
            this.MainLayout.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 35F));
            this.MainLayout.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.MainLayout.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 35F));
            this.MainLayout.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 36F));
            this.MainLayout.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20F));
            this.MainLayout.Controls.Add(this.EditScalingOrFormula, 0, 0);
            this.MainLayout.Controls.Add(this.SelectScaling, 2, 0);
            this.MainLayout.Controls.Add(this.ScalingFormula_Name, 1, 0);
            this.MainLayout.Controls.Add(this.SelectFormula, 3, 0);
            this.MainLayout.Dock = System.Windows.Forms.DockStyle.Fill;
            this.MainLayout.Location = new System.Drawing.Point(0, 0);
            this.MainLayout.Margin = new System.Windows.Forms.Padding(0);
            this.MainLayout.Name = "MainLayout";
            this.MainLayout.RowCount = 1;
            this.MainLayout.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.MainLayout.Size = new System.Drawing.Size(268, 45);
            this.MainLayout.TabIndex = 1;
            // 
            // EditScalingOrFormula
            // 
            this.EditScalingOrFormula.Dock = System.Windows.Forms.DockStyle.Fill;
            this.EditScalingOrFormula.Image = global::ValnoTix.Properties.Resources.matita1;
            this.EditScalingOrFormula.Location = new System.Drawing.Point(0, 0);
            this.EditScalingOrFormula.Margin = new System.Windows.Forms.Padding(0);
            this.EditScalingOrFormula.Name = "EditScalingOrFormula";
            this.EditScalingOrFormula.Size = new System.Drawing.Size(35, 45);
            this.EditScalingOrFormula.TabIndex = 0;
            this.EditScalingOrFormula.UseVisualStyleBackColor = true;
            this.EditScalingOrFormula.VisibleChanged += new System.EventHandler(this.EditScalingOrFormula_VisibleChanged);
            this.EditScalingOrFormula.Click += new System.EventHandler(this.EditScalingOrFormula_Click);
            // 
            // SelectScaling
            // 
            this.SelectScaling.Dock = System.Windows.Forms.DockStyle.Fill;
            this.SelectScaling.Image = global::ValnoTix.Properties.Resources.List_BulletsHS;
            this.SelectScaling.Location = new System.Drawing.Point(197, 0);
            this.SelectScaling.Margin = new System.Windows.Forms.Padding(0);
            this.SelectScaling.Name = "SelectScaling";
            this.SelectScaling.Size = new System.Drawing.Size(35, 45);
            this.SelectScaling.TabIndex = 3;
            this.SelectScaling.UseVisualStyleBackColor = true;
            this.SelectScaling.VisibleChanged += new System.EventHandler(this.SelectScaling_VisibleChanged);
            this.SelectScaling.Click += new System.EventHandler(this.SelectScaling_Click);
            // 
            // ScalingFormula_Name
            // 
            this.ScalingFormula_Name.BackColor = System.Drawing.Color.White;
            this.ScalingFormula_Name.Dock = System.Windows.Forms.DockStyle.Fill;
            this.ScalingFormula_Name.Location = new System.Drawing.Point(35, 0);
            this.ScalingFormula_Name.Margin = new System.Windows.Forms.Padding(0);
            this.ScalingFormula_Name.Name = "ScalingFormula_Name";
            this.ScalingFormula_Name.Size = new System.Drawing.Size(162, 45);
            this.ScalingFormula_Name.TabIndex = 1;
            this.ScalingFormula_Name.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            // 
            // SelectFormula
            // 
            this.SelectFormula.Dock = System.Windows.Forms.DockStyle.Fill;
            this.SelectFormula.Image = global::ValnoTix.Properties.Resources.formula_icon_16;
            this.SelectFormula.Location = new System.Drawing.Point(232, 0);
            this.SelectFormula.Margin = new System.Windows.Forms.Padding(0);
            this.SelectFormula.Name = "SelectFormula";
            this.SelectFormula.Size = new System.Drawing.Size(36, 45);
            this.SelectFormula.TabIndex = 4;
            this.SelectFormula.UseVisualStyleBackColor = true;
            this.SelectFormula.VisibleChanged += new System.EventHandler(this.SelectFormula_VisibleChanged);
            this.SelectFormula.Click += new System.EventHandler(this.SelectFormula_Click);
            // 
            // EditSelectScalingAndFormulaRowControl
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.MainLayout);
            this.Name = "EditSelectScalingAndFormulaRowControl";
            this.Size = new System.Drawing.Size(268, 45);
            this.MainLayout.ResumeLayout(false);
            this.ResumeLayout(false);

        }

        #endregion
        private System.ComponentModel.IContainer components = null;
        internal System.Windows.Forms.TableLayoutPanel MainLayout;
        public System.Windows.Forms.Label ScalingFormula_Name;
        public System.Windows.Forms.Button EditScalingOrFormula;
        public System.Windows.Forms.Button SelectScaling;
        public System.Windows.Forms.Button SelectFormula;

    }
}
