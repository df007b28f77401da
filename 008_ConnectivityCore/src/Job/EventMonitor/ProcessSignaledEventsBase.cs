using System;
using System.Collections;
using System.Diagnostics;
using Connectivity.Core.Objects;
using Connectivity.Core.Services;
using Connectivity.Core.Security;

namespace Connectivity.Core.Job.EventMonitor
{
	public abstract class ProcessSignaledEventsBase : IJobHandler
	{
		/// <summary>
		/// Unique Object ID
		/// </summary>
		protected abstract Guid JobId{get;}
		protected abstract ArrayList SupportedCategories{get;}

		/// <summary>
		/// Event Service Object
		/// </summary>
		protected EventService m_eventService = new EventService();

		public ProcessSignaledEventsBase()
		{
		}

		public Guid Id
		{
            get { return JobId; }
		}

		public void Execute()
		{
			// Get the SignaledEvents
			ArrayList signaledEvents = GetSignalEvents();

			if(signaledEvents.Count > 0)
			{
				TraceSwitch traceSwitch = JobService.TraceSwitch;
				Trace.WriteLineIf(traceSwitch.TraceVerbose,"Signaled Events Count: " + signaledEvents.Count);

				// For each SignaledEvent ask the derived class to handle it,
				// then delete it or clear its processing mark.
				foreach(SignaledEvent curSignaledEvent in signaledEvents)
				{
					Token token = null;

					if ( curSignaledEvent.EncryptedToken != String.Empty )
						token = Token.Decrypt(curSignaledEvent.EncryptedToken, TokenType.Static);
				
					using ( (token != null) ? SystemPrincipal.Assign(token) : null )
					{
						if( ExecuteSignalEventsAction(curSignaledEvent) )
						{
								m_eventService.DeleteSignaledEvent(curSignaledEvent.EventSignaledID);
						}
						else
						{
								m_eventService.ClearMarkForProcessing(curSignaledEvent.EventSignaledID);
						}
					}
				}
			}
		}

		/// <summary>
		/// This function has been created to implement the Template Method
		/// DesignPattern. It forms a single most important step inside the
		/// overall process. The process daemon is an abstract template to manage 
		/// both its own internals and the stuff around the main processing algorithm.
		/// Subclasses implement this abstract method to  provide the appropriate 
		/// behavior that is intrinsic to the daemon. This means that the implementation
		/// can vary from one inheriting class to another.
		/// </summary>
		/// <param name="signaledEvent"></param>
		/// <returns></returns>
		protected abstract bool ExecuteSignalEventsAction(SignaledEvent signaledEvent);

		/// <summary>
		/// This function gets a list of published notifications for the daemon.
		/// This list is given by the subclasses, which means that this
		/// algorithm can also be applied to other notification types (not job
		/// specific if that need should arise in thefuture).
		/// </summary>
		/// <returns>ArrayList</returns>
		private ArrayList GetSignalEvents()
		{
			ArrayList signalEventsList = new ArrayList();
			foreach(string curCategory in SupportedCategories)
			{
				signalEventsList.AddRange(m_eventService.GetSignaledEventsAndMarkForProcess(
                    curCategory));
			}
			return signalEventsList;
		}
	}
}
