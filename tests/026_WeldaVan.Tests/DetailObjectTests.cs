/*
 * Tests that detail objects can be created, saved and loaded again through the shared API session.
 * Most new records get their key from the save, so each test reads the key from row 1 after
 * Save(true) and loads it in a fresh object. NewSaveLoad runs this cycle for objects with a
 * description column. The other tests cover the cases that differ: extra rows created with or
 * loaded for a record, status changes, company-and-code keys, records that cannot be created
 * directly, and ids above the 16-bit range.
 */
using System;
using WeldaVan.XmlApi;
using Xunit;

namespace WeldaVan.VersionSpecific.Tests
{
    /// <summary>Company, Division, Address and AddPhone detail objects: new, save (key from the increments), load.</summary>
    public class DetailObjectTests
    {
        [Fact]
        public void Company_NewSaveLoad_AlsoCreatesItsExtraRow()
        {
            var app = XmlApiSession.Get();
            // A random name keeps runs apart.
            string name = "Co" + Guid.NewGuid().ToString("N").Substring(0, 12);
            int compno;
            using (var c = new Company(app))
            {
                Assert.Equal(1, c.NewRecord());
                c.SetItem(1, "company_compname", name);
                Assert.Equal(1, c.Save(true));
                // The company number is assigned by the save, so it is read only after Save.
                compno = int.Parse(c.GetItem(1, "company_compno"));
            }
            using (var c = new Company(app))
            {
                Assert.Equal(1, c.Load(compno));
                Assert.Equal(name, c.GetItem(1, "company_compname"));
            }
            // The extra row is written on the same connection after the save (committed with the next commit).
            using (var x = new CompanyXtra(app))
                Assert.Equal(1, x.Load(compno));
        }

        [Fact]
        public void Division_NewSaveLoad()
        {
            var app = XmlApiSession.Get();
            int divno;
            using (var d = new Division(app))
            {
                Assert.Equal(1, d.NewRecord());
                d.SetItem(1, "division_divname", "North");
                // A division needs an operating company; UK is the company the other tests use
                // too.
                d.SetItem(1, "division_opcompany", "UK");
                Assert.Equal(1, d.Save(true));
                divno = int.Parse(d.GetItem(1, "division_divno"));
            }
            using (var d = new Division(app))
            {
                Assert.Equal(1, d.Load(divno));
                Assert.Equal("North", d.GetItem(1, "division_divname"));
            }
        }

        [Fact]
        public void AddressAndAddPhone_NewSaveLoad()
        {
            var app = XmlApiSession.Get();
            int addrno, addphoneid;
            using (var a = new Address(app))
            {
                Assert.Equal(1, a.NewRecord());
                a.SetItem(1, "address_address1", "1 High Street");
                a.SetItem(1, "address_postcode", "AB1 2CD");
                Assert.Equal(1, a.Save(true));
                addrno = int.Parse(a.GetItem(1, "address_addrno"));
            }
            using (var a = new Address(app))
            {
                Assert.Equal(1, a.Load(addrno));
                Assert.Equal("AB1 2CD", a.GetItem(1, "address_postcode"));
            }
            using (var p = new AddPhone(app))
            {
                Assert.Equal(1, p.NewRecord());
                // An extra phone number is stored with a type code and the number.
                p.SetItem(1, "addphone_typecd", "MOBILE");
                p.SetItem(1, "addphone_phone", "07700 900000");
                Assert.Equal(1, p.Save(true));
                addphoneid = int.Parse(p.GetItem(1, "addphone_addphoneid"));
            }
            using (var p = new AddPhone(app))
            {
                Assert.Equal(1, p.Load(addphoneid));
                Assert.Equal("07700 900000", p.GetItem(1, "addphone_phone"));
            }
        }
    

