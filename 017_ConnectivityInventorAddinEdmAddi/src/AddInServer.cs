using System;
using System.Runtime.InteropServices;
using Inventor;
using Connectivity.Application.VaultBase;

namespace Connectivity.InventorAddin.EdmAddin
{
    /// <summary>
    /// The COM class Guid must stay identical to kAddinGUID. Inventor identifies the add-in by it.
    /// </summary>
    [GuidAttribute("FFFFFFFF-87FB-40FB-BC8E-F397C40B59F1")]
    public class AddInServer : Inventor.ApplicationAddInServer
    {
        #region Member data
        private EdmAddInServer m_edmAddInServer = null;
   		public const string kAddinGUID = "FFFFFFFF-87FB-40FB-BC8E-F397C40B59F1";
        #endregion

        #region Constructor
        public AddInServer() : base()
		{
            this.m_edmAddInServer = new EdmAddInServer();
		}
        #endregion 

        #region ApplicationAddInServer Members
        public void Activate(ApplicationAddInSite AddInSiteObject, bool FirstTime)
        {
            this.m_edmAddInServer.Activate(AddInSiteObject, FirstTime);
        }

        /// <summary>
        /// Deactivation errors are swallowed so that shutdown continues. The forced collection
        /// afterwards releases COM references held by the dropped server and runs pending
        /// finalizers.
        /// </summary>
        public void Deactivate()
        {
            try
            {
                this.m_edmAddInServer.Deactivate();
            }
            catch { }
            this.m_edmAddInServer = null;
            GC.WaitForPendingFinalizers();
            GC.Collect();
        }

        /// <summary>
        /// Left empty. Commands are not dispatched through this entry point.
        /// </summary>
        public void ExecuteCommand(int CommandID)
        {
            // This method is not really used.
        }

        public object Automation
        {
            get { return this.m_edmAddInServer.Automation; }
        }

        /// <summary>
        /// The registration method is invoked by the Inventor Add-in manager when
        /// an Add-in is selected.
        /// </summary>
        [ComRegisterFunctionAttribute]
        public static void RegisterFunction(System.Type t)
        {
            AddInRegistration.RegisterInventorAddIn(t);
        }
    
        /// <summary>
        /// The unregistration method is invoked by Inventor when the Add-in is unselected.
        /// It's purpose is to allow the Add-in to ensure that it is disposed properly.
        /// </summary>
        [ComUnregisterFunctionAttribute]
        public static void UnregisterFunction(System.Type t)
        {
            AddInRegistration.UnregisterInventorAddIn(t);
        }
        #endregion
    }
}
