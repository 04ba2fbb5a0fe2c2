/*
 * Tests the web shop session: creating a session from CMS XML, password and token logins, the
 * session's stored XML and finding or creating a contact's open basket. Most tests build a Session
 * with a fresh session id and a web contact with a random email, so runs never collide on logins.
 * They then call the Session methods and check the results or the rows in the database. Accounts
 * are put on hold or given a token by updating contact_extranet directly. One test goes around the
 * public API: it uses reflection on the App's object factory to load contact e-session rows
 * straight from the PowerBuilder object.
 */
using System;
using System.Reflection;
using Sybase.PowerBuilder;
using WeldaVan.Cms;
using WeldaVan.XmlApi;
using Xunit;

namespace WeldaVan.VersionSpecific.Tests
{
    /// <summary>Web shop (CMS) sessions through 006's Cms.Session: credentials, the session's XML, open baskets.</summary>
    public class CmsSessionTests
    {
        /// <summary>A contact of a new UK division with an extranet login (password set through the session).</summary>
        static int NewWebContact(App app, Session session, string email, string password)
        {
            // Each call makes its own division, so contacts of different tests do not share one.
            int divno = QuoteTests.NewDivision(app, "WEB026");
            int contno;
            using (var c = new Contact(app))
            {
                Assert.Equal(1, c.NewRecord());
                c.SetItem(1, "contact_surname", "Shopper");
                c.SetItem(1, "contact_email", email);
                c.SetItem(1, "contact_divno", divno.ToString());
                Assert.Equal(1, c.Save(true));
                // The contact number is assigned by the save, so it is read from the row only
                // after Save.
                contno = int.Parse(c.GetItem(1, "contact_contno"));
            }
            // The contact_extranet row is inserted before AlterPassword; the hold and token tests
            // later update this same row.
            XmlApiSession.Sql("insert into dba.contact_extranet (contno) values (?)", contno);
            Assert.True(session.AlterPassword(contno, password));
            return contno;
        }

        static Session NewSession(App app, string sessionId)
        {
            // The XML carries the session id and the UK company and domain code that the session
            // works under. The Session constructor takes the App by ref.
            string xml = "<cmsXML><sessionObject><sessionID>" + sessionId + "</sessionID></sessionObject>" +
                         "<domainOptions><opcode>UK</opcode><cachename>1</cachename></domainOptions><domainCode>shop</domainCode></cmsXML>";
            return new Session(xml, ref app);
        }

        [Fact]
        public void Login_ValidatesTheCredentialsAndKeepsTheSession()
        {
            var app = XmlApiSession.Get();
            string email = "shopper" + Guid.NewGuid().ToString("N").Substring(0, 8) + "@example.com";
            var session = NewSession(app, "S" + Guid.NewGuid().ToString("N"));
            int contno = NewWebContact(app, session, email, "s3cret");
            Assert.Equal(AuthenticateResult.NotLoggedIn, session.Login(email, "wrong"));
            // The email is given in upper case and still logs in, so the email is matched without
            // regard to case, while a wrong password gives NotLoggedIn.
            Assert.Equal(AuthenticateResult.Success, session.Login(email.ToUpper(), "s3cret"));
            // AuthenticateLogin checks that the session still holds the login made just before.
            Assert.Equal(AuthenticateResult.Success, session.AuthenticateLogin());
            Assert.Equal(contno.ToString(), session.GetLoggedInContactNo());
            Assert.True(session.ValidatePassword("s3cret"));
            // The stored session XML comes back exactly as it was set.
            Assert.Equal(1, session.SetSessionXML("<sessionXML><basket>1</basket></sessionXML>"));
            Assert.Equal("<sessionXML><basket>1</basket></sessionXML>", session.GetSessionXML());
            // After Logout, the same session no longer authenticates.
            session.Logout();
            Assert.Equal(AuthenticateResult.NotLoggedIn, session.AuthenticateLogin());
        }

        [Fact]
        public void ContactESessions_GetSessionXml_IsThatOfTheLoadedContact()
        {
            var app = XmlApiSession.Get();
            // Taking the maximum plus one gives numbers no existing row uses. The two rows hold
            // different XML, so the test catches a load that returns the wrong contact's row.
            int contno = Convert.ToInt32(XmlApiSession.Scalar("select coalesce(max(contno), 0) + 1 from dba.contact_e_sessions"));
            XmlApiSession.Sql("insert into dba.contact_e_sessions (contno, sessionid, sessionxml) values (?, 'S026A', '<other/>'), (?, 'S026B', '<mine/>')", contno, contno + 1);
            // The factory is reached through the non-public ObjectFactory property.
            // getcontactesessions returns a wrapper whose private __nvo__ field holds the
            // PowerBuilder object.
            object factory = typeof(App).GetProperty("ObjectFactory", BindingFlags.Instance | BindingFlags.NonPublic).GetValue(app, null);
            object wrapper = factory.GetType().GetMethod("getcontactesessions").Invoke(factory, null);
            var nvo = (PBPowerObject)wrapper.GetType().GetField("__nvo__", BindingFlags.Instance | BindingFlags.NonPublic).GetValue(wrapper);
            var appType = XmlApiSession.VersionSpecificAssembly().GetType("c__dotnetxmlapi");
            // InitSession points the runtime at the object's session before any direct calls.
            // RestoreOldSession sits in finally, so the shared session is put back even when an
            // assert fails.
            appType.GetMethod("InitSession").Invoke(null, new object[] { nvo.Session });
            try
            {
                object data = nvo.GetType().GetMethod("getinternaldescendentobject").Invoke(nvo, null);
                // The PowerBuilder methods take and return PB types: load gets contno + 1 as a
                // PBLong and returns a row count of 1, and getsessionxml reads row 1.
                Assert.Equal(1, (int)(PBLong)data.GetType().GetMethod("load", new[] { typeof(PBLong) }).Invoke(data, new object[] { new PBLong(contno + 1) }));
                Assert.Equal("<mine/>", (string)(PBString)data.GetType().GetMethod("getsessionxml").Invoke(data, new object[] { new PBLong(1) }));
            }
            finally { appType.GetMethod("RestoreOldSession").Invoke(null, null); }
        }

