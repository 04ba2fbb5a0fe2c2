/*
 * Creates a product category, a product group and the grouping that puts a product into that
 * group. Each is saved through one object and loaded back through a fresh one, so the values read
 * come from the database. Codes carry a Guid suffix, so each run works with new keys.
 */
using System;
using WeldaVan.XmlApi;
using Xunit;

namespace WeldaVan.VersionSpecific.Tests
{
    /// <summary>Product categories and product groups (with the products grouped in them) through 006's objects.</summary>
    public class ProductTests
    {
        /// <summary>
        /// Returns the prefix followed by the first 8 hex characters of a new Guid in upper case.
        /// For example, Code("G") gives "G" plus 8 such characters.
        /// </summary>
        static string Code(string prefix) { return prefix + Guid.NewGuid().ToString("N").Substring(0, 8).ToUpper(); }

        [Fact]
        public void ProductCatg_NewSaveLoad()
        {
            var app = XmlApiSession.Get();
            string code = Code("C");
            using (var c = new ProductCatg(app))
            {
                Assert.Equal(1, c.NewRecord());
                c.SetItem(1, "prodcatg_opco_code", "UK");
                c.SetItem(1, "prodcatg_prodcateg", code);
                c.SetItem(1, "prodcatg_categdesc", "Fasteners");
                Assert.Equal(1, c.Save(true));
            }
            using (var c = new ProductCatg(app))
            {
                Assert.Equal(1, c.Load("UK", code));
                Assert.Equal("Fasteners", c.GetItem(1, "prodcatg_categdesc"));
            }
        }

        [Fact]
        public void ProductGroup_NewSaveLoad_AndItsProducts()
        {
            var app = XmlApiSession.Get();
            string group = Code("G"), prodref = Code("P");
            // The product row is inserted with plain SQL. The grouping list later shows its
            // description, Bolt, in the proditem_proddesc column.
            XmlApiSession.Sql("insert into dba.proditem (opco_code, prodref, proddesc) values ('UK', ?, 'Bolt')", prodref);
            using (var g = new ProductGroup(app))
            {
                Assert.Equal(1, g.NewRecord());
                g.SetItem(1, "proditemgroup_groupcode", group);
                g.SetItem(1, "proditemgroup_opco_code", "UK");
                g.SetItem(1, "proditemgroup_description", "Hardware");
                Assert.Equal(1, g.Save(true));
            }
            using (var g = new ProductGroup(app))
            {
                // Load takes the opco and the group code, the two values set when the group was
                // created.
                Assert.Equal(1, g.Load("UK", group));
                Assert.Equal("Hardware", g.GetItem(1, "proditemgroup_description"));
            }
            using (var member = new ProductGrouping(app))
            {
                Assert.Equal(1, member.NewRecord());
                member.SetItem(1, "proditemgrouping_groupcode", group);
                member.SetItem(1, "proditemgrouping_opco_code", "UK");
                member.SetItem(1, "proditemgrouping_prodref", prodref);
                Assert.Equal(1, member.Save(true));
            }
            using (var members = new ProductGroupingList(app))
            {
                // The criteria limits the list to this run's group, which holds the one grouped
                // product, so Retrieve returns 1.
                members.AddSelectCriteria("proditemgrouping.groupcode", group, 1);
                Assert.Equal(1, members.Retrieve());
                Assert.Equal("Bolt", members.GetItem(1, "proditem_proddesc"));
            }
        }
    }
}
