using Inventor;

namespace Connectivity.InventorAddin.EdmAddin
{
    internal abstract class EdmChangeDefinition
    {
        protected Inventor.Application m_inventorApp;
        protected Inventor.ChangeDefinition m_changeDef;
        private Inventor.ChangeDefinitionSink_OnReplayEventHandler ReplayHandler;

        public Inventor.Application InventorApplication
        {
            set { m_inventorApp = value; }
        }

        /// <summary>
        /// Creates the host change definition under the add-in's client id and hooks its replay
        /// event to OnReplay; Detach unhooks it again.
        /// </summary>
        public void CreateChangeDefinition(string internalName, string displayName)
        {
            m_changeDef = m_inventorApp.ChangeManager.Add(EdmAddInServer.kAddinGUID_RegFormat).Add(internalName, displayName);
            ReplayHandler = new Inventor.ChangeDefinitionSink_OnReplayEventHandler(OnReplay);
            ((Inventor.ChangeDefinitionSink_Event)m_changeDef).OnReplay += ReplayHandler;
        }

        /// <summary>
        /// Generic implementation down at the request level.
        /// Request are created by the Deriving/concrete definitions. 
        /// </summary>
        public void ExecuteChangeRequest(EdmChangeRequest changeRequest, out Inventor.ChangeProcessor changeProcessor)
        {
            changeProcessor = m_changeDef.CreateChangeProcessor();
            changeRequest.Execute(this, changeProcessor);
        }

        /// <summary>
        /// iPart change.OnReplay
        /// Derived classes can override this method if they need something extra before a replay.
        /// </summary>
        protected abstract void OnReplay(Inventor.NameValueMap Context, out Inventor.ChangeProcessor changeProcessor);

        public void Detach()
        {
            ((Inventor.ChangeDefinitionSink_Event)m_changeDef).OnReplay -= ReplayHandler;
        }

        public virtual void TerminateReplay()
        {
            // does nothing.
        }
    }

}
