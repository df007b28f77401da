using System.Drawing;
using Inventor;

namespace Connectivity.InventorAddin.EdmAddin
{
    abstract partial class Button
    {
        protected Inventor.Application InventorApp;
        protected Inventor.ButtonDefinition ButtonDef;
        private Inventor.ButtonDefinitionSink_OnExecuteEventHandler ButtonHandler;

        protected abstract void OnButtonExecute(Inventor.NameValueMap Context);
        // This is the command execution handler. It must be implemented in the concrete class. 
        // In a language without an override or an implements facility, the method would just 
        // be empty here, but a comment is needed so the code in the button has to be 
        // written in the concrete class. Also, declaring the method abstract here should tell 
        // you that it won't be called unless specifically provided in the child class.

        public Inventor.Application InventorApplication
        {
            get
            {
                return InventorApp;
            }
            set
            {
                InventorApp = value;
            }
        }

        private static stdole.IPictureDisp IconToPicture(System.Drawing.Icon icon)
        {
            // Inventor takes icons only as picture objects, so the Windows Forms icon is wrapped
            // in one (the VB6 compatibility conversion is not in Mono).
            return new IconPicture(icon);
        }
        /// <summary>
        /// All three buttons use this overload, so each is a query-only command under the add-in's
        /// GUID, with the description as both tooltip and description and the same icon for both
        /// sizes.
        /// </summary>
        public ButtonDefinition CreateButtonDefinition(string displayName, string internalName, string Description, Icon standardIcon)
        {
            return CreateButtonDefinition(displayName, internalName,
                         Inventor.CommandTypesEnum.kQueryOnlyCmdType, EdmAddInServer.kAddinGUID_RegFormat,
                         Description, Description,
                         standardIcon, standardIcon,
                         Inventor.ButtonDisplayEnum.kDisplayTextInLearningMode);
            
        }

        public void Detach()
        {
            // Unhooks the execute handler from the button definition so clicks no longer reach
            // this object; ButtonDef must already be set, or this throws.
            ButtonDef.OnExecute -= ButtonHandler;
        }


    }

    #region LoginButton
    class EdmLoginButton : Button
    {
        public EdmLoginButton(Inventor.Application application)
        {
            InventorApp = application;
        }
        protected override void OnButtonExecute(Inventor.NameValueMap Context)
        {
            // In Vault they set the clicked button state back to false for some reason. Doing it here as a precaution
            ButtonDef.Pressed = false;
            EdmSecurity.Instance.OnLoginButtonExecute();
            // Pressed is cleared again after the call as well as before it, so the button is left
            // unpressed whatever the shared component did to it during the click; without this the
            // login button could stay shown as pressed.
            ButtonDef.Pressed = false;
        }
    }
    #endregion

    #region LogoutButton
    class EdmLogoutButton:Button
    {
        public EdmLogoutButton(Inventor.Application application)
        {
            InventorApp = application;
        }
        protected override void OnButtonExecute(Inventor.NameValueMap Context)
        {
            // In Vault they set the clicked button state back to false for some reason. Doing it here as a precaution
            ButtonDef.Pressed = false;
            EdmSecurity.Instance.OnLogoutButtonExecute();
            // Cleared again after logout for the same reason as the login button.
            ButtonDef.Pressed = false;
        }
    }
    #endregion

    #region StatusButton
    class EdmStatusButton : Button
    {
        public EdmStatusButton(Inventor.Application application)
        {
            InventorApp = application;
        }
        protected override void OnButtonExecute(Inventor.NameValueMap Context)
        {
            // In Vault they set the clicked button state back to false for some reason. Doing it here as a precaution
            ButtonDef.Pressed = false;
            EdmSecurity.Instance.StatusDialog();
            // Cleared again after the status dialog returns, for the same reason as the login
            // button.
            ButtonDef.Pressed = false;
        }
    }
    #endregion
}
