/*
 * Keeps one shared, lazily built prompt registry for the AutoCAD add-in and fills it with prompt
 * definitions whose text, context and title come from this assembly's resource strings. The first
 * read of PromptManager creates the registry under a version- and profile-prefixed category and
 * registers the fixed prompts plus those gated by the static preference flags. Every read of
 * PromptManager also re-checks the Vault connection for the item service proxy, and a change in
 * that answer adds or drops the property check-out prompt. ReCreate discards the registry so the
 * next read rebuilds it, and the public methods taking PromptIDs toggle single optional prompts on
 * the existing registry.
 */
using System;
using System.Windows.Forms;
using Connectivity.Common;
using Connectivity.Common.Vault;
using Connectivity.Explorer.Framework;
using Connectivity.Application.VaultBase;

namespace Connectivity.AutoCAD.Forms
{
	/// <summary>
	/// All state and members are static, so every caller in the process shares one registry and one
	/// set of flags.
	/// </summary>
	public class ACADAddInPromptManager
	{
		// singleton
		private static Connectivity.Common.PromptManager m_instance = null;

		/// <summary>
		/// Assigned from the proxy check on each PromptManager read; writing this field directly
		/// skips the prompt refresh that the isPSServer setter performs.
		/// </summary>
		public static bool m_isPSServer = false;

		// SetPreferences
		private static bool m_bShowPropertyPrompts = true;
		/// <summary>
		/// Read only inside InitalizePrompts, so a change after the registry exists takes effect
		/// only through ReCreate or the PromptIDs add and remove methods.
		/// </summary>
		private static bool m_bShowCheckInOnDrawingClose = true;
		/// <summary>
		/// Also read only when the registry is built; when true, both the active-file and
		/// non-active-file auto check-in prompts are registered.
		/// </summary>
		private static bool m_bShowAutoCheckin = false;

		private static ResourceUtil m_resourceUtil =
			new ResourceUtil("Connectivity.AutoCAD.Forms.Resource", 
			System.Reflection.Assembly.GetExecutingAssembly());

		/// <summary>
		/// Names the optional prompts callers can toggle; each member maps to one string prompt ID,
		/// for example eCheckinOnDocClose to "chkInOnCloseTitle".
		/// </summary>
		public enum PromptIDs
		{
			eAutoCheckinActiveFile = 0,
			eAutoCheckinNonActiveFile,
			eChkOutProperties,
			eCheckinOnDocClose
		}

		/// <summary>
		/// Keep a singleton instance
		/// </summary>
		public static Connectivity.Common.PromptManager PromptManager
		{
			get
			{
                // Built once; the category joins version, profile and a fixed name, so version "V"
                // and profile "P" give "V.P.ACADAddIn Prompts", and with both unset it is
                // "..ACADAddIn Prompts".
                if (m_instance == null)
				{
					string PM_REG_CAT = PreferenceProfile.PrefixCatWithVersionAndProfile("ACADAddIn Prompts");
					m_instance = new Connectivity.Common.PromptManager(PM_REG_CAT, ExplorerApp.GlobalPreferences);
					// m_instance has to be assigned before this call, because every registration
					// helper writes through m_instance.
					InitalizePrompts();
				}

                // Runs on every read, not only the first; VaultManager and its Connection are
                // dereferenced without a null check, so they must exist whenever PromptManager is
                // read.
                VaultConnectionManager vaultConnectionManager = VaultExplorerAppBase.Instance.VaultManager;

                // Goes through the property rather than the field, so a changed result immediately
                // adds or removes the property check-out prompt, while an unchanged result does
                // nothing.
                isPSServer =
                    vaultConnectionManager.Connection.IsProxyDiscovered("Connectivity.Proxies.Item",
                    "Connectivity.Proxies.Item.ItemServiceMethods");

				return m_instance;
			}
		}

		/// <summary>
		/// The setter refreshes prompts only when the value actually changes and the registry
		/// exists; before the first build, InitalizePrompts applies the stored value instead.
		/// </summary>
		public static bool isPSServer
		{
			get { return m_isPSServer; }
			set
			{
				if (m_isPSServer != value)
				{
					m_isPSServer = value;

					if (m_instance != null)
						ShowOrHidePrompts();
				}
			}
		}

