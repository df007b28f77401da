using System;
using System.Collections;

namespace Connectivity.Common
{
	/// <summary>
	/// How a prompt looks: Critical asks with a warning icon, CriticalHelp adds a Help button,
	/// Information asks with an information icon.
	/// </summary>
	public enum EPromptStyle
	{
		Critical,
		CriticalHelp,
		Information
	}

	/// <summary>
	/// An answer to a prompt. As a remembered answer, None means "ask every time".
	/// </summary>
	public enum EPromptResponse
	{
		None,
		Yes,
		No,
		Cancel,
		Help
	}

	/// <summary>
	/// CheckForDontAskAgain shows the "don't ask again" box; CheckboxChecked shows it ticked.
	/// </summary>
	[Flags]
	public enum EPromptInstruction
	{
		None = 0,
		CheckForDontAskAgain = 1,
		CheckboxChecked = 2
	}

	/// <summary>
	/// Takes instructions away from one answer: a restriction (Help, CheckForDontAskAgain) means
	/// a Help answer is never remembered.
	/// </summary>
	public class PromptRestriction
	{
		private EPromptResponse m_response;
		private EPromptInstruction m_instruction;

		public PromptRestriction(EPromptResponse response, EPromptInstruction instruction)
		{
			m_response = response;
			m_instruction = instruction;
		}

		public EPromptResponse Response
		{
			get { return m_response; }
		}

		public EPromptInstruction Instruction
		{
			get { return m_instruction; }
		}
	}

	/// <summary>
	/// One question the application may ask. UserResponse is the remembered answer (None: ask);
	/// DefaultResponse is the button that has the focus; EscResponse is the answer when the
	/// prompt is closed without a button.
	/// </summary>
	public class PromptItem
	{
		private string m_id;
		private string m_text;
		private string m_context;
		private string m_title;
		private EPromptStyle m_style;
		private EPromptResponse m_defaultResponse;
		private EPromptResponse m_userResponse;
		private EPromptResponse m_escResponse;
		private EPromptInstruction m_instruction;
		private ArrayList m_restrictions = new ArrayList();

		public PromptItem(string id, string text, string context, string title, EPromptStyle style,
			EPromptResponse defaultResponse, EPromptResponse userResponse, EPromptResponse escResponse,
			EPromptInstruction instruction)
		{
			m_id = id;
			m_text = text;
			m_context = context;
			m_title = title;
			m_style = style;
			m_defaultResponse = defaultResponse;
			m_userResponse = userResponse;
			m_escResponse = escResponse;
			m_instruction = instruction;
		}

		public string Id { get { return m_id; } }
		public string Text { get { return m_text; } }
		public string Context { get { return m_context; } }
		public string Title { get { return m_title; } }
		public EPromptStyle Style { get { return m_style; } }
		public EPromptResponse DefaultResponse { get { return m_defaultResponse; } }
		public EPromptResponse EscResponse { get { return m_escResponse; } }
		public EPromptInstruction Instruction { get { return m_instruction; } }

		public EPromptResponse UserResponse
		{
			get { return m_userResponse; }
			set { m_userResponse = value; }
		}

		public void AddRestriction(PromptRestriction restriction)
		{
			m_restrictions.Add(restriction);
		}

		/// <summary>
		/// The answers the prompt's buttons give: Yes, No and Cancel, and Help for CriticalHelp or
		/// when Help is the default or Esc answer.
		/// </summary>
		public EPromptResponse[] Responses
		{
			get
			{
				ArrayList responses = new ArrayList(new EPromptResponse[] { EPromptResponse.Yes, EPromptResponse.No, EPromptResponse.Cancel });
				if (m_style == EPromptStyle.CriticalHelp || m_defaultResponse == EPromptResponse.Help || m_escResponse == EPromptResponse.Help)
					responses.Add(EPromptResponse.Help);
				return (EPromptResponse[])responses.ToArray(typeof(EPromptResponse));
			}
		}

		/// <summary>
		/// The instructions in force for an answer: the item's own less those a restriction takes
		/// away from that answer.
		/// </summary>
		public EPromptInstruction GetInstruction(EPromptResponse response)
		{
			EPromptInstruction instruction = m_instruction;
			foreach (PromptRestriction restriction in m_restrictions)
			{
				if (restriction.Response == response)
					instruction &= ~restriction.Instruction;
			}
			return instruction;
		}

		/// <summary>
		/// Whether an answer may be remembered so the prompt is not asked again.
		/// </summary>
		public bool CanRemember(EPromptResponse response)
		{
			return response != EPromptResponse.None
				&& (GetInstruction(response) & EPromptInstruction.CheckForDontAskAgain) != 0;
		}
	}
}
