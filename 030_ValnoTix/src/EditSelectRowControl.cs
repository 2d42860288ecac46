namespace ValnoTix
{
    using System;
    using System.Drawing;
    using System.Windows.Forms;
    using BelreDor;

    public partial class EditSelectRowControl : UserControl, IStandardPropertyControl
    {
        //La variabile che mi ricorda il contenuto del testo
        private ToolTip myToolTip;

        // Dove memorizzo l'ultimo evento accaduto
        private string latestEventControlName;
        private string latestEventName;
        private object latestEventNewValue;

        // Il nome dell'oggetto che mi fa da sorgente dei dati
        private string _SourceObjectName;

        /// <summary>
        /// Raised with EventArgs.Empty. Handlers get the button name, event name and value by
        /// calling GetLatestEventAttributes, which reads the fields set just before raising.
        /// </summary>
        public event EventHandler SomethingHasHappened;


        // Colori di default
        readonly Color DefaultBackgroundColorIfDisabled;
        readonly Color DefaultBackgroundColorIfEnabled;
        readonly Color DefaultTextColorIfEnabled;
        readonly Color DefaultTextColorIfDisabled;
        readonly Color DefaultLabelColorIfInError;

        public string SourceObjectName
        {
            get
            {
                return _SourceObjectName;
            }
        }

        /// <summary>
        /// The default colours are read from SystemColors once, here. A theme change after
        /// construction does not update them.
        /// </summary>
        public EditSelectRowControl()
        {
            // Leggo i colori di default
            DefaultBackgroundColorIfDisabled = SystemColors.Control;
            DefaultTextColorIfDisabled = SystemColors.GrayText;
            DefaultTextColorIfEnabled = SystemColors.WindowText;
            DefaultBackgroundColorIfEnabled = SystemColors.Window;
            DefaultLabelColorIfInError = Color.Red;

            // Metodo richiesto per la struttura di Form designer
            InitializeComponent();

            // Inizializziamo il tooltip
            myToolTip = new ToolTip();

            // Iniziamo come vuoto .. poi verrà sovrascritto se servira
            _SourceObjectName = "";
        }

        public void SetSourceObjectName(string sourceObejctName)
        {
            _SourceObjectName = sourceObejctName;
        }

        /// <summary>
        /// Each property is assigned only when it differs, so repeated calls with the same state
        /// cause no redundant repaints or change events. ClearCommand is never enabled or disabled
        /// here. When disabled, isInError is ignored and the red background is replaced by the
        /// disabled colour.
        /// </summary>
        public void SetContainedControlsLookBasedOnEnableAndErrorProperties(bool enabled, bool isInError)
        {

            // Se c'Ã¨ un modo per rendere disponibile il comando EDIT lo rendo disponibile
            if (this.EditCommand.Enabled != enabled)
                this.EditCommand.Enabled = enabled;

            // Se c'Ã¨ un modo per rendere disponibile il comando SELECT lo rendo disponibile
            if (this.SelectCommand.Enabled != enabled)
                this.SelectCommand.Enabled = enabled;

            // Se abilitato
            if (enabled)
            {
                // Rimetto il colore standard del testo
                if (this.VariableName.ForeColor != this.DefaultTextColorIfEnabled)
                    this.VariableName.ForeColor = this.DefaultTextColorIfEnabled;

                // Se è un valore in errore lo coloro in rosso
                if (isInError)
                {
                    if (this.VariableName.BackColor != this.DefaultLabelColorIfInError)
                        this.VariableName.BackColor = this.DefaultLabelColorIfInError;
                }
                else
                {
                    // Rimetto il colore di default
                    if (this.VariableName.BackColor != this.DefaultBackgroundColorIfEnabled)
                        this.VariableName.BackColor = this.DefaultBackgroundColorIfEnabled;
                }
            }
            else
            {
                // Rimetto il colore standard del testo (serve per quando carico un nuovo elemento)
                if (this.VariableName.ForeColor != this.DefaultTextColorIfDisabled)
                    this.VariableName.ForeColor = this.DefaultTextColorIfDisabled;

                // Se era colorata di rosso rimetto il colore di default
                if (this.VariableName.BackColor != this.DefaultBackgroundColorIfDisabled)
                    this.VariableName.BackColor = this.DefaultBackgroundColorIfDisabled;
            }
        }




        /// <summary>
        /// The reported control name is the sender's Name ("EditCommand", "SelectCommand" or
        /// "ClearCommand" from the designer). The value is always the current label text, for all
        /// three buttons.
        /// </summary>
        private void EditCommand_Click(object sender, EventArgs e)
        {
            // Mandiamo un evento alla classe interna
            MyEventFirer(((Control)sender).Name, "Click", this.VariableName.Text);
        }
        private void SelectCommand_Click(object sender, EventArgs e)
        {
            MyEventFirer(((Control)sender).Name, "Click", this.VariableName.Text);
        }
        private void ClearCommand_Click(object sender, EventArgs e)
        {
            MyEventFirer(((Control)sender).Name, "Click", this.VariableName.Text);
        }



        private void MyEventFirer(string p_controlname, string p_eventname, object newvalue)
        {
            OnSomethingHasHappened(p_controlname, p_eventname, newvalue);
        }


        /// <summary>
        /// The fields are stored before the event is raised, so a handler calling
        /// GetLatestEventAttributes sees this click's data. The null check lets the control work
        /// with no subscribers.
        /// </summary>
        protected virtual void OnSomethingHasHappened(string controlname, string eventname, object newvalue)
        {
            // Memorizzo alcune cose sull'ultimo evento
            latestEventControlName = controlname;
            latestEventName = eventname;
            latestEventNewValue = newvalue;

            // Evento
            if (SomethingHasHappened != null)
                SomethingHasHappened(this, EventArgs.Empty);
        }

        //
        // Ci restituisce i parametri dell'ultimo evento avvenuto
        //
        public void GetLatestEventAttributes(out string controlname, out string eventname, out object newvalue)
        {
            // Before the first click all three outputs are null.
            controlname = latestEventControlName;
            eventname = latestEventName;
            newvalue = latestEventNewValue;
        }


        /// <summary>
        /// Only strings are shown. A null or non-string value is ignored and the label keeps its
        /// previous text.
        /// </summary>
        public void SetValue(object value)
        {
            string tempString = value as string;
            if (tempString != null)
                this.VariableName.Text = tempString;
        }



        // Il contenuto di TOOLTIP
        public void SetTooltip(string tooltip)
        {
            this.myToolTip.SetToolTip(this.VariableName, tooltip);
        }

        /// <summary>
        /// Sistemo le size delle colonne in base al visible dei pulsanti
        /// </summary>
        /// <param name="o"></param>
        /// <param name="p"></param>
        private void EditSelectControlLayout_VisibleChanged(object sender, EventArgs e)
        {
            // Column indices follow the designer layout: 0 is Edit, 1 is the label (percent), 2 is
            // Select, 3 is Clear. A zero-width column frees its 35 pixels for the label column.
            // Visible also turns false when a parent is hidden, so the column collapses and comes
            // back with the parent.
            if (EditCommand.Visible)
            {
                EditSelectControlLayout.ColumnStyles[0].Width = 35;
            }
            else
            {
                EditSelectControlLayout.ColumnStyles[0].Width = 0;
            }
        }

        private void EditSelectControlLayout_VisibleChanged_1(object sender, EventArgs e)
        {
            if (SelectCommand.Visible)
            {
                EditSelectControlLayout.ColumnStyles[2].Width = 35;
            }
            else
            {
                EditSelectControlLayout.ColumnStyles[2].Width = 0;
            }
        }

        private void EditSelectControlLayout_VisibleChanged_2(object sender, EventArgs e)
        {
            if (ClearCommand.Visible)
            {
                EditSelectControlLayout.ColumnStyles[3].Width = 35;
            }
            else
            {
                EditSelectControlLayout.ColumnStyles[3].Width = 0;
            }
        }
    }
}
