using Inventor;

namespace Connectivity.InventorAddin.EdmAddin
{
    internal class EdmStatusChangeDefinition : EdmChangeDefinition
    {
        protected StatusRequest m_statusRequest;

        public EdmStatusChangeDefinition(Inventor.Application application)
        {
            m_inventorApp = application;
        }

        #region Event Handlers

        /// <summary>
        /// iPart change.OnReplay
        /// Derived classes can override this method if they need something extra before a replay.
        /// </summary>
        protected override void OnReplay(NameValueMap Context, out ChangeProcessor changeProcessor)
        {
            m_statusRequest = new StatusRequest();
            m_statusRequest.IsTranscriptReplay = true;
            ExecuteChangeRequest(m_statusRequest, out changeProcessor);
        }

        #endregion
    }
}
