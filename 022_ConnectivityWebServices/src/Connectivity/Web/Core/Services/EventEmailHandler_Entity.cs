/*
 * Builds email bodies for one event category: it claims a single category id, and each body
 * carries a link back to a command page that selects the entity the event was signalled for.
 */
using System;

namespace Connectivity.Web.Core.Services
{
	public sealed class EventEmailHandler_Entity : Connectivity.Core.Job.EventMonitor.EventEmailHandler
	{
		public EventEmailHandler_Entity()
		{
		}

		public override Guid[] EventCategoryIdsHandled()
		{
			Guid entityCategoryId = new Guid("3905C0BC-21AF-447c-A395-99B00D7ED918");
			return new Guid[] { entityCategoryId };
		}

		public override string EmailBodyForEvent(Connectivity.Core.Objects.EventSubscription eventSubsc, Connectivity.Core.Objects.SignaledEvent sigEvent)
		{
			string commandPage = "EntityDataCommandRequest.aspx";
			UriBuilder commandUri = new UriBuilder(new Uri(BaseUri, commandPage));
			Connectivity.Web.Services.Objects.Acr request = new Connectivity.Web.Services.Objects.Acr(BaseUri.Host, sigEvent.KnowledgeVaultName, sigEvent.EntityType, sigEvent.EntityName, "Select");
			commandUri.Query = request.GetQueryString();
			return EmailBodyForEvent_Standard(eventSubsc, sigEvent, sigEvent.EventName, commandUri.Uri, ConvertPropertiesToString(sigEvent));
		}
	}
}
