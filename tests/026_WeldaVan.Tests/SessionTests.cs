/*
 * Initialises App objects with a good password, a bad password and an unregistered add-in. The
 * refusal tests call Get first, so the register row, the option and the profile service are
 * already in place. Each failure then comes only from the bad password or the unknown add-in id.
 */
using System;
using Xunit;

namespace WeldaVan.VersionSpecific.Tests
{
    /// <summary>Initialising the API session (n_comapp through 006's App) and its refusals.</summary>
    public class SessionTests
    {
        [Fact]
        public void Initialise_RegisteredAddin_Connects()
        {
            var app = XmlApiSession.Get();
            Assert.True(app.IsConnected());
        }

        [Fact]
        public void Initialise_BadPassword_IsRefusedWithoutConnecting()
        {
            XmlApiSession.Get();
            var app = XmlApiSession.NewApp("not-the-password");
            int rc = app.Initialise();
            Assert.True(rc < 0, "returned " + rc);
            Assert.False(app.IsConnected());
        }

        [Fact]
        public void Initialise_UnregisteredAddin_ReturnsMinus9999()
        {
            XmlApiSession.Get();
            var app = XmlApiSession.NewApp("sql");
            // The unknown id is encrypted the same way as the registered one, so only the missing
            // register row differs.
            app.SetApplicationID(XmlApiSession.Encrypted("encryptaddinid", "NOTREGISTERED1"));
            Assert.Equal(-9999, app.Initialise());
        }
    }
}
