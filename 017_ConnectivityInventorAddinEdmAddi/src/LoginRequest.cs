/*
 * Carries login parameters through transcript recording and replay. When recording, OnWrite takes
 * the current preferences from EdmSecurity and writes user name, password, server, vault and the
 * anonymous flag as a run of tag-wrapped values in a BSTR. During replay, OnRead parses that
 * string back into the fields. OnExecute then signs in with those fields if a server was read.
 */
using System;
using System.Text;
using Inventor;
using System.Runtime.InteropServices;

namespace Connectivity.InventorAddin.EdmAddin
{
    internal class LoginRequest : EdmChangeRequest
    {
        public LoginRequest()
        {
        }

        Boolean m_isAnonymous;

        /// <summary>
        /// These tag names must match between OnWrite and OnRead. Renaming one stops existing
        /// transcripts from parsing.
        /// </summary>
        String m_kUserName = "UserName";
        String m_kPassword = "Password";
        String m_kServer = "Server";
        String m_kVault = "Vault";
        String m_kIsAnonymous = "Anonymous";

        String m_userName = string.Empty;
        String m_password = string.Empty;
        String m_server = string.Empty;
        String m_vault = string.Empty;



           #region Event Handlers

        // This gets called by a change processor object during a replay notification request.
        // This allows us to do custom code if we require any.
        public override void OnExecute(_Document doc, NameValueMap Context)
        {
            // Sign-in happens only during a replay with a non-empty server. An empty or unparsed
            // transcript therefore does nothing.
            if (IsTranscriptReplay && m_server != null && m_server.Length > 0)
            {
                EdmSecurity.Instance.SignInWithParameters(m_userName, m_password, m_vault, m_server, m_isAnonymous, false);
            }
        }

        public override void OnRead(_Document doc, IntPtr inPtr, NameValueMap Context)
        {
            string inStr = Marshal.PtrToStringBSTR(inPtr);

            // For an empty string the fields keep their initial empty values, so OnExecute skips
            // the sign-in.
            if (inStr == null || inStr.Length < 1) { return; }

            // Extract from our string back into variables
            try
            {
                // If a tag is missing, IndexOf returns -1 and Substring throws. The catch then
                // leaves the fields parsed so far and keeps the rest at their previous values.
                m_userName = GetValueFromString(m_kUserName, inStr);
                m_password = GetValueFromString(m_kPassword, inStr);
                m_server = GetValueFromString(m_kServer, inStr);
                m_vault = GetValueFromString(m_kVault, inStr);
                // Convert.ToBoolean reads the "True" or "False" text that bool.ToString writes in
                // OnWrite. Any other text throws and leaves the flag unchanged.
                m_isAnonymous = Convert.ToBoolean(GetValueFromString(m_kIsAnonymous, inStr));
            }
            catch (System.Exception )
            {
            }
        }

        // Invoked as part of the recording transaction. The request has the option of serializing data, if required
        public override IntPtr OnWrite(_Document doc, NameValueMap Context)
        {
            Connectivity.Common.Vault.LoginPreferences loginPrefs;
            // During replay the fields already hold what OnRead parsed, so they are written back
            // unchanged instead of being re-read from the preferences.
            if (!IsTranscriptReplay)
            {
                EdmLoginPreferences prefs = EdmSecurity.Instance.GetEdmLoginPreferences(out loginPrefs);
                m_userName = prefs.UserName;
                m_password = prefs.Password;
                m_server = prefs.Server;
                m_vault = prefs.VaultName;
                m_isAnonymous = prefs.Anonymous;
            }

            StringBuilder stringBuilder = new StringBuilder();

            stringBuilder.Append(CreateXmlStringFromData(m_kUserName, m_userName));
            stringBuilder.Append(CreateXmlStringFromData(m_kPassword, m_password));
            stringBuilder.Append(CreateXmlStringFromData(m_kServer, m_server));
            stringBuilder.Append(CreateXmlStringFromData(m_kVault, m_vault));
            stringBuilder.Append(CreateXmlStringFromData(m_kIsAnonymous, m_isAnonymous.ToString()));

            string str = stringBuilder.ToString();
            // StringToBSTR allocates unmanaged memory, and the caller receives the pointer.
            return Marshal.StringToBSTR(str);
        }
        #endregion

        /// <summary>
        /// For example, ("Vault", "Main") gives "&lt;Vault&gt;Main&lt;/Vault&gt;". Data is inserted
        /// as is, without escaping.
        /// </summary>
        protected string CreateXmlStringFromData(string element, string data)
        {
            string result = "<" + element + ">";
            result += data;
            result += "</" + element + ">";

            return result;
        }

        /// <summary>
        /// Takes the text between the first opening tag and the last closing tag. For example, with
        /// element "UserName" and xml
        /// "&lt;UserName&gt;bob&lt;/UserName&gt;&lt;Password&gt;x&lt;/Password&gt;", start is 0 +
        /// 10 = 10, end is 13, and Substring(10, 3) gives "bob".
        /// </summary>
        protected string GetValueFromString(string element, string xml)
        {
            string openTag = "<" + element + ">";
            int startData = xml.IndexOf(openTag);
            startData += openTag.Length;
            int endData = xml.LastIndexOf("</" + element + ">");

            string result = xml.Substring(startData, endData - startData);
            return result;
        }
    }
}