		/// <summary>
		/// Read by ShowOrHidePrompts, so a change takes effect at the next registry build or the
		/// next change of isPSServer.
		/// </summary>
		public static bool ShowPropertyPrompts
		{
			get { return m_bShowPropertyPrompts; }
			set { m_bShowPropertyPrompts = value; }
		}

		public static bool ShowCheckInOnDrawingClose
		{
			get { return m_bShowCheckInOnDrawingClose; }
			set { m_bShowCheckInOnDrawingClose = value; }
		}

		public static bool ShowAutoCheckin
		{
			get { return m_bShowAutoCheckin; }
			set { m_bShowAutoCheckin = value; }
		}

		/// <summary>
		/// Call this if the profile changes to force recreation of profile dependent settings
		/// </summary>
		public static PromptManager ReCreate()
		{
			// Clearing the field makes the getter build a new registry under the category for the
			// current version and profile, re-reading every preference flag and re-running the
			// server check.
			if (m_instance != null)
			{
				m_instance = null;
			}
			return PromptManager;
		}

		//--------------------------------------
		#region Private methods
		/// <summary>
		/// Initialize all the prompts
		/// </summary>
		private static void InitalizePrompts()
		{
			// Each call passes ID, message, context and title, then style, default, user and
			// escape responses and the instruction; every prompt registered in this method
			// includes the don't-ask-again instruction.
			AddPromptItem("notChkedOutTitle",
				m_resourceUtil.GetString("chkOutNotCheckedOut"),
				m_resourceUtil.GetString("Check Out Edit"),
				m_resourceUtil.GetString("notChkedOutTitle"),
				EPromptStyle.Critical,
				EPromptResponse.Yes,
				EPromptResponse.None,
				EPromptResponse.None,
				EPromptInstruction.CheckForDontAskAgain);

			AddPromptItem("openFromVaultnotCheckedOut",
				m_resourceUtil.GetString("chkOutNotCheckedOut"),
				m_resourceUtil.GetString("Open From Vault"),
				m_resourceUtil.GetString("notChkedOutTitle"),
				EPromptStyle.Critical,
				EPromptResponse.Help,
				EPromptResponse.None,
				EPromptResponse.None,
				EPromptInstruction.CheckForDontAskAgain);

			AddPromptItem("downloadFileVersionCheckedOutFile",
				m_resourceUtil.GetString("downloadFileVersionCheckedOutFile"),
				m_resourceUtil.GetString("Get Latest Version"),
				m_resourceUtil.GetString("confirmFileReplace"),
				EPromptStyle.Critical,
				EPromptResponse.Yes,
				EPromptResponse.None,
				EPromptResponse.None,
				EPromptInstruction.CheckForDontAskAgain);

			AddPromptItem("undoChkOutLatest",
				m_resourceUtil.GetString("undoChkOutLatest"),
				m_resourceUtil.GetString("Undo Check Out"),
				m_resourceUtil.GetString("confirmFileReplace"),
				EPromptStyle.Critical,
				EPromptResponse.No,
				EPromptResponse.None,
				EPromptResponse.None,
				EPromptInstruction.CheckForDontAskAgain);

			AddPromptItem("chkOutGetLatest",
				m_resourceUtil.GetString("chkOutGetLatest"),
				m_resourceUtil.GetString("Check Out"),
				m_resourceUtil.GetString("chkOutGetLatestTitle"),
				EPromptStyle.Critical,
				EPromptResponse.No,
				EPromptResponse.None,
				EPromptResponse.None,
				EPromptInstruction.CheckForDontAskAgain);

			AddPromptItem("chkOutMustForEdit",
				m_resourceUtil.GetString("chkOutMustForEdit"),
				m_resourceUtil.GetString("XREF Edit"),
				m_resourceUtil.GetString("notChkedOutTitle"),
				EPromptStyle.Critical,
				EPromptResponse.No,
				EPromptResponse.None,
				EPromptResponse.None,
				EPromptInstruction.CheckForDontAskAgain);
															
			AddPromptItem("getOlderVersion",
				m_resourceUtil.GetString("getOlderVersion"),
				m_resourceUtil.GetString("Reload"),
				m_resourceUtil.GetString("getLatestTitle"),
				EPromptStyle.Critical,
				EPromptResponse.No,
				EPromptResponse.None,
				EPromptResponse.None,
				EPromptInstruction.CheckForDontAskAgain);

			AddPromptItem("chkOutOlderVersion",
				m_resourceUtil.GetString("chkOutOlderVersion"),
				m_resourceUtil.GetString("Check Out"),
				m_resourceUtil.GetString("confirmFileReplace"),
				EPromptStyle.Critical,
				EPromptResponse.No,
				EPromptResponse.None,
				EPromptResponse.None,
				EPromptInstruction.CheckForDontAskAgain);

			AddPromptItem("chkOutNewerVersion",
				m_resourceUtil.GetString("chkOutNewerVersion"),
				m_resourceUtil.GetString("Check Out"),
				m_resourceUtil.GetString("getLatestTitle"),
				EPromptStyle.Critical,
				EPromptResponse.Cancel,
				EPromptResponse.None,
				EPromptResponse.None,
				EPromptInstruction.CheckForDontAskAgain);

			AddPromptItem("getNewerVersion",
				m_resourceUtil.GetString("getNewerVersion"),
				m_resourceUtil.GetString("Get Latest Version"),
				m_resourceUtil.GetString("getLatestTitle"),
				EPromptStyle.Critical,
				EPromptResponse.No,
				EPromptResponse.None,
				EPromptResponse.None,
				EPromptInstruction.CheckForDontAskAgain);

			// Registered only if the flag is set at build time; otherwise no prompt with this ID
			// exists until AddPromptItem(PromptIDs.eCheckinOnDocClose) is called.
			if (m_bShowCheckInOnDrawingClose)
			{
				AddPromptItem("chkInOnCloseTitle",
					m_resourceUtil.GetString("chkInOnClose"),
					m_resourceUtil.GetString("Check In Close"),
					m_resourceUtil.GetString("chkInOnCloseTitle"),
					EPromptStyle.Information,
					EPromptResponse.Yes,
					EPromptResponse.None,
					EPromptResponse.None,
					EPromptInstruction.CheckForDontAskAgain);
			}

			if (m_bShowAutoCheckin)
			{
				// The instruction combines two flags with bitwise OR, adding CheckboxChecked,
				// which the non-active-file prompt below leaves out.
				AddPromptItem("autoCheckinActiveFile",
					m_resourceUtil.GetString("autoCheckinActiveFile"),
					m_resourceUtil.GetString("Auto Check In"),
					m_resourceUtil.GetString("autoCheckinTitle"),
					EPromptStyle.Critical,
					EPromptResponse.Yes,
					EPromptResponse.None,
					EPromptResponse.None,
					EPromptInstruction.CheckForDontAskAgain | 
					EPromptInstruction.CheckboxChecked);

				AddPromptItem("autoCheckinNonActiveFile",
					m_resourceUtil.GetString("autoCheckinNonActiveFile"),
					m_resourceUtil.GetString("Auto Check In"),
					m_resourceUtil.GetString("autoCheckinTitle"),
					EPromptStyle.Critical,
					EPromptResponse.Yes,
					EPromptResponse.None,
					EPromptResponse.None,
					EPromptInstruction.CheckForDontAskAgain);
			}

			AddPromptItem("filesNotSavedMessage",
				m_resourceUtil.GetString("filesNotSavedMessage"),
				m_resourceUtil.GetString("Check In"),
				m_resourceUtil.GetString("filesNotSaved"),
				EPromptStyle.Critical,
				EPromptResponse.No,
				EPromptResponse.None,
				EPromptResponse.None,
				EPromptInstruction.CheckForDontAskAgain);

            // This one is always shown
            AddPromptItem("deleteWorkingCopy",
                m_resourceUtil.GetString("deleteWorkingCopy"),
                m_resourceUtil.GetString("deleteWorkingCopyTitle"),
                m_resourceUtil.GetString("deleteWorkingCopyTitle"),
                EPromptStyle.Information,
                EPromptResponse.Cancel,
                EPromptResponse.None,
                EPromptResponse.None,
                EPromptInstruction.CheckForDontAskAgain);

			AddPromptItem("deleteWorkingCopyAndItsChildren",
				m_resourceUtil.GetString("deleteWorkingCopyAndItsChildren"),
				m_resourceUtil.GetString("deleteWorkingCopyTitle"),
				m_resourceUtil.GetString("deleteWorkingCopyTitle"),
				EPromptStyle.Information,
				EPromptResponse.Yes,
				EPromptResponse.None,
				EPromptResponse.None,
				EPromptInstruction.CheckForDontAskAgain);

            AddPromptItem("deleteWorkingCopyAndItsChildren_folderCheckin",
                    m_resourceUtil.GetString("deleteWorkingCopyAndItsChildren_folderCheckin"),
                    m_resourceUtil.GetString("deleteWorkingCopyTitle"),
                    m_resourceUtil.GetString("deleteWorkingCopyTitle"),
                    EPromptStyle.Information,
                    EPromptResponse.Yes,
                    EPromptResponse.None,
                    EPromptResponse.None,
                    EPromptInstruction.CheckForDontAskAgain);

			AddPromptItem("reloadWithUnsavedEdits",
				m_resourceUtil.GetString("reloadWithUnsavedEdits"),
				m_resourceUtil.GetString("reloadWithUnsavedEditsTitle"),
				m_resourceUtil.GetString("reloadWithUnsavedEditsTitle"),
				EPromptStyle.Critical,
				EPromptResponse.Yes,
				EPromptResponse.None,
				EPromptResponse.None,
				EPromptInstruction.CheckForDontAskAgain);

			// Built directly rather than through the helper so a restriction can be attached
			// before registration; it is the only prompt here with the CriticalHelp style and a
			// Help escape response.
			PromptItem pi = new PromptItem("downloadRemoteFileMessage",
				m_resourceUtil.GetString("downloadRemoteFileMessage"),
				m_resourceUtil.GetString("downloadFileContext"),
				m_resourceUtil.GetString("downloadFileWarningTitle"),
				EPromptStyle.CriticalHelp,
				EPromptResponse.No,
				EPromptResponse.None,
				EPromptResponse.Help,
				EPromptInstruction.CheckForDontAskAgain);  

			// The restriction pairs the Help response with the don't-ask-again and
			// checkbox-checked instruction flags.
			pi.AddRestriction( new PromptRestriction(EPromptResponse.Help, EPromptInstruction.CheckForDontAskAgain | EPromptInstruction.CheckboxChecked));
			AddPromptItem(pi);

			// Runs last, with whatever m_isPSServer holds at this point; the getter's server check
			// that follows may flip the value and run the toggle again.
			ShowOrHidePrompts();
		}

