/*
 * Calls the security proxy methods against a ClientServer that xUnit's class fixture shares across
 * both tests. The first covers a sign-in and a refused password; the second covers the retry that
 * signs in again when the server refuses a ticket. The new sign-in is reported through the static
 * ReSignInCompleted event, with the context that was refreshed.
 */
using System.Web.Services.Protocols;
using ClientLibraries.Tests;
using Connectivity.Proxies.Utils;
using Xunit;

namespace Connectivity.Proxies.Security.Tests
{
	public class SignInTests : IClassFixture<ClientServer>
	{
		readonly ClientServer m_server;

		public SignInTests(ClientServer server)
		{
			m_server = server;
		}

		[Fact]
		public void Sign_in_gives_a_context_and_a_wrong_password_is_refused()
		{
			// This server accepts Administrator with an empty password.
			SecurityContext context = SecurityServiceMethods.SignIn(m_server.Host, "Administrator", "", null);
			Assert.True(context.UserID > 0);
			Assert.False(string.IsNullOrEmpty(context.Ticket));
			Assert.Equal(m_server.Host, context.RemoteHost);

			SoapException refused = Assert.Throws<SoapException>(() => SecurityServiceMethods.SignIn(m_server.Host, "Administrator", "wrong", null));
			// The refusal's fault code, 301, is read from the exception.
			Assert.Equal("301", SoapExceptionParser.GetErrorCode(refused));
		}

		[Fact]
		public void A_refused_ticket_signs_in_again_once_and_repeats_the_call()
		{
			SecurityContext context = SecurityServiceMethods.SignIn(m_server.Host, "Administrator", "", null);
			string goodTicket = context.Ticket;
			SecurityContext raised = null;
			System.EventHandler<ReSignInEventArgs> handler = (s, e) => raised = e.SecurityContext;
			// The event is static, so the handler is removed in finally to keep it from outliving
			// the test.
			SecurityServiceMethods.ReSignInCompleted += handler;
			try
			{
				// Puts an invalid ticket into the same context object that SignIn returned.
				context.Update(new SecurityContext(context.UserID, "not a ticket", context.RemoteHost));
				// The repeated call runs under the new ticket: no longer 300 but the server's answer
				// for a sign-in without a vault (TransactionInvalidPrincipal).
				SoapException e = Assert.Throws<SoapException>(() => SecurityServiceMethods.GetACLsByEntityIds(context, new long[] { 1 }));
				Assert.Equal("106", SoapExceptionParser.GetErrorCode(e));
				// The event carries the very context object that now holds the new ticket.
				Assert.Same(context, raised);
				Assert.NotEqual("not a ticket", context.Ticket);
				Assert.NotEqual(goodTicket, context.Ticket);

				// A context that was not signed in here is not signed in again.
				SecurityContext foreign = new SecurityContext(context.UserID, "not a ticket", context.RemoteHost);
				e = Assert.Throws<SoapException>(() => SecurityServiceMethods.GetACLsByEntityIds(foreign, new long[] { 1 }));
				// The code comes back unchanged as 300: a context built directly was not signed in
				// again.
				Assert.Equal("300", SoapExceptionParser.GetErrorCode(e));
			}
			finally
			{
				SecurityServiceMethods.ReSignInCompleted -= handler;
			}
		}
	}
}