        [Fact]
        public void Login_ContactOnHold_IsRefused()
        {
            var app = XmlApiSession.Get();
            string email = "held" + Guid.NewGuid().ToString("N").Substring(0, 8) + "@example.com";
            var session = NewSession(app, "S" + Guid.NewGuid().ToString("N"));
            int contno = NewWebContact(app, session, email, "pw");
            // Setting onhold to '1' makes Login return OnHold, and the session stays logged out.
            XmlApiSession.Sql("update dba.contact_extranet set onhold = '1' where contno = ?", contno);
            Assert.Equal(AuthenticateResult.OnHold, session.Login(email, "pw"));
            Assert.Equal(AuthenticateResult.NotLoggedIn, session.AuthenticateLogin());
        }

        [Fact]
        public void LoginWithToken_TheTokenLogsInOnce()
        {
            var app = XmlApiSession.Get();
            string email = "token" + Guid.NewGuid().ToString("N").Substring(0, 8) + "@example.com";
            var session = NewSession(app, "S" + Guid.NewGuid().ToString("N"));
            int contno = NewWebContact(app, session, email, "pw");
            // The token is 32 hex digits, an underscore and the current time as yyyyMMddHHmmss. It
            // is stored in the extranet row's comment column.
            string token = Guid.NewGuid().ToString("N") + "_" + DateTime.Now.ToString("yyyyMMddHHmmss");
            XmlApiSession.Sql("update dba.contact_extranet set \"comment\" = ? where contno = ?", token, contno);
            Assert.Equal(AuthenticateResult.Success, session.LoginWithToken(token));
            Assert.Equal(contno.ToString(), session.GetLoggedInContactNo());
            // A second session using the same token is refused, so a token logs in only once.
            var again = NewSession(app, "S" + Guid.NewGuid().ToString("N"));
            Assert.Equal(AuthenticateResult.NotLoggedIn, again.LoginWithToken(token));
        }

        [Fact]
        public void GetOpenBasket_ReturnsTheContactsOpenBasket()
        {
            var app = XmlApiSession.Get();
            string email = "basket" + Guid.NewGuid().ToString("N").Substring(0, 8) + "@example.com";
            var session = NewSession(app, "S" + Guid.NewGuid().ToString("N"));
            int contno = NewWebContact(app, session, email, "pw");
            Assert.Equal(AuthenticateResult.Success, session.Login(email, "pw"));
            // The inserted quote header is an open basket: temporder 100, status 'A' and an end
            // date 30 days ahead, with its number taken from getnextprimary.
            XmlApiSession.Sql("insert into dba.quotehdr (quoteno, contno, opco_code, temporder, statusflag, enddate) values ((select dba.getnextprimary('quotehdr')), ?, 'UK', 100, 'A', current_date + 30)", contno);
            // The highest quote number of this new contact is the row just inserted.
            int basket = (int)XmlApiSession.Scalar("select max(quoteno) from dba.quotehdr where contno = ?", contno);
            Assert.Equal(basket.ToString(), session.GetOpenBasket());
        }
    
        [Fact]
        public void GetOpenBasket_NoneOpen_CreatesTheSessionsWebBasket()
        {
            var app = XmlApiSession.Get();
            string email = "new" + Guid.NewGuid().ToString("N").Substring(0, 8) + "@example.com";
            var session = NewSession(app, "S" + Guid.NewGuid().ToString("N"));
            int contno = NewWebContact(app, session, email, "pw");
            Assert.Equal(AuthenticateResult.Success, session.Login(email, "pw"));
            // With no open basket, GetOpenBasket creates a quote header of type WEB with temporder
            // 100. The second call returns that same number instead of creating another basket.
            string basket = session.GetOpenBasket();
            Assert.NotEqual("", basket);
            Assert.Equal("WEB", (string)XmlApiSession.Scalar("select quotetype from dba.quotehdr where quoteno = ? and contno = ? and temporder = 100", int.Parse(basket), contno));
            Assert.Equal(basket, session.GetOpenBasket());
        }
    }
}
