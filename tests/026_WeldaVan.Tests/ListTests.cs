/*
 * Exercises the XmlApi list objects against contacts that each test creates itself. Every test
 * builds a surname that is unique to its run from a Guid. Select criteria, quick search and raw
 * SQL therefore match only that test's contacts, whatever else the shared database holds. Calls
 * follow the order a list needs: criteria, SQL sort and retrieve limit go before Retrieve, and
 * client sort and filter go after it.
 */
using System;
using WeldaVan.XmlApi;
using Xunit;

namespace WeldaVan.VersionSpecific.Tests
{
    /// <summary>List objects (n_comlist_*) through 006's XmlApi lists: select criteria, sort, filter, arbitrary SQL.</summary>
    public class ListTests
    {
        /// <summary>
        /// Creates one contact on row 1 of a new Contact object and returns the key the save
        /// assigned. Asserting on Save makes a failed insert stop the test here, rather than show
        /// up later as a missing list row.
        /// </summary>
        static string NewContact(App app, string forename, string surname)
        {
            using (var c = new Contact(app))
            {
                c.NewRecord();
                c.SetItem(1, "contact_forename", forename);
                c.SetItem(1, "contact_surname", surname);
                Assert.Equal(1, c.Save(true));
                return c.GetItem(1, "contact_contno");
            }
        }

        [Fact]
        public void ContactList_SelectCriteriaAndSort_ReturnsTheMatchingRowsInOrder()
        {
            var app = XmlApiSession.Get();
            string surname = "List" + Guid.NewGuid().ToString("N").Substring(0, 12);
            NewContact(app, "Zoe", surname);
            NewContact(app, "Adam", surname);
            using (var list = new ContactList(app))
            {
                // Criteria use the database form table.column, while GetItem reads the list's
                // columns as table_column, for example contact_forename.
                Assert.Equal(1, list.AddSelectCriteria("contact.surname", surname, 1));
                Assert.Equal(2, list.Retrieve());
                // SetSort and SetFilter act on the rows already retrieved. Sorting puts Adam
                // before Zoe, and after the filter only Zoe's row is counted, so RowCount gives 1
                // of the 2 retrieved.
                Assert.Equal(1, list.SetSort("contact_forename A"));
                Assert.Equal("Adam", list.GetItem(1, "contact_forename"));
                Assert.Equal("Zoe", list.GetItem(2, "contact_forename"));
                Assert.Equal(1, list.SetFilter("contact_forename = 'Zoe'"));
                Assert.Equal(1, list.RowCount());
            }
        }

        [Fact]
        public void SqlSyntaxList_GeneratesARetrievableListFromAnySelect()
        {
            var app = XmlApiSession.Get();
            string surname = "Sql" + Guid.NewGuid().ToString("N").Substring(0, 12);
            string contno = NewContact(app, "Grace", surname);
            using (var list = new SqlSyntaxList(app))
            {
                // The surname goes straight into the SQL text; it holds only the prefix and hex
                // digits. The selected contact.contno and contact.forename come back as the list
                // columns contact_contno and contact_forename.
                Assert.Equal(1, list.GenerateFromSyntax("select contact.contno, contact.forename from dba.contact where contact.surname = '" + surname + "'"));
                Assert.Equal(1, list.Retrieve());
                Assert.Equal("Grace", list.GetItem(1, "contact_forename"));
                Assert.Equal(contno, list.GetItem(1, "contact_contno"));
            }
        }
    

        [Fact]
        public void RecentObjectsList_KeepsTheUsersHistoryNewestFirst()
        {
            var app = XmlApiSession.Get();
            string first = Guid.NewGuid().ToString("N"), second = Guid.NewGuid().ToString("N");
            using (var recent = new RecentObjectsList(app))
            {
                Assert.Equal(1, recent.AddToHistory("contact", first));
                // The pause of just over a second puts the two history entries at least a second
                // apart, so the newer one can be told from the older.
                System.Threading.Thread.Sleep(1100);
                Assert.Equal(1, recent.AddToHistory("company", second));
                int rows = recent.LoadHistory();
                int firstRow = 0, secondRow = 0;
                // The user's history can hold entries from earlier runs, so every loaded row is
                // scanned for both ids rather than expecting them at rows 1 and 2. A position left
                // at 0 means the id was not found, which the final assertion rejects.
                for (int row = 1; row <= rows; row++)
                {
                    string id = recent.GetItem(row, "recentobjects_objectid");
                    if (id == first) firstRow = row;
                    if (id == second) { secondRow = row; Assert.Equal("company", recent.GetItem(row, "recentobjects_objecttype")); }
                }
                Assert.True(secondRow > 0 && firstRow > secondRow, "newest first: " + secondRow + " before " + firstRow);
            }
        }
    

        [Fact]
        public void ContactList_QuickSearch_MatchesTheStartOfTheNameInAnyCase()
        {
            var app = XmlApiSession.Get();
            string surname = "Quick" + Guid.NewGuid().ToString("N").Substring(0, 12);
            NewContact(app, "Ann", surname);
            NewContact(app, "Bob", surname);
            using (var list = new ContactList(app))
            {
                // The search text is the whole surname in upper case, so both contacts match only
                // if the comparison ignores case.
                Assert.Equal(2, list.RetrieveQuickSearch(surname.ToUpperInvariant()));
                Assert.Equal(surname, list.GetItem(1, "contact_surname"));
            }
        }

        [Fact]
        public void ContactList_RetrieveLimit_ReturnsThatPageOfTheSortedRows()
        {
            var app = XmlApiSession.Get();
            string surname = "Page" + Guid.NewGuid().ToString("N").Substring(0, 12);
            NewContact(app, "Ann", surname);
            NewContact(app, "Bob", surname);
            NewContact(app, "Cid", surname);
            using (var list = new ContactList(app))
            {
                Assert.Equal(1, list.AddSelectCriteria("contact.surname", surname, 1));
                // The SQL sort orders rows in the query before the limit is applied. With both
                // limit arguments 2, the page is rows 2 and 3 of Ann, Bob, Cid, which are Bob and
                // Cid.
                Assert.Equal(1, list.SetSqlSort("contact.forename"));
                Assert.Equal(1, list.SetRetrieveLimit(2, 2));
                Assert.Equal(2, list.Retrieve());
                Assert.Equal("Bob", list.GetItem(1, "contact_forename"));
                Assert.Equal("Cid", list.GetItem(2, "contact_forename"));
            }
        }
    }
}
