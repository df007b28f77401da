using Inventor;

namespace Connectivity.InventorAddin.EdmAddin
{
    internal class EdmLoginChangeDefinition : EdmChangeDefinition
    {
        protected LoginRequest m_loginRequest;

        public EdmLoginChangeDefinition(Inventor.Application application)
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
            m_loginRequest = new LoginRequest();
            m_loginRequest.IsTranscriptReplay = true;
            ExecuteChangeRequest(m_loginRequest, out changeProcessor);
        }
        #endregion

    }
}
