using System;
using System.Collections;
using System.Windows.Forms;

namespace Connectivity.Common
{
	/// <summary>
	/// The prompts of one application, their remembered answers kept in the global preferences
	/// under the manager's category (one value per prompt id). A prompt whose answer is
	/// remembered is not asked again: Prompt returns that answer at once.
	/// </summary>
	public class PromptManager
	{
		private string m_category;
		private GlobalPreferences m_preferences;
		private ArrayList m_items = new ArrayList();

		public PromptManager(string category, GlobalPreferences preferences)
		{
			m_category = category;
			m_preferences = preferences;
		}

		public string Category
		{
			get { return m_category; }
		}

		/// <summary>
		/// The registered prompts in the order they were registered.
		/// </summary>
		public PromptItem[] PromptItems
		{
			get { return (PromptItem[])m_items.ToArray(typeof(PromptItem)); }
		}

		/// <summary>
		/// Adds a prompt, replacing one of the same id, and gives it its stored answer if one is
		/// stored.
		/// </summary>
		public void RegisterPromptItem(PromptItem item)
		{
			UnregisterPromptItem(item.Id);
			m_items.Add(item);
			LoadPromptItem(item);
		}

		public void UnregisterPromptItem(string id)
		{
			PromptItem item = GetPromptItem(id);
			if (item != null)
				m_items.Remove(item);
		}

		public PromptItem GetPromptItem(string id)
		{
			foreach (PromptItem item in m_items)
			{
				if (item.Id == id)
					return item;
			}
			return null;
		}

		/// <summary>
		/// Reads the stored answers of all registered prompts again.
		/// </summary>
		public void InitializePromptManager()
		{
			foreach (PromptItem item in m_items)
				LoadPromptItem(item);
		}

		/// <summary>
		/// Stores the answers of all registered prompts and saves the preferences.
		/// </summary>
		public void SavePromptItems()
		{
			foreach (PromptItem item in m_items)
				m_preferences.Set(m_category, item.Id, item.UserResponse.ToString());
			m_preferences.Save();
		}

		/// <summary>
		/// Asks the prompt id, unless its answer is remembered. An answer given with "don't ask
		/// again" ticked is remembered and saved when the prompt allows it. An id that is not
		/// registered gives None.
		/// </summary>
		public EPromptResponse Prompt(string id, IWin32Window owner)
		{
			PromptItem item = GetPromptItem(id);
			if (item == null)
				return EPromptResponse.None;
			if (item.UserResponse != EPromptResponse.None)
				return item.UserResponse;

			EPromptResponse response;
			bool dontAskAgain;
			using (PromptDialog dialog = new PromptDialog(item))
			{
				dialog.ShowDialog(owner);
				response = dialog.Response;
				dontAskAgain = dialog.DontAskAgain;
			}

			if (dontAskAgain && item.CanRemember(response))
			{
				item.UserResponse = response;
				SavePromptItems();
			}
			return response;
		}

		private void LoadPromptItem(PromptItem item)
		{
			string stored = m_preferences.Get(m_category, item.Id, String.Empty);
			if (stored.Length == 0)
				return;
			try
			{
				item.UserResponse = (EPromptResponse)Enum.Parse(typeof(EPromptResponse), stored);
			}
			catch (ArgumentException)
			{
			}
		}
	}
}
