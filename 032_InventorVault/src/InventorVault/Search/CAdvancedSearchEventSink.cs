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

    }
}
