/*
 * Checks the licence object of the shared App's runtime application, which it reaches through
 * XmlApiSession.CallLicensing. With no row in dba.license the system reports itself unlicensed. A
 * malformed key string is refused with -1, and the key hash is the lowercase hex MD5 of the text.
 */
using System;
using Sybase.PowerBuilder;
using Xunit;

namespace WeldaVan.VersionSpecific.Tests
{
    /// <summary>The node-locked licence check stays in force: without a licence, or with a wrong key, it refuses.</summary>
    public class LicensingTests
    {
        [Fact]
        public void NoLicenceRow_TheSystemIsNotLicensed()
        {
            var app = XmlApiSession.Get();
            // The count is checked first, so an unlicensed result can't be put down to a licence
            // row left in the table.
            Assert.Equal(0L, Convert.ToInt64(XmlApiSession.Scalar("select count(*) from dba.license")));
            Assert.False((bool)(PBBoolean)XmlApiSession.CallLicensing(app, "of_checkifsystemlicensed"));
        }

        [Fact]
        public void WrongKey_IsRefused()
        {
            var app = XmlApiSession.Get();
            // Both arguments are PowerBuilder values because CallLicensing picks the overload by
            // their runtime types. The short result is compared as -1.
            var rc = (PBInt)XmlApiSession.CallLicensing(app, "of_validatelicensekeystring", new PBString("ABCDE-12345-FGHIJ-67890"), new PBBoolean(false));
            Assert.Equal(-1, (int)(short)rc);
        }
    

        [Fact]
        public void KeyHash_IsTheMd5OfTheAnsiTextInLowercaseHex()
        {
            var app = XmlApiSession.Get();
            Assert.Equal("900150983cd24fb0d6963f7d28e17f72", (string)(PBString)XmlApiSession.CallLicensing(app, "of_hashwithwinapi", new PBString("abc")));
        }
    }
}