		/// <summary>
		/// Wraps the arguments into a PromptItem and registers it; m_instance must already be
		/// non-null.
		/// </summary>
		private static void AddPromptItem(string strID, 
			string strText, 
			string strContext, 
			string strTitle, 
			EPromptStyle eStyle, 
			EPromptResponse eDefaultRes,
			EPromptResponse eUserRes, 
			EPromptResponse eEscRes,
			EPromptInstruction eInst)
		{
			PromptItem prompt = new PromptItem(strID, strText, strContext, strTitle, eStyle, 
				eDefaultRes, eUserRes, eEscRes, eInst);
			m_instance.RegisterPromptItem(prompt);
		}

		private static void AddPromptItem(PromptItem prompt)
		{
			m_instance.RegisterPromptItem(prompt);
		}

		private static void RemovePromptItem(string strID)
		{
			m_instance.UnregisterPromptItem(strID);
		}

		//--------------------------------------
		//Public methods
		public static void AddPromptItem(PromptIDs promptId)
		{
			// Each case first unregisters the prompt's ID and then registers a fresh definition,
			// so repeated calls re-register rather than add under the same ID twice; m_instance
			// must already exist, which only a PromptManager read ensures.
			switch (promptId)
			{
				case PromptIDs.eAutoCheckinActiveFile:
					RemovePromptItem(PromptIDs.eAutoCheckinActiveFile);

					AddPromptItem("autoCheckinActiveFile",
						m_resourceUtil.GetString("autoCheckinActiveFile"),
						m_resourceUtil.GetString("Auto Check In"),
						m_resourceUtil.GetString("autoCheckinTitle"),
						EPromptStyle.Critical,
						EPromptResponse.Yes,
						EPromptResponse.None,
						EPromptResponse.None,
						EPromptInstruction.CheckForDontAskAgain |
						EPromptInstruction.CheckboxChecked);
					break;
					
				case PromptIDs.eAutoCheckinNonActiveFile:
					RemovePromptItem(PromptIDs.eAutoCheckinNonActiveFile);

					AddPromptItem("autoCheckinNonActiveFile",
						m_resourceUtil.GetString("autoCheckinNonActiveFile"),
						m_resourceUtil.GetString("Auto Check In"),
						m_resourceUtil.GetString("autoCheckinTitle"),
						EPromptStyle.Critical,
						EPromptResponse.Yes,
						EPromptResponse.None,
						EPromptResponse.None,
						EPromptInstruction.CheckForDontAskAgain);
					break;
				case PromptIDs.eCheckinOnDocClose:
					RemovePromptItem(PromptIDs.eCheckinOnDocClose);

					AddPromptItem("chkInOnCloseTitle",
						m_resourceUtil.GetString("chkInOnClose"),
						m_resourceUtil.GetString("Check In Close"),
						m_resourceUtil.GetString("chkInOnCloseTitle"),
						EPromptStyle.Information,
						EPromptResponse.Yes,
						EPromptResponse.None,
						EPromptResponse.None,
						EPromptInstruction.CheckForDontAskAgain);
					break;
				case PromptIDs.eChkOutProperties:
					RemovePromptItem(PromptIDs.eChkOutProperties);

					// Same definition as in ShowOrHidePrompts, but registered regardless of
					// isPSServer and ShowPropertyPrompts.
					AddPromptItem("chkOutProperties",
						m_resourceUtil.GetString("chkOutProperties"),
						m_resourceUtil.GetString("Check Out"),
						m_resourceUtil.GetString("chkInChkoutPropertiesTitle"),
						EPromptStyle.Information,
						EPromptResponse.Yes,
						EPromptResponse.Yes,
						EPromptResponse.Cancel,
						EPromptInstruction.CheckForDontAskAgain );
					break;
			}
		}

