/*
 * A user control that gathers per-product automation settings: whether to create a DWF attachment,
 * whether that choice applies to all products, and whether to extract BOM and title block data
 * using a chosen extraction template. Templates come from BomExtractorUtils, are sorted with
 * TemplateComparer and cached in m_templates; setting DefaultBomTemplateName or the Load event
 * fills that cache, whichever runs first. Load fills the combo box once and picks the template
 * whose name matches the default name, ignoring case. The event handlers keep m_selectedTemplate,
 * the description box and the enabled state of dependent controls in step, and Template and
 * SelectedBomTemplateName expose the selection only while extraction is checked.
 */
using System;
using System.ComponentModel;
using System.Text;
using System.Windows.Forms;
using Connectivity.BOM.BOMInterfaces;
namespace Connectivity.Explorer.Component
{
    public partial class ProductAutoSettings : UserControl
    {
        public ProductAutoSettings()
        {
            this.InitializeComponent();
        }

        #region Public members
        /// <summary>
        /// Hidden keeps the designer from serializing this value, because the check box itself
        /// holds the state; setting a different value raises CheckedChanged, which re-evaluates the
        /// apply-to-all box.
        /// </summary>
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public bool GenerateDwfAttachment
        {
            get
            {
                return this.m_createDwfAttachmentCheckBox.Checked;
            }
            set
            {
                this.m_createDwfAttachmentCheckBox.Checked = value;
            }
        }

        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public bool GenerateDwfForAll
        {
            get
            {
                return this.m_applyToAllCheckBox.Checked;
            }
            set
            {
                this.m_applyToAllCheckBox.Checked = value;
            }
        }

        /// <summary>
        /// Only stores the flag; the apply-to-all box is not touched until Load runs or the DWF
        /// attachment check box changes.
        /// </summary>
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public bool DisableGenerateDwfForAll
        {
            get
            {
                return m_bDisableGenerateDwfForAll;
            }
            set
            {
                m_bDisableGenerateDwfForAll = value;
            }
        }

        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public bool ExtractBomAndTitleBlock
        {
            get
            {
                return this.m_extractBomAndTitleBlockCheckBox.Checked;
            }
            set
            {
                this.m_extractBomAndTitleBlockCheckBox.Checked = value;
            }
        }

        /// <summary>
        /// Write-only. getTemplateForDefault does work only while m_templates is null, so only the
        /// first set resolves m_selectedTemplate; later sets change only the name that Load uses if
        /// the combo box is still empty.
        /// </summary>
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public string DefaultBomTemplateName
        {
            set
            {
                m_defaultTemplateName = value;

                getTemplateForDefault();
            }
        }

        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public string SelectedBomTemplateName
        {
            get
            {
                // Yields an empty string when extraction is unchecked or nothing is selected, even
                // if m_selectedTemplate is still set.
                if (this.ExtractBomAndTitleBlock && (m_selectedTemplate != null))
                {
                    return m_selectedTemplate.Name;
                }
                else
                {
                    return String.Empty;
                }
            }
        }

        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public IExtractionTemplate Template
        {
            get
            {
                // Same rule as SelectedBomTemplateName, so callers get null instead of a stale
                // template.
                if (this.ExtractBomAndTitleBlock && (m_selectedTemplate != null))
                {
                    return m_selectedTemplate;
                }

                return null;
            }
        }
        #endregion

        #region Private members

        /// <summary>
        /// Sorted cache of available templates; the combo box items are added in this same order,
        /// so a combo index equals an array index.
        /// </summary>
        private IExtractionTemplate[] m_templates;
        /// <summary>
        /// Can stay set while extraction is unchecked, so re-checking restores the earlier choice.
        /// </summary>
        private IExtractionTemplate m_selectedTemplate = null;
        private bool m_bDisableGenerateDwfForAll = false;
        private string m_defaultTemplateName = String.Empty;

        /// <summary>
        /// Loads and sorts the templates only if the cache is empty, then searches for the default
        /// name ignoring case; with templates "Alpha","beta" and default "Beta", it selects "beta".
        /// </summary>
        private void getTemplateForDefault()
        {
            if (m_templates == null)
            {
                m_templates = BomExtractorUtils.GetAvailableTemplates();
                if (m_templates != null)
                    Array.Sort(m_templates, new TemplateComparer());

                if ((m_templates != null) && (m_templates.Length != 0))
                {
                    //find the template in the templates with the read name
                    int nIndex = 0;
                    // Reset first, so a default name that matches nothing leaves the selection
                    // null.
                    m_selectedTemplate = null;
                    foreach (IExtractionTemplate templ in m_templates)
                    {
                        if (String.Compare(templ.Name, m_defaultTemplateName, true) == 0)
                        {
                            m_selectedTemplate = templ;
                            break;
                        }
                        nIndex++;
                    }
                }                
            }
        }

        /// <summary>
        /// Check if for all products
        /// </summary>
        private void m_checkDwfAttachmentCheckBox_CheckedChanged(object sender, EventArgs e)
        {
            // Apply-to-all is usable only when an attachment is requested and the host has not
            // disabled it; otherwise it is also unchecked so no hidden "all" choice remains.
            if (this.m_createDwfAttachmentCheckBox.Checked && (!m_bDisableGenerateDwfForAll))
            {
                this.m_applyToAllCheckBox.Enabled = true;
            }
            else
            {
                //disabled - make sure that if dialog was disabled then the user has to decide for every file
                this.m_applyToAllCheckBox.Checked = false;
                this.m_applyToAllCheckBox.Enabled = false;
            }
        }

