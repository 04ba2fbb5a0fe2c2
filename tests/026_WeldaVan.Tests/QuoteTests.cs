/*
 * Builds quotes and quote lines through the XmlApi objects and checks the values that pricing
 * writes onto them. Setup inserts the reference rows with SQL, NewDivision ties a division to a
 * ledger account, NewQuote opens a quote for that division and NewLine prices a line on it. Each
 * test uses its own ledger id. Ledger-specific rows such as a price list or a tax code therefore
 * affect only that test's quotes, while currency and VAT rows are shared.
 */
using System;
using WeldaVan.XmlApi;
using Xunit;

namespace WeldaVan.VersionSpecific.Tests
{
    /// <summary>
    /// Quotes with lines: a line added to a quote takes its defaults, price, discount and VAT from the product,
    /// the customer's ledger and the tax tables (026's own pricing code, n_intdata_quotelne).
    /// </summary>
    public class QuoteTests
    {
        /// <summary>A division of opco UK trading on sales ledger account <paramref name="ledger"/>.</summary>
        internal static int NewDivision(App app, string ledger)
        {
            // The ledger account set here as division_oprano is what ties later quotes to the
            // ledger's price list and tax code. The division number is read back after Save.
            using (var d = new Division(app))
            {
                Assert.Equal(1, d.NewRecord());
                d.SetItem(1, "division_divname", "Quote customer");
                d.SetItem(1, "division_opcompany", "UK");
                d.SetItem(1, "division_oprano", ledger);
                Assert.Equal(1, d.Save(true));
                return int.Parse(d.GetItem(1, "division_divno"));
            }
        }

        /// <summary>Currency, VAT rate, a ledger account and a product at 12.50 (cost 8.00).</summary>
        internal static string Setup(string ledger)
        {
            string prodref = "Q" + Guid.NewGuid().ToString("N").Substring(0, 10).ToUpper();
            // Every test calls Setup, so the shared currency, VAT and ledger rows use on conflict
            // do nothing, which lets a second call add nothing. The product always gets a new
            // prodref.
            XmlApiSession.Sql("insert into dba.fcurrency (opco_code, fcurrcode, fcurrdesc, fcurrrate, fcurrmult, fcurrdec, homecurrency, fcurrmask) values ('UK', 'GBP', 'Pound', 10000, 1, 2, 1, '#,##0.00') on conflict do nothing");
            XmlApiSession.Sql("insert into dba.vatrate (opco_code, taxcode, rate) values ('UK', 'S', 20) on conflict do nothing");
            XmlApiSession.Sql("insert into dba.sledger (opco, sledgerid, name, countrycode) values ('UK', ?, 'Quote customer', 'GB') on conflict do nothing", ledger);
            // Amounts are stored as whole numbers with a decimals column: 1250 with two sell
            // decimals is 12.50 and 800 with two cost decimals is 8.00. A qtydecimal of 0 keeps
            // quantities whole.
            XmlApiSession.Sql("insert into dba.proditem (opco_code, prodref, proddesc, prodsell, selldecimals, prodcost, costdecimals, purchasecost, purchasecostdecimals, vatcode, qtydecimal) values ('UK', ?, 'Widget', 1250, 2, 800, 2, 800, 2, 'S', 0)", prodref);
            return prodref;
        }

        [Fact]
        public void QuoteLine_AddedToAQuote_GetsItsPriceDiscountAndVat_AndTheQuoteItsTotals()
        {
            var app = XmlApiSession.Get();
            string prodref = Setup("QCUST1");
            int divno = NewDivision(app, "QCUST1");
            // The quote carries a 10% overall discount, and the 4-item line is priced by NewLine
            // before it is saved here.
            int quoteno = NewQuote(app, divno, "10"), lineid;
            using (var line = NewLine(app, quoteno, prodref, "4"))
            {
                Assert.Equal(1, line.Save(true));
                // The line id is read back after Save, so that a separate object can load the
                // stored row.
                lineid = int.Parse(line.GetItem(1, "quotelne_lineid"));
            }
            using (var line = new QuoteLine(app))
            {
                // Loading into a new QuoteLine shows the priced values were saved, not just held
                // by the object that computed them.
                Assert.Equal(1, line.Load(lineid));
                Assert.Equal("Widget", line.GetItem(1, "quotelne_desc"));
                Assert.Equal("12.50", line.GetItemCurrency(1, "quotelne_price", "", WeldaVan.Enumerations.CurrencyFormatStyle.DecimalFormat, WeldaVan.Enumerations.RoundingStyle.RoundNearest, false));
                // The 10 set as the quote's overall discount reaches the line as 1000.
                Assert.Equal(1000, line.GetItemNumber(1, "quotelne_discount")); // hundredths of a percent
                Assert.Equal(20, line.GetItemNumber(1, "quotelne_vatpercent"));
                // 4 x 12.50 less 10% = 45.00; VAT at 20% = 9.00
                Assert.Equal(900, line.GetItemNumber(1, "quotelne_taxvalue"));
            }
            using (var quote = new Quote(app))
            {
                Assert.Equal(1, quote.Load(quoteno));
                // CalculateTotals adds up the saved lines into the header before Save. For 4 ×
                // 12.50 = 50.00 less 10%, the value is 4500, the tax 900 and the gross 4500 + 900
                // = 5400.
                Assert.Equal(1, quote.CalculateTotals(1));
                Assert.Equal(1, quote.Save(true));
                Assert.Equal(4500, quote.GetItemNumber(1, "quotehdr_value"));
                Assert.Equal(900, quote.GetItemNumber(1, "quotehdr_tax"));
                Assert.Equal(5400, quote.GetItemNumber(1, "quotehdr_grossvalue"));
                Assert.Equal(3200, quote.GetItemNumber(1, "quotehdr_costvalue")); // 4 x 8.00
            }
        }
    
