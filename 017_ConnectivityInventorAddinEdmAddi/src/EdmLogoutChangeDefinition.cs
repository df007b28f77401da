using Inventor;

namespace Connectivity.InventorAddin.EdmAddin
{
    internal class EdmLogoutChangeDefinition : EdmChangeDefinition
    {
        protected LogoutRequest m_logoutRequest;

        public EdmLogoutChangeDefinition(Inventor.Application application)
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
            m_logoutRequest = new LogoutRequest();
            m_logoutRequest.IsTranscriptReplay = true;
            ExecuteChangeRequest(m_logoutRequest, out changeProcessor);
        }

        #endregion
    }
}
