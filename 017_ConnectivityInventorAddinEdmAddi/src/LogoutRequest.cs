using System;
using Inventor;

namespace Connectivity.InventorAddin.EdmAddin
{
    internal class LogoutRequest : EdmChangeRequest
    {
        public LogoutRequest()
        {
        }

        // This gets called by a change processor object during a replay notification request.
        // This allows us to do custom code if we require any.
        public override void OnExecute(_Document doc, NameValueMap Context)
        {
            EdmSecurity.Instance.SignOut();
        }

        public override void OnRead(_Document doc, IntPtr inStr, NameValueMap Context)
        {
            // no specific implementation at this time
        }

        // Invoked as part of the recording transaction. The request has the option of serializing data, if required
        public override IntPtr OnWrite(_Document doc, NameValueMap Context)
        {
            // no specific implementation at this time
            return new IntPtr();
        }
    }
}