        /// <summary>
        /// Runs new, save, dispose, reopen and load for one object. Column names are built from the
        /// table prefix, so "lead" with "leadno" reads lead_description and lead_leadno.
        /// </summary>
        static void NewSaveLoad(WeldaVan.DetailObject obj, Func<WeldaVan.DetailObject> reopen, string table, string key)
        {
            string text = table + " " + Guid.NewGuid().ToString("N").Substring(0, 8);
            Assert.Equal(1, obj.NewRecord());
            obj.SetItem(1, table + "_description", text);
            Assert.Equal(1, obj.Save(true));
            // The key column is table + "_" + key and is read after the save has assigned it.
            int id = int.Parse(obj.GetItem(1, table + "_" + key));
            // The first object is disposed before reopen, so the load goes through a fresh object
            // and not through data still held in memory.
            obj.Dispose();
            var again = reopen();
            // Load(int) is looked up by reflection on the object's runtime type, so each class's
            // own Load is called.
            Assert.Equal(1, again.GetType().GetMethod("Load", new[] { typeof(int) }).Invoke(again, new object[] { id }));
            Assert.Equal(text, again.GetItem(1, table + "_description"));
            again.Dispose();
        }

        [Fact]
        public void Lead_NewSaveLoad()
        {
            var app = XmlApiSession.Get();
            NewSaveLoad(new Lead(app), () => new Lead(app), "lead", "leadno");
        }

        [Fact]
        public void Job_NewSaveLoad()
        {
            var app = XmlApiSession.Get();
            NewSaveLoad(new Job(app), () => new Job(app), "job", "jobid");
        }

        [Fact]
        public void JobXtra_JobWithoutItsExtraRow_LoadsANewExtraRow()
        {
            var app = XmlApiSession.Get();
            // A number 1000 above the highest jobid avoids existing jobs. The job is inserted by
            // SQL, so it has no extra row.
            int jobid = Convert.ToInt32(XmlApiSession.Scalar("select coalesce(max(jobid), 0) + 1000 from dba.job"));
            XmlApiSession.Sql("insert into dba.job (jobid, description, statusflag) values (?, 'No extra row', 'A')", jobid);
            using (var x = new JobXtra(app))
            {
                Assert.Equal(1, x.Load(jobid));
                // Loading the extra fields of a job that has none still returns 1, with a new row
                // already set to the job's id.
                Assert.Equal(jobid.ToString(), x.GetItem(1, "job_xtra_jobid"));
            }
        }

        [Fact]
        public void Contract_NewSaveLoad()
        {
            var app = XmlApiSession.Get();
            NewSaveLoad(new Contract(app), () => new Contract(app), "contract", "contractid");
        }
    

        [Fact]
        public void ContractSchedule_ChangeStatus_TakesAKnownStatusAndRefusesAnUnknownOne()
        {
            var app = XmlApiSession.Get();
            // T026HOLD has the flag 'I' and is still accepted. An unknown code returns -4.
            XmlApiSession.Sql("insert into dba.contractschedulestatus (statuscode, description, statusflag) values ('T026LIVE', 'Live', 'A'), ('T026HOLD', 'On hold', 'I') on conflict do nothing");
            int scheduleid = Convert.ToInt32(XmlApiSession.Scalar("select coalesce(max(scheduleid), 0) + 1000 from dba.contractschedule"));
            XmlApiSession.Sql("insert into dba.contractschedule (scheduleid, description, statuscode) values (?, 'Monthly visit', 'T026LIVE')", scheduleid);
            using (var s = new ContractSchedule(app))
            {
                Assert.Equal(1, s.Load(scheduleid));
                Assert.Equal(1, s.ChangeStatus("T026HOLD"));
                Assert.Equal(-4, s.ChangeStatus("T026NONE"));
            }
            // The status is read with SQL without any Save call, and the refused change leaves
            // T026HOLD in place.
            Assert.Equal("T026HOLD", (string)XmlApiSession.Scalar("select statuscode from dba.contractschedule where scheduleid = ?", scheduleid));
        }

        [Fact]
        public void Problem_NewSaveLoad()
        {
            var app = XmlApiSession.Get();
            NewSaveLoad(new Problem(app), () => new Problem(app), "problem", "probno");
        }
    

