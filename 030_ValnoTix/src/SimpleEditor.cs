/*
 * A modal plain-text editor: the caller fills EditorText, may set the button captions with
 * TraslateButtonText, shows the form, then reads DialogResult and EditorText. OK, Cancel and Esc
 * each set DialogResult and close the form.
 */
using System;
using System.Windows.Forms;
namespace ValnoTix
{
    public partial class SimpleEditor : Form
    {
        public SimpleEditor()
        {
            InitializeComponent();
        }

        //Questo metodo attribuisce il nome ai tasti di ok e annulla
        public void TraslateButtonText(string oktext, string canceltext)
        {
            this.MyOkButton.Text = oktext;
            this.MyCancelButton.Text = canceltext;
        }

        public string EditorText
        {
            get
            {
                return this.EditorTextBox.Text;
            }
            set
            {
                this.EditorTextBox.Text = value;
            }
        }

        //Se viene premuto ESC esco dall'applicazione come se avessi premuto il pulsante ANNULLA
        private void EditorTextBox_KeyDown(object sender, KeyEventArgs e)
        {
            // KeyPreview is on and this handler is attached to the form itself, so Esc cancels
            // even while the multiline text box has focus.
            if (e.KeyCode == Keys.Escape)
            {
                this.DialogResult = DialogResult.Cancel;
                this.Close();
            }
        }

        private void MyOkButton_Click(object sender, EventArgs e)
        {
            this.DialogResult = DialogResult.OK;
            this.Close();
        }

        private void MyCancelButton_Click(object sender, EventArgs e)
        {
            this.DialogResult = DialogResult.Cancel;
            this.Close();
        }
    }
}
