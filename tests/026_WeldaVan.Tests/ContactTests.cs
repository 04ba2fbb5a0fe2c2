/*
 * Tests the Contact and ContactXtra detail objects through the shared API session. Tests either
 * create a contact with NewRecord or take one from SavedContact, then load, change and save it and
 * check the rows with direct SQL. The note tests look at every table a note touches: notepad,
 * spokehistory and contactrecall. They also check that saving twice writes a note only once.
 */
using System;
using WeldaVan.XmlApi;
using Xunit;

namespace WeldaVan.VersionSpecific.Tests
{
    /// <summary>The Contact detail object (n_comdata_contact) through 006's XmlApi.Contact.</summary>
    public class ContactTests
    {
        [Fact]
        public void NewSaveLoadChangeSave_RoundTripsTheContact()
        {
            var app = XmlApiSession.Get();
            int contno;
            using (var c = new Contact(app))
            {
                // NewRecord returns the number of the new row, 1; the contact number exists only
                // after Save.
                Assert.Equal(1, c.NewRecord());
                c.SetItem(1, "contact_forename", "Ada");
                c.SetItem(1, "contact_surname", "Lovelace");
                Assert.Equal(1, c.Save(true));
                contno = int.Parse(c.GetItem(1, "contact_contno"));
            }
            using (var c = new Contact(app))
            {
                Assert.Equal(1, c.Load(contno));
                Assert.Equal("Lovelace", c.GetItem(1, "contact_surname"));
                c.SetItem(1, "contact_surname", "King");
                Assert.Equal(1, c.Save(true));
            }
            // Reading the surname with SQL proves that the second save updated the stored row.
            Assert.Equal("King", XmlApiSession.Scalar("select surname from dba.contact where contno = ?", contno));
        }
    

        /// <summary>
        /// Saves a contact with the given surname in division 9026 and returns its new number. "on
        /// conflict do nothing" lets every call insert the division without failing once it exists.
        /// </summary>
        static int SavedContact(App app, string surname)
        {
            // Notes belong to the contact's division: the contacts of these tests are in a test division.
            XmlApiSession.Sql("insert into dba.division (divno, divname, opcompany, statusflag) values (9026, 'Test division', 'UK', 'A') on conflict do nothing");
            using (var c = new Contact(app))
            {
                c.NewRecord();
                c.SetItem(1, "contact_surname", surname);
                c.SetItem(1, "contact_divno", "9026");
                Assert.Equal(1, c.Save(true));
                return int.Parse(c.GetItem(1, "contact_contno"));
            }
        }

        [Fact]
        public void Duplicate_SavesACopyUnderANewNumber()
        {
            var app = XmlApiSession.Get();
            // A random surname means the count below sees only this test's original and copy.
            string surname = "Dup" + Guid.NewGuid().ToString("N").Substring(0, 12);
            int contno = SavedContact(app, surname);
            using (var c = new Contact(app))
            {
                Assert.Equal(1, c.Load(contno));
                // Duplicate(1) copies row 1 into a new record, which the save stores under a new
                // contact number.
                Assert.Equal(1, c.Duplicate(1));
                Assert.Equal(1, c.Save(true));
                Assert.NotEqual(contno, int.Parse(c.GetItem(1, "contact_contno")));
            }
            Assert.Equal(2L, Convert.ToInt64(XmlApiSession.Scalar("select count(*) from dba.contact where surname = ?", surname)));
        }

        [Fact]
        public void AddNoteWithRecall_WritesNotepadHistoryAndRecall()
        {
            var app = XmlApiSession.Get();
            int contno = SavedContact(app, "Note" + Guid.NewGuid().ToString("N").Substring(0, 12));
            // The call type T026 is added if missing; its description "Test call" is what appears
            // in the note text.
            XmlApiSession.Sql("insert into dba.spoke (spokecd, spokedesc) values ('T026', 'Test call') on conflict do nothing");
            using (var c = new Contact(app))
            {
                Assert.Equal(1, c.Load(contno));
                // The asserts below show what this one call writes: note text that holds the call
                // description, a recall line for dba and the message, plus one spoke history row
                // and one recall row.
                Assert.True(c.AddNote("Called about the renewal", "T026", "dba", new DateTime(2030, 1, 2, 10, 30, 0)) > 0);
                Assert.Equal(1, c.Save(true));
            }
            string note = (string)XmlApiSession.Scalar("select notetext from dba.notepad where contno = ?", contno);
            Assert.Contains("Test call", note);
            Assert.Contains("Recall set for dba", note);
            Assert.Contains("Called about the renewal", note);
            Assert.Equal(1L, Convert.ToInt64(XmlApiSession.Scalar("select count(*) from dba.spokehistory where contno = ?", contno)));
            // The recall date is compared with midnight of that day, not with the 10:30 time
            // passed in.
            Assert.Equal(new DateTime(2030, 1, 2), Convert.ToDateTime(XmlApiSession.Scalar("select recalldate from dba.contactrecall where contno = ?", contno)));
        }

        [Fact]
        public void AddNote_ThenSaveTwice_WritesTheNoteOnce()
        {
            var app = XmlApiSession.Get();
            int contno = SavedContact(app, "Twice" + Guid.NewGuid().ToString("N").Substring(0, 12));
            using (var c = new Contact(app))
            {
                Assert.Equal(1, c.Load(contno));
                // Only the first save writes the note. The second save, made after changing the
                // forename, must not write another note or history row, as the counts below check.
                Assert.True(c.AddNote("Sent the brochure") > 0);
                Assert.Equal(1, c.Save(true));
                c.SetItem(1, "contact_forename", "Ada");
                Assert.Equal(1, c.Save(true));
            }
            Assert.Equal(1L, Convert.ToInt64(XmlApiSession.Scalar("select count(*) from dba.notepad where contno = ?", contno)));
            Assert.Equal(1L, Convert.ToInt64(XmlApiSession.Scalar("select count(*) from dba.spokehistory where contno = ?", contno)));
        }

        [Fact]
        public void Xtra_ExtraFieldsOfASavedContact_AreSavedAndLoaded()
        {
            var app = XmlApiSession.Get();
            int contno = SavedContact(app, "Xtra" + Guid.NewGuid().ToString("N").Substring(0, 12));
            // The extra fields are keyed by the contact number, so the contact must already be
            // saved. A second object loads them again to show they were stored.
            using (var x = new ContactXtra(app))
            {
                Assert.Equal(1, x.Load(contno));
                x.SetItem(1, "contact_xtra_interests", "sailing");
                Assert.Equal(1, x.Save(true));
            }
            using (var x = new ContactXtra(app))
            {
                Assert.Equal(1, x.Load(contno));
                Assert.Equal("sailing", x.GetItem(1, "contact_xtra_interests"));
            }
        }
    }
}
