/*
 * Drives admin objects (XML API options, system options and report definitions) through the shared
 * API session and checks that their saves reach the database. Each test seeds its row with raw
 * SQL, so every run starts from a known value. It then opens the object in a using block, reads
 * it, changes it through SetItem and writes it with Save(true). After the object is disposed, the
 * test reads the row back with Scalar. The report tests also cover a definition too long for one
 * column and an export into a report library file.
 */
using System;
using WeldaVan.XmlApi;
using Xunit;

namespace WeldaVan.VersionSpecific.Tests
{
    /// <summary>Admin objects through 006: XML API options, system options and report definitions.</summary>
    public class AdminTests
    {
        [Fact]
        public void XmlApiOption_LoadChangeSave_WritesTheOption()
        {
            // Get hands back the session all tests share; the assembly turns off parallel runs so
            // that one connection is never used by two tests at once.
            var app = XmlApiSession.Get();
            // The upsert resets the value to 'old' even when an earlier run left 'new' behind, so
            // the Load check holds on every run.
            XmlApiSession.Sql("insert into dba.xmlapioptions (xmlapioption, optionvalue) values ('test026', 'old') on conflict (xmlapioption) do update set optionvalue = 'old'");
            using (var option = new XMLAPIOption(app))
            {
                // Load and Save return 1 when one row was loaded or written.
                Assert.Equal(1, option.Load("test026"));
                Assert.Equal("old", option.GetItem(1, "xmlapioptions_optionvalue"));
                Assert.Equal(-1, option.NewRecord()); // options are not created through the API
                option.SetItem(1, "xmlapioptions_optionvalue", "new");
                Assert.Equal(1, option.Save(true));
            }
            // The value is read back with a separate query, so the assert proves the save reached
            // the table and was not just held in the object.
            Assert.Equal("new", (string)XmlApiSession.Scalar("select optionvalue from dba.xmlapioptions where xmlapioption = 'test026'"));
        }
    
        [Fact]
        public void SystemOptionsAdmin_RetrieveChangeSave_WritesTheOption()
        {
            var app = XmlApiSession.Get();
            XmlApiSession.Sql("insert into dba.options (\"option\", \"value\") values ('test026 admin', 'old') on conflict (\"option\") do update set \"value\" = 'old'");
            using (var options = new SystemOptionsAdmin(app))
            {
                // Retrieve loads all options; SetFilter then narrows the loaded rows to the one
                // test row, so row 1 is that option. Filter expressions name columns with the
                // table prefix, as in options_option.
                Assert.True(options.Retrieve() > 0);
                Assert.Equal(1, options.SetFilter("options_option = 'test026 admin'"));
                Assert.Equal(1, options.RowCount());
                Assert.Equal("old", options.GetItem(1, "options_value"));
                options.SetItem(1, "options_value", "new");
                Assert.Equal(1, options.Save(true));
            }
            Assert.Equal("new", (string)XmlApiSession.Scalar("select \"value\" from dba.options where \"option\" = 'test026 admin'"));
        }

        [Fact]
        public void SystemOptionsAdmin_SetOpCo_WorksOnThatCompanysOptions()
        {
            var app = XmlApiSession.Get();
            // Per-company options live in options_homecurrency, keyed by option and opco_code.
            XmlApiSession.Sql("insert into dba.options_homecurrency (\"option\", opco_code, \"value\") values ('test026 opco', 'UK', 'old') on conflict (\"option\", opco_code) do update set \"value\" = 'old'");
            using (var options = new SystemOptionsAdmin(app))
            {
                // SetOpCo comes before Retrieve so that the retrieve reads the UK company's rows;
                // retrieving first would show the general options table instead.
                Assert.Equal(1, options.SetOpCo("UK"));
                Assert.True(options.Retrieve() > 0);
                Assert.Equal(1, options.SetFilter("options_option = 'test026 opco'"));
                Assert.Equal(1, options.RowCount());
                options.SetItem(1, "options_value", "new");
                Assert.Equal(1, options.Save(true));
            }
            Assert.Equal("new", (string)XmlApiSession.Scalar("select \"value\" from dba.options_homecurrency where \"option\" = 'test026 opco' and opco_code = 'UK'"));
        }

        [Fact]
        public void ReportDefsDetailAdmin_SetReportDefinition_SplitsLongDefinitionsOverTheColumns()
        {
            var app = XmlApiSession.Get();
            // The definition is 11 + 70000 = 70011 characters, far more than one column holds.
            string def = "release 12;" + new string('x', 70000);
            // The row is deleted and then inserted, rather than upserted, so no continuation
            // column keeps text from an earlier run.
            XmlApiSession.Sql("delete from dba.system_reportdefs where reportid = 'test026_report'");
            XmlApiSession.Sql("insert into dba.system_reportdefs (reportid, reportdef) values ('test026_report', 'old')");
            using (var report = new ReportDefsDetailAdmin(app))
            {
                Assert.Equal(1, report.Load("test026_report"));
                Assert.Equal("old", report.GetReportDefinition());
                Assert.Equal(1, report.SetReportDefinition(def));
                Assert.Equal(1, report.Save(true));
            }
            // The second definition column is filled to exactly 32000 characters, so the text
            // really was split across columns.
            Assert.Equal(32000, (int)XmlApiSession.Scalar("select length(reportdef2) from dba.system_reportdefs where reportid = 'test026_report'"));
            // A fresh object loads the split row, and GetReportDefinition must join the pieces
            // back into the full 70011 characters.
            using (var report = new ReportDefsDetailAdmin(app))
            {
                Assert.Equal(1, report.Load("test026_report"));
                Assert.Equal(def, report.GetReportDefinition());
            }
        }

        [Fact]
        public void ReportDefsAdmin_LibraryExport_PutsTheDefinitionsIntoAReportLibrary()
        {
            var app = XmlApiSession.Get();
            // A full library path as the program passes it (with backslashes; MONO_IOMAP maps them).
            string library = System.IO.Path.Combine(System.IO.Path.GetTempPath(), "report026_" + Guid.NewGuid().ToString("N") + ".pbd").Replace('/', '\\');
            using (var reports = new ReportDefsAdmin(app))
            {
                Assert.True(reports.Retrieve() > 0);
                // The filter leaves just d_detail_contact, so row 1 passed to LibraryExport is
                // that report. Reading it back from the library must give source that begins with
                // "release".
                Assert.Equal(1, reports.SetFilter("reportid = 'd_detail_contact'"));
                Assert.Equal(1, reports.LibraryExport(1, library, false));
                Assert.StartsWith("release", reports.LibraryGetReport(library, "d_detail_contact"));
            }
        }
    }
}