        /// <summary>A new quote of the division, its overall discount (a percentage) applied to each product.</summary>
        internal static int NewQuote(App app, int divno, string discount)
        {
            using (var quote = new Quote(app))
            {
                // CalculateDefaults fills the header from the division set just before it, so
                // divno must be set first. The opco check confirms that the defaults were taken
                // from the division.
                Assert.Equal(1, quote.NewRecord());
                quote.SetItem(1, "quotehdr_divno", divno.ToString());
                Assert.Equal(1, quote.CalculateDefaults(1));
                Assert.Equal("UK", quote.GetItem(1, "quotehdr_opco_code")); // the division's
                quote.SetItem(1, "quotehdr_compoundoveralldiscount", "0");
                // The discount is passed as a percentage string, for example "10", and applies to
                // every line priced afterwards.
                quote.SetItem(1, "quotehdr_overalldiscountpercent", discount);
                Assert.Equal(1, quote.Save(true));
                return int.Parse(quote.GetItem(1, "quotehdr_quoteno"));
            }
        }

        /// <summary>Adds a line of the product and quantity, priced as the program does.</summary>
        internal static QuoteLine NewLine(App app, int quoteno, string prodref, string qty)
        {
            // The line is returned unsaved and still open; the caller disposes it and saves it
            // only when the row is needed. Quote number, product and quantity are set before the
            // two calculations run, with defaults first and then the price.
            var line = new QuoteLine(app);
            Assert.Equal(1, line.NewRecord());
            line.SetItem(1, "quotelne_quoteno", quoteno.ToString());
            line.SetItem(1, "quotelne_cn_ref", prodref);
            line.SetItem(1, "quotelne_qty", qty);
            Assert.Equal(1, line.CalculateDefaults(1));
            Assert.Equal(1, line.CalculatePrice(1));
            return line;
        }

        [Fact]
        public void QuoteLine_DatabasePricing_TakesThePriceListPriceFromTheDatabase()
        {
            var app = XmlApiSession.Get();
            string prodref = Setup("QCUST2");
            // The ledger's own price list: 11.00, 9.50 from 10 items.
            XmlApiSession.Sql("insert into dba.pricelist (opco_code, pricelisttype, sledgerid, pricelistcode, prodref, currencycode, pricelistdesc, sellingprice, selldecimals, quantity1, qtyprice1) values ('UK', 'C', 'QCUST2', '', ?, '', 'Widget (contract)', 1100, 2, 10, 950)", prodref);
            // The quote has no overall discount, so the line price should equal the price-list
            // price.
            int quoteno = NewQuote(app, NewDivision(app, "QCUST2"), "0");
            // The upsert also sets the option to 1 if a row from an earlier run is still there.
            // The finally block deletes it again, so the other tests keep the default pricing.
            XmlApiSession.Sql("insert into dba.options (\"option\", \"value\") values ('use database pricing', '1') on conflict (\"option\") do update set \"value\" = '1'");
            try
            {
                // The options changed: a new session reads them anew (its cache entry for them is out of date).
                XmlApiSession.Sql("insert into dba.system_cache (sectionname, itemid, md5hash) values ('datavalues', 'options', md5(random()::text)) on conflict (sectionname, itemid) do update set md5hash = excluded.md5hash");
                // The shared App keeps the options it cached at start-up, so this line is priced
                // through a new App that loads them after the cache hash changed.
                var pricing = XmlApiSession.NewApp("sql");
                Assert.Equal(1, pricing.Initialise());
                using (var line = NewLine(pricing, quoteno, prodref, "12"))
                {
                    Assert.Equal("Widget (contract)", line.GetItem(1, "quotelne_desc"));
                    // 12 is at or above the price list's break quantity of 10, so the price is 950
                    // rather than the list's 1100 or the product's 1250.
                    Assert.Equal(950, line.GetItemNumber(1, "quotelne_price"));
                    Assert.Equal("S", line.GetItem(1, "quotelne_sellpricetype"));
                    // The cost price still comes from the product's 800.
                    Assert.Equal(800, line.GetItemNumber(1, "quotelne_costprice"));
                    // 12 x 9.50 = 114.00; VAT at 20% = 22.80
                    Assert.Equal(20, line.GetItemNumber(1, "quotelne_vatpercent"));
                    Assert.Equal(2280, line.GetItemNumber(1, "quotelne_taxvalue"));
                    Assert.Equal(1, line.Save(true));
                }
            }
            finally
            {
                XmlApiSession.Sql("delete from dba.options where \"option\" = 'use database pricing'");
                // Changing the hash again makes sessions that start later reload the options
                // without the deleted row.
                XmlApiSession.Sql("update dba.system_cache set md5hash = md5(random()::text) where sectionname = 'datavalues' and itemid = 'options'");
            }
        }
    