		/// <summary>
		/// Maps each PromptIDs value to the string ID used at registration; a value outside the
		/// four cases does nothing.
		/// </summary>
		public static void RemovePromptItem(PromptIDs promptId)
		{
			switch (promptId)
			{ 
				case PromptIDs.eAutoCheckinActiveFile:
					RemovePromptItem("autoCheckinActiveFile");
					break;
				case PromptIDs.eAutoCheckinNonActiveFile:
					RemovePromptItem("autoCheckinNonActiveFile");
					break;
				case PromptIDs.eCheckinOnDocClose:
					RemovePromptItem("chkInOnCloseTitle");
					break;
				case PromptIDs.eChkOutProperties:
					RemovePromptItem("chkOutProperties");
					break;
			}
		}

		/// <summary>
		/// Some prompts are shown if the server is PowerSupply only
		/// In that case isPSServer is true
		/// </summary>
		private static void ShowOrHidePrompts()
		{
			// Both conditions are needed to register the prompt; a PS server with
			// ShowPropertyPrompts false, for example, takes the removal path.
			if (m_isPSServer && m_bShowPropertyPrompts)
			{
				AddPromptItem("chkOutProperties",
					m_resourceUtil.GetString("chkOutProperties"),
					m_resourceUtil.GetString("Check Out"),
					m_resourceUtil.GetString("chkInChkoutPropertiesTitle"),
					EPromptStyle.Information,
					EPromptResponse.Yes,
					EPromptResponse.Yes,
					EPromptResponse.Cancel,
					EPromptInstruction.CheckForDontAskAgain);
			}
			else
			{
				RemovePromptItem("chkOutProperties");
			}
		}

		#endregion Private Methods
	}
}