        [Fact]
        public void Document_NewSaveLoad_StampsTheUser()
        {
            var app = XmlApiSession.Get();
            int documentno;
            using (var d = new Document(app))
            {
                Assert.Equal(1, d.NewRecord());
                d.SetItem(1, "document_description", "Signed contract");
                Assert.Equal(1, d.Save(true));
                documentno = int.Parse(d.GetItem(1, "document_documentno"));
            }
            using (var d = new Document(app))
            {
                Assert.Equal(1, d.Load(documentno));
                Assert.Equal("Signed contract", d.GetItem(1, "document_description"));
                // The save records "dba", the session's user, in document_user.
                Assert.Equal("dba", d.GetItem(1, "document_user"));
            }
        }
    

        [Fact]
        public void ProductItem_NewSaveLoad_ByOperatingCompanyAndCode()
        {
            var app = XmlApiSession.Get();
            // A product is keyed by operating company and product code, so Load takes both. The
            // price goes through SetItemNumber and GetItemNumber as a number, not as text.
            string prodref = "P" + Guid.NewGuid().ToString("N").Substring(0, 10);
            using (var p = new ProductItem(app))
            {
                Assert.Equal(1, p.NewRecord());
                p.SetItem(1, "proditem_opco_code", "UK");
                p.SetItem(1, "proditem_prodref", prodref);
                p.SetItem(1, "proditem_proddesc", "Widget");
                p.SetItemNumber(1, "proditem_prodsell", 1250);
                Assert.Equal(1, p.Save(true));
            }
            using (var p = new ProductItem(app))
            {
                Assert.Equal(1, p.Load("UK", prodref));
                Assert.Equal("Widget", p.GetItem(1, "proditem_proddesc"));
                Assert.Equal(1250, p.GetItemNumber(1, "proditem_prodsell"));
            }
        }
    

        [Fact]
        public void SalesLedger_LoadChangeSave_ButNoNewRecordsDirectly()
        {
            var app = XmlApiSession.Get();
            string id = "S" + Guid.NewGuid().ToString("N").Substring(0, 8);
            XmlApiSession.Sql("insert into dba.sledger (opco, sledgerid, name, statusflag) values ('UK', ?, 'Acme Ltd', 'A')", id);
            using (var s = new SalesLedger(app))
            {
                // NewRecord returns -1 for the sales ledger, so the row is inserted by SQL and
                // then loaded by company and ledger id.
                Assert.Equal(-1, s.NewRecord());
                Assert.Equal(1, s.Load("UK", id));
                Assert.Equal("Acme Ltd", s.GetItem(1, "sledger_name"));
                s.SetItem(1, "sledger_name", "Acme Holdings Ltd");
                Assert.Equal(1, s.Save(true));
            }
            Assert.Equal("Acme Holdings Ltd", (string)XmlApiSession.Scalar("select name from dba.sledger where opco = 'UK' and sledgerid = ?", id));
        }
    

        [Fact]
        public void Campaign_NewSaveLoad()
        {
            var app = XmlApiSession.Get();
            NewSaveLoad(new Campaign(app), () => new Campaign(app), "campaign", "campaignid");
            // The session's connection stays usable after the save's follow-up statements.
            NewSaveLoad(new Job(app), () => new Job(app), "job", "jobid");
        }

        [Fact]
        public void ContactSpendLimitAndAuthorisation_LoadAnIdBeyondTheIntegerRange()
        {
            var app = XmlApiSession.Get();
            // 70026 is above 32767, the top of a 16-bit integer, so these loads pass only if the
            // id reaches the query intact. The upsert lets reruns reuse the same rows.
            XmlApiSession.Sql("insert into dba.contactspendlimit (limitid, contno) values (70026, 9026) on conflict do nothing");
            XmlApiSession.Sql("insert into dba.contactauthorisation (limitid, contno) values (70026, 9026) on conflict do nothing");
            using (var l = new ContactSpendLimit(app))
            {
                Assert.Equal(1, l.Load(70026));
                Assert.Equal("9026", l.GetItem(1, "contactspendlimit_contno"));
            }
            using (var a = new ContactAuthorisation(app))
            {
                Assert.Equal(1, a.Load(70026));
                Assert.Equal("9026", a.GetItem(1, "contactauthorisation_contno"));
            }
        }
    }
}
