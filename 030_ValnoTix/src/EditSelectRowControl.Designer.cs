using System;
using System.Windows.Forms;

namespace ValnoTix
{
    public partial class EditSelectRowControl : UserControl
    {
        /// <summary> 
        /// Variabile di progettazione necessaria.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        /// <summary> 
        /// Pulire le risorse in uso.
        /// </summary>
        /// <param name="disposing">ha valore true se le risorse gestite devono essere eliminate, false in caso contrario.</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            if (disposing && (myToolTip != null))
            {
                myToolTip.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Codice generato da Progettazione componenti

        /// <summary> 
        /// Metodo necessario per il supporto della finestra di progettazione. Non modificare 
        /// il contenuto del metodo con l'editor di codice.
        /// </summary>
        private void InitializeComponent()
        {
            this.EditSelectControlLayout = new System.Windows.Forms.TableLayoutPanel();
            this.EditCommand = new System.Windows.Forms.Button();
            this.SelectCommand = new System.Windows.Forms.Button();
            this.VariableName = new System.Windows.Forms.Label();
            this.ClearCommand = new System.Windows.Forms.Button();
            this.EditSelectControlLayout.SuspendLayout();
            this.SuspendLayout();
            // 
            // EditSelectControlLayout
            // 
            this.EditSelectControlLayout.ColumnCount = 4;
            this.EditSelectControlLayout.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 35F));
            this.EditSelectControlLayout.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.EditSelectControlLayout.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 35F));
            this.EditSelectControlLayout.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 35F));
            this.EditSelectControlLayout.Controls.Add(this.EditCommand, 0, 0);
            this.EditSelectControlLayout.Controls.Add(this.SelectCommand, 2, 0);
            this.EditSelectControlLayout.Controls.Add(this.VariableName, 1, 0);
            this.EditSelectControlLayout.Controls.Add(this.ClearCommand, 3, 0);
            this.EditSelectControlLayout.Dock = System.Windows.Forms.DockStyle.Fill;
            this.EditSelectControlLayout.Location = new System.Drawing.Point(0, 0);
            this.EditSelectControlLayout.Margin = new System.Windows.Forms.Padding(0);
            this.EditSelectControlLayout.Name = "EditSelectControlLayout";
            this.EditSelectControlLayout.RowCount = 1;
            this.EditSelectControlLayout.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.EditSelectControlLayout.Size = new System.Drawing.Size(267, 45);
            this.EditSelectControlLayout.TabIndex = 0;
            // 
            // EditCommand
            // 
            this.EditCommand.Dock = System.Windows.Forms.DockStyle.Fill;
            this.EditCommand.Image = global::ValnoTix.Properties.Resources.matita1;
            this.EditCommand.Location = new System.Drawing.Point(0, 0);
            this.EditCommand.Margin = new System.Windows.Forms.Padding(0);
            this.EditCommand.Name = "EditCommand";
            this.EditCommand.Size = new System.Drawing.Size(35, 45);
            this.EditCommand.TabIndex = 1;
            this.EditCommand.UseVisualStyleBackColor = true;
            this.EditCommand.VisibleChanged += new System.EventHandler(this.EditSelectControlLayout_VisibleChanged);
            this.EditCommand.Click += new System.EventHandler(this.EditCommand_Click);
            // 
            // SelectCommand
            // 
            this.SelectCommand.Dock = System.Windows.Forms.DockStyle.Fill;
            this.SelectCommand.Image = global::ValnoTix.Properties.Resources.List_BulletsHS;
            this.SelectCommand.Location = new System.Drawing.Point(197, 0);
            this.SelectCommand.Margin = new System.Windows.Forms.Padding(0);
            this.SelectCommand.Name = "SelectCommand";
            this.SelectCommand.Size = new System.Drawing.Size(35, 45);
            this.SelectCommand.TabIndex = 2;
            this.SelectCommand.UseVisualStyleBackColor = true;
            this.SelectCommand.VisibleChanged += new System.EventHandler(this.EditSelectControlLayout_VisibleChanged_1);
            this.SelectCommand.Click += new System.EventHandler(this.SelectCommand_Click);
            // 
            // VariableName
            // 
            this.VariableName.AutoSize = true;
            this.VariableName.BackColor = System.Drawing.SystemColors.Window;
            this.VariableName.Dock = System.Windows.Forms.DockStyle.Fill;
            this.VariableName.Location = new System.Drawing.Point(38, 0);
            this.VariableName.Name = "VariableName";
            this.VariableName.Size = new System.Drawing.Size(156, 45);
            this.VariableName.TabIndex = 3;
            this.VariableName.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            // 
            // ClearCommand
            // 
            this.ClearCommand.Dock = System.Windows.Forms.DockStyle.Fill;
            this.ClearCommand.Image = global::ValnoTix.Properties.Resources.scopa;
            this.ClearCommand.Location = new System.Drawing.Point(232, 0);
            this.ClearCommand.Margin = new System.Windows.Forms.Padding(0);
            this.ClearCommand.Name = "ClearCommand";
            this.ClearCommand.Size = new System.Drawing.Size(35, 45);
            this.ClearCommand.TabIndex = 4;
            this.ClearCommand.UseVisualStyleBackColor = true;
            this.ClearCommand.VisibleChanged += new System.EventHandler(this.EditSelectControlLayout_VisibleChanged_2);
            this.ClearCommand.Click += new System.EventHandler(this.ClearCommand_Click);
            // 
            // EditSelectRowControl
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.BackColor = System.Drawing.SystemColors.Window;
            this.Controls.Add(this.EditSelectControlLayout);
            this.Margin = new System.Windows.Forms.Padding(0);
            this.Name = "EditSelectRowControl";
            this.Size = new System.Drawing.Size(267, 45);
            this.EditSelectControlLayout.ResumeLayout(false);
            this.EditSelectControlLayout.PerformLayout();
            this.ResumeLayout(false);

        }
        #endregion

        private TableLayoutPanel EditSelectControlLayout;
        public Label VariableName;
        public Button EditCommand;
        public Button SelectCommand;
        public Button ClearCommand;
    }
}