        private void m_extractBomAndTitleBlockCheckBox_CheckedChanged(object sender, EventArgs e)
        {
            //toggle the template choice combo box similarly
            if (this.m_extractBomAndTitleBlockCheckBox.Checked)
            {
                if (this.m_templateNamesComboBox.Items.Count > 0)
                {
                    this.m_templateNamesComboBox.Enabled = true;

                    int nIndex = 0;

                    //find the template in the templates with the read name
                    string sDefaultTemplateName = (m_selectedTemplate != null) ? m_selectedTemplate.Name : m_defaultTemplateName;

                    int nDefaultIndex = 0;
                    foreach (IExtractionTemplate templ in m_templates)
                    {
                        if (String.Compare(templ.Name, sDefaultTemplateName, true) == 0)
                        {
                            nDefaultIndex = nIndex;
                            break;
                        }
                        nIndex++;
                    }

                    // Falls back to the first sorted template when no name matches. Setting
                    // SelectedItem also raises SelectedValueChanged, which sets the same
                    // description and selection.
                    m_selectedTemplate = m_templates[nDefaultIndex];
                    m_templateNamesComboBox.SelectedItem = m_selectedTemplate.Name;
                    m_templateDescTextBox.Text = m_selectedTemplate.Description;
                }
            }
            else
            {
                // Clearing the index makes SelectedValueChanged return early; m_selectedTemplate
                // is left as it is.
                this.m_templateNamesComboBox.Enabled = false;
                this.m_templateNamesComboBox.SelectedIndex = -1;
                this.m_templateDescTextBox.Text = String.Empty;
            }
        }

        private void ProductAutoSettings_Load(object sender, EventArgs e)
        {
            // Skips the template lookup when hosted in the designer.
            if (this.DesignMode)
            {
                return;
            }

            // Sets the initial state with the same rule as the DWF attachment handler, which runs
            // only when the check box value changes.
            if (DisableGenerateDwfForAll || !this.m_createDwfAttachmentCheckBox.Checked)
            {
                this.m_applyToAllCheckBox.Enabled = false;
            }

            if (m_templates == null)
            {
                m_templates = BomExtractorUtils.GetAvailableTemplates();

                if (m_templates != null)
                    Array.Sort(m_templates, new TemplateComparer());
            }

            // With no templates, extraction is forced off; the Click handler then reports the
            // error if the user tries to check it.
            if ((m_templates == null) || (m_templates.Length == 0))
            {
                this.m_extractBomAndTitleBlockCheckBox.Checked = false;
                this.m_templateNamesComboBox.Enabled = false;
                return;
            }

            // Guard keeps the items from being added twice.
            if (this.m_templateNamesComboBox.Items.Count == 0)
            {
                int nDefaultIndex = 0;
                int nIndex = 0;

                foreach (IExtractionTemplate templ in m_templates)
                {
                    this.m_templateNamesComboBox.Items.Add(templ.Name);

                    // No break here, so the last case-insensitive match wins; index 0 is used when
                    // none matches.
                    if (String.Compare(templ.Name, m_defaultTemplateName, true) == 0)
                    {
                        nDefaultIndex = nIndex;
                    }

                    nIndex++;
                }

                //go to the explicit template specifying the default template name
                m_selectedTemplate = m_templates[nDefaultIndex];

                if (this.m_extractBomAndTitleBlockCheckBox.Checked)
                {
                    this.m_templateNamesComboBox.SelectedItem = m_selectedTemplate.Name;
                    this.m_templateDescTextBox.Text = m_selectedTemplate.Description;
                }
                else
                {
                    this.m_templateNamesComboBox.SelectedIndex = -1;
                    this.m_templateDescTextBox.Text = String.Empty;

                    this.m_templateNamesComboBox.Enabled = false;
                }
            }
        }

        private void m_extractBomAndTitleBlockCheckBox_Click(object sender, EventArgs e)
        {
            //go for an error if necessary
            if (this.m_templateNamesComboBox.Items.Count == 0)
            {
                this.m_extractBomAndTitleBlockCheckBox.Checked = false;
                string sMessage = CompUtilities.ResourceUtil.GetString("noTemplatesError");
                string sTitle = CompUtilities.ResourceUtil.GetString("templateNotAvailableTitle");
                Connectivity.Common.CommonMessageBox.Show(sMessage, sTitle, Connectivity.Common.ButtonType.OK);
            }
        }
        private void m_templateNamesComboBox_SelectedValueChanged(object sender,EventArgs e)
        {
            // Index -1 comes from clearing the selection; there is nothing to show.
            if (this.m_templateNamesComboBox.SelectedIndex == -1)
                return;

            string sSelectedItem = this.m_templateNamesComboBox.SelectedItem as string;

			int nIndex = this.m_templateNamesComboBox.SelectedIndex;

            // Fast path relying on the combo box and m_templates sharing one order; the comparison
            // here is case-sensitive.
            if (String.Compare(m_templates[nIndex].Name, sSelectedItem) == 0)
            {
                this.m_templateDescTextBox.Text = this.m_templates[nIndex].Description;

                //update the selection
                m_selectedTemplate = m_templates[nIndex];

                return;
            }

            //look up
            foreach (IExtractionTemplate template in m_templates)
            {
                // Fallback search ignoring case; without a break, the last matching template
                // becomes the selection.
                if (String.Compare(template.Name, sSelectedItem, true) == 0)
                {
                    this.m_templateDescTextBox.Text = template.Description;

                    //update the selection
                    m_selectedTemplate = template;
                }
            }
        }
        #endregion
    }
}
