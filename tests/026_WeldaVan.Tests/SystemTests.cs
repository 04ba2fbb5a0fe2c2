/*
 * Checks calls from 026 back into 006. A system option is read through the shared session, an
 * error is written to a log file after the error mode is switched, and an event message is built
 * through the App's object factory.
 */
using System;
using System.IO;
using WeldaVan.XmlApi;
using Xunit;

namespace WeldaVan.VersionSpecific.Tests
{
    /// <summary>System options, event messages and error logging: 026 calls back into 006 through ProgIds.</summary>
    public class SystemTests
    {
        [Fact]
        public void GetSystemOption_ReadsTheOptionThrough006()
        {
            // The option is written before the shared session loads the options (XmlApiSession.Get).
            Assert.Equal("forty-two", XmlApiSession.Get().GetSystemOption("test026 option"));
        }

        [Fact]
        public void ErrorLogging_LogFileMode_WritesTheErrorToTheLogFile()
        {
            XmlApiSession.Get();
            // A fresh temp file name is used, so the check reads only what this test logged.
            string log = Path.Combine(Path.GetTempPath(), "xmlapi026_" + Guid.NewGuid().ToString("N") + ".log");
            // A separate App is used, so changing its error mode leaves the shared App in its
            // default mode.
            var app = XmlApiSession.NewApp("sql");
            Assert.Equal(1, app.Initialise());
            using (var error = new WeldaVan.XmlApi.Error(app))
            {
                Assert.Equal(4, error.GetMode()); // throw, the default
                Assert.Equal(1, error.SetMode(2));
                Assert.Equal(1, error.SetLogOptions(log, false));
            }
            using (var list = new SqlSyntaxList(app))
                list.GenerateFromSyntax("select 1");
            Assert.Contains("full tablename.fieldname", File.ReadAllText(log));
        }
    

        [Fact]
        public void EventMessage_DataSetThrough026_IsHeldBy006sEventMessage()
        {
            var app = XmlApiSession.Get();
            // ObjectFactory is read by reflection whether or not it is public. It is then used
            // through dynamic, so its lower-case methods are bound at run time.
            dynamic factory = typeof(App).GetProperty("ObjectFactory", System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Public).GetValue(app, null);
            dynamic message = factory.geteventmessage();
            message.cleardata();
            message.seteventid("contact.saved");
            Assert.Equal(1, (int)message.setdatastring("ContNo", "42"));
            Assert.Equal("contact.saved", (string)message.geteventid());
            // The key set as ContNo is read back as contno, so lookups by key ignore case. A count
            // of 1 after cleardata shows no earlier data remains.
            Assert.Equal("42", (string)message.getdatavaluestring("contno"));
            Assert.Equal(1, (int)message.getdatacount());
        }
    }
}