        [Fact]
        public void QuoteLine_CustomerPriceList_QuantityBreakPriceAndDescription()
        {
            var app = XmlApiSession.Get();
            string prodref = Setup("QCUST3");
            // This is the same contract price row as in the database-pricing test, but the option
            // stays unset, and the shared App still prices from it.
            XmlApiSession.Sql("insert into dba.pricelist (opco_code, pricelisttype, sledgerid, pricelistcode, prodref, currencycode, pricelistdesc, sellingprice, selldecimals, quantity1, qtyprice1) values ('UK', 'C', 'QCUST3', '', ?, '', 'Widget (contract)', 1100, 2, 10, 950)", prodref);
            int quoteno = NewQuote(app, NewDivision(app, "QCUST3"), "0");
            using (var few = NewLine(app, quoteno, prodref, "2"))
            {
                // A quantity of 2 is below the break of 10, so the list's selling price of 1100
                // applies. The second line, at exactly 10, gets 950, so the break includes its own
                // quantity.
                Assert.Equal(1100, few.GetItemNumber(1, "quotelne_price"));
                Assert.Equal("S", few.GetItem(1, "quotelne_sellpricetype"));
                Assert.Equal("Widget (contract)", few.GetItem(1, "quotelne_desc"));
            }
            using (var many = NewLine(app, quoteno, prodref, "10"))
                Assert.Equal(950, many.GetItemNumber(1, "quotelne_price"));
        }

        [Fact]
        public void QuoteLine_ForeignCurrencyQuote_GivesItsTaxInTheHomeCurrencyConverted()
        {
            var app = XmlApiSession.Get();
            string prodref = Setup("QCUST5");
            // A second currency, not the home one, with rate 15000 where the home GBP row has
            // 10000.
            XmlApiSession.Sql("insert into dba.fcurrency (opco_code, fcurrcode, fcurrdesc, fcurrrate, fcurrmult, fcurrdec, homecurrency, fcurrmask) values ('UK', 'T26', 'Test', 15000, 1, 2, 0, '#,##0.00') on conflict do nothing");
            int quoteno = NewQuote(app, NewDivision(app, "QCUST5"), "0");
            using (var quote = new Quote(app))
            {
                Assert.Equal(1, quote.Load(quoteno));
                // The currency is set and saved before any line exists, so NewLine prices the line
                // in T26.
                Assert.Equal(1, quote.SetCurrency(1, "T26"));
                Assert.Equal(1, quote.Save(true));
            }
            using (var line = NewLine(app, quoteno, prodref, "4"))
            {
                // 4 x 8.33 (12.50 at 1.5) = 33.32; VAT at 20% = 6.66 in the quote's currency, 9.99 at home
                Assert.Equal("6.66", line.GetItemCurrency(1, "quotelne_taxvalue", "T26", WeldaVan.Enumerations.CurrencyFormatStyle.DecimalFormat, WeldaVan.Enumerations.RoundingStyle.RoundNearest, false));
                // The same stored tax field is read twice: with code T26 it is given in the
                // quote's currency, and with an empty code in the home currency.
                Assert.Equal("9.99", line.GetItemCurrency(1, "quotelne_taxvalue", "", WeldaVan.Enumerations.CurrencyFormatStyle.DecimalFormat, WeldaVan.Enumerations.RoundingStyle.RoundNearest, false));
            }
        }

        [Fact]
        public void QuoteLine_LedgerTaxCode_TakesPrecedenceOverTheProducts()
        {
            var app = XmlApiSession.Get();
            string prodref = Setup("QCUST4");
            // A zero-rated tax code Z is added and given to the ledger row that Setup inserted
            // without a tax code. The product keeps S at 20%, so a result of 0 can only come from
            // the ledger.
            XmlApiSession.Sql("insert into dba.vatrate (opco_code, taxcode, rate) values ('UK', 'Z', 0) on conflict do nothing");
            XmlApiSession.Sql("update dba.sledger set taxcode = 'Z' where opco = 'UK' and sledgerid = 'QCUST4'");
            int quoteno = NewQuote(app, NewDivision(app, "QCUST4"), "0");
            using (var line = NewLine(app, quoteno, prodref, "1"))
            {
                Assert.Equal("Z", line.GetItem(1, "quotelne_taxcode"));
                Assert.Equal(0, line.GetItemNumber(1, "quotelne_vatpercent"));
                Assert.Equal(0, line.GetItemNumber(1, "quotelne_taxvalue"));
            }
        }
    }
}
