/*
 * Wizard page that lets the user keep the report's original row order or sort it on one column,
 * ascending or descending. The wizard constructor takes the shared ReportWizardDataModel from the
 * dialog, and Populate fills the column list with its sorted non-input property names and restores
 * the sort saved in the model. OnNextButtonPressed writes the choice back to the model and
 * relabels the dialog's buttons. The parameterless constructor only builds the controls, leaving
 * the wizard and model null, so the page needs the wizard constructor before Populate or Next can
 * run.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

using Connectivity.Common;
using Connectivity.Explorer.Framework;

namespace Connectivity.Explorer.Component
{
	/// <summary>
	/// Summary description for ReportWizardSort.
	/// </summary>
	public class ReportWizardSort : System.Windows.Forms.UserControl, WizardDialog.IPage
	{
        private Label label1;
        private RadioButton m_originalSort;
        private RadioButton m_sortOn;
        private GroupBox m_sortOrder;
        private RadioButton m_descending;
        private RadioButton m_ascending;
        private ListBox m_columns;
        private Label label2;
        private WizardDialog m_wizard;
        private ReportWizardDataModel m_reportWizardDataModel;
		private System.ComponentModel.IContainer components = null;

		/// <summary>
		/// Chains to the parameterless constructor so the controls exist before Populate fills
		/// them.
		/// </summary>
		public ReportWizardSort(WizardDialog wizard) : this()
		{ 
			m_wizard = wizard;
			m_wizard.HelpKeyword = "ID_ReportWiz4.htm";
			m_reportWizardDataModel = wizard.DataModel as ReportWizardDataModel;
			Populate();
		}

		/// <summary> 
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if (components != null) 
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		#region Component Designer generated code
		/// <summary> 
		/// Required method for Designer support - do not modify 
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(ReportWizardSort));
            this.label1 = new System.Windows.Forms.Label();
            this.m_originalSort = new System.Windows.Forms.RadioButton();
            this.m_sortOn = new System.Windows.Forms.RadioButton();
            this.m_sortOrder = new System.Windows.Forms.GroupBox();
            this.m_descending = new System.Windows.Forms.RadioButton();
            this.m_ascending = new System.Windows.Forms.RadioButton();
            this.m_columns = new System.Windows.Forms.ListBox();
            this.label2 = new System.Windows.Forms.Label();
            this.m_sortOrder.SuspendLayout();
            this.SuspendLayout();
            // 
            // label1
            // 
            resources.ApplyResources(this.label1, "label1");
            this.label1.Name = "label1";
            // 
            // m_originalSort
            // 
            resources.ApplyResources(this.m_originalSort, "m_originalSort");
            this.m_originalSort.Checked = true;
            this.m_originalSort.Name = "m_originalSort";
            this.m_originalSort.TabStop = true;
            this.m_originalSort.UseVisualStyleBackColor = true;
            // 
            // m_sortOn
            // 
            resources.ApplyResources(this.m_sortOn, "m_sortOn");
            this.m_sortOn.Name = "m_sortOn";
            this.m_sortOn.UseVisualStyleBackColor = true;
            this.m_sortOn.CheckedChanged += new System.EventHandler(this.m_sortOn_CheckedChanged);
            // 
            // m_sortOrder
            // 
            resources.ApplyResources(this.m_sortOrder, "m_sortOrder");
            this.m_sortOrder.Controls.Add(this.m_descending);
            this.m_sortOrder.Controls.Add(this.m_ascending);
            this.m_sortOrder.ForeColor = System.Drawing.Color.Black;
            this.m_sortOrder.Name = "m_sortOrder";
            this.m_sortOrder.TabStop = false;
            // 
            // m_descending
            // 
            resources.ApplyResources(this.m_descending, "m_descending");
            this.m_descending.Name = "m_descending";
            this.m_descending.TabStop = true;
            this.m_descending.UseVisualStyleBackColor = true;
            // 
            // m_ascending
            // 
            resources.ApplyResources(this.m_ascending, "m_ascending");
            this.m_ascending.Name = "m_ascending";
            this.m_ascending.TabStop = true;
            this.m_ascending.UseVisualStyleBackColor = true;
            // 
            // m_columns
            // 
            resources.ApplyResources(this.m_columns, "m_columns");
            this.m_columns.FormattingEnabled = true;
            this.m_columns.Name = "m_columns";
            // 
            // label2
            // 
            resources.ApplyResources(this.label2, "label2");
            this.label2.Name = "label2";
            // 
            // ReportWizardSort
            // 
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.label2);
            this.Controls.Add(this.m_columns);
            this.Controls.Add(this.m_sortOrder);
            this.Controls.Add(this.m_sortOn);
            this.Controls.Add(this.m_originalSort);
            this.Controls.Add(this.label1);
            this.Name = "ReportWizardSort";
            resources.ApplyResources(this, "$this");
            this.m_sortOrder.ResumeLayout(false);
            this.m_sortOrder.PerformLayout();
            this.ResumeLayout(false);
            this.PerformLayout();

        }
		#endregion

		public ReportWizardSort()
		{
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();
        }

        #region IPage Members

        public bool OnNextButtonPressed(WizardDialog workFlow)
        {
            if (!m_originalSort.Checked)
            {
                if (m_columns.SelectedItem == null)
                {
                    // With sorting selected but no column chosen, the model and buttons stay
                    // untouched, yet the page still returns true.
                    return true;
                }
                else
                {
                    m_reportWizardDataModel.SortPropertyName = m_columns.SelectedItem.ToString();
                    // If neither order button is checked, IsAscending keeps its earlier value.
                    if (m_ascending.Checked)
                    {
                        m_reportWizardDataModel.IsAscending = true;
                    }
                    if (m_descending.Checked)
                    {
                        m_reportWizardDataModel.IsAscending = false;
                    }
                }
            }
            else
            {
                // An empty SortPropertyName is what Populate reads back as original order.
                m_reportWizardDataModel.SortPropertyName = string.Empty;
            }

            workFlow.DataModel = m_reportWizardDataModel;

            // Modify the buttons.
            m_wizard.NextButtonStyle.Enabled = false;
            m_wizard.CancelButtonStyle.Enabled = false;
            m_wizard.CancelButtonStyle.Text = CompUtilities.ResourceUtil.GetString("reportWizardFinishButtonText");

            return true;
        }

        public bool OnBackButtonPressed(WizardDialog workFlow)
        {
            return true;
        }

        #endregion

        private void m_sortOn_CheckedChanged(object sender, EventArgs e)
        {
            // Turning sorting on preselects the first column and ascending so Next has a complete
            // choice; turning it off clears the column and both order buttons.
            if (m_sortOn.Checked)
            {
                if(m_columns.Items.Count > 0)
                {
                    m_columns.SelectedIndex = 0;
                }
                m_columns.Enabled      = true;
                m_sortOrder.Enabled    = true;
                m_ascending.Enabled    = true;
                m_descending.Enabled   = true;
                m_ascending.Checked  = true;
            }
            else
            {
                m_columns.SelectedIndex = -1;
                m_columns.Enabled      = false;
                m_sortOrder.Enabled    = false;
                m_ascending.Enabled    = false;
                m_descending.Enabled   = false;
                m_ascending.Checked  = false;
                m_descending.Checked = false;
            }
        }

        private void Populate()
        {
            try
            {
                string [] propertyNames = m_reportWizardDataModel.GetAllNonInputPropertyNames();

                // Verify that if returned names are not null.
                if(propertyNames == null)
                {
                    // With no names there is nothing to sort on, so only original order stays
                    // selectable; the early return also skips restoring the saved sort.
                    m_sortOn.Enabled = false;
                    return;
                }

                System.Array.Sort(propertyNames);

                if(propertyNames != null)
                {
                    foreach(string name in propertyNames)
                    {
                        m_columns.Items.Add(name);
                    }
                }
            }
            catch(Exception ex)
            {
                // The error is shown and the saved sort is still restored, against whatever names
                // were added before the failure.
                CommonMessageBox.Show(ex);
            }

            if(m_reportWizardDataModel.SortPropertyName == string.Empty)
            {
                m_originalSort.Checked = true;
            }
            else
            {
                // Checking m_sortOn runs m_sortOn_CheckedChanged, which selects column 0 and
                // ascending, so the saved column and order must be applied after it to override
                // those defaults.
                m_sortOn.Checked = true;
                m_columns.SelectedItem = m_reportWizardDataModel.SortPropertyName;
                m_ascending.Checked  = m_reportWizardDataModel.IsAscending;
                m_descending.Checked = !m_reportWizardDataModel.IsAscending;
            }
        }
    }
}
