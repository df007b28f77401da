/*
 * Base class for the document service classes. It holds the factory, the security context passed
 * to server calls and the BeginCall hook that derived classes raise before each request. The hook
 * is never left null: assigning null installs a handler that does nothing.
 */
namespace Connectivity.Services.Document.Server
{
	using System;

	public class Base
	{
		protected Factory m_factory;
		protected Connectivity.Proxies.Utils.SecurityContext SecurityContext;
		private EventHandler m_BeginCall;

		internal Base(Connectivity.Proxies.Utils.SecurityContext securityContext)
		{
			SecurityContext = securityContext;
			// Goes through the setter, so every instance starts with the no-op handler and derived
			// classes can invoke BeginCall without a null check.
			BeginCall = null;
		}

		internal Base(Factory factory, Connectivity.Proxies.Utils.SecurityContext securityContext)
			: this(securityContext)
		{
			m_factory = factory;
		}

		/// <summary>
		/// Handler raised before each server call. Setting null installs a handler that does nothing.
		/// </summary>
		internal EventHandler BeginCall
		{
			get { return m_BeginCall; }
			set
			{
				if (value != null)
				{
					m_BeginCall = value;
					return;
				}

				m_BeginCall = new EventHandler(DoNothingBeginCall);
			}
		}

		internal Factory Factory
		{
			get { return m_factory; }
		}

		private void DoNothingBeginCall(object sender, EventArgs e)
		{
		}
	}
}
