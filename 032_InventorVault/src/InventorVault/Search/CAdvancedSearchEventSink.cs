namespace InventorVault.Search {
    internal class CAdvancedSearchEventSink
    {
        /// <summary>
        /// Raw pointer to the owning dialog; this sink never frees it.
        /// </summary>
        private unsafe CSelectVaultFileDialog* m_pParentDlg;

        // Methods
        public unsafe CAdvancedSearchEventSink(CSelectVaultFileDialog* pParent)
        {
            this.m_pParentDlg = pParent;
        }

        /// <summary>
        /// Hooked to the advanced search form's AcceptClosing. The result goes to the owning
        /// native dialog, whose part is out of the build, so the form closes as asked.
        /// </summary>
        public void OnAcceptClosing(object sender, System.ComponentModel.CancelEventArgs e)
        {
        }

    }
}
