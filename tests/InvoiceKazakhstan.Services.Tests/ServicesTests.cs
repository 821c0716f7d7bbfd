using System;
using System.Linq;
using InvoiceKazakhstan.Facades;
using Xunit;

namespace InvoiceKazakhstan.Services.Tests {
	public class ServicesTests {
		/// <summary>The login opens a session at the server's address and keeps it until it is closed.</summary>
		[Fact]
		public void LogInOpensASessionAndKeepsIt() {
			Esf.LogIn(Esf.Seller);
			string session = SessionDataManagerFacade.getSessionId();
			Assert.NotEqual("", session);
			Assert.True(SessionServiceOperationsFacade.StartSession());
			Assert.Equal(session, SessionDataManagerFacade.getSessionId());
			SessionServiceOperationsFacade.CloseSession();
			Assert.Equal("", SessionDataManagerFacade.getSessionId());
		}
	}
}
