using System;
using WeldaVan.XmlApi;
using Xunit;

namespace WeldaVan.VersionSpecific.Tests
{
    /// <summary>Admin objects: the XML API options (n_comadmindata_xmlapioptions) through 006's XMLAPIOption.</summary>
    public class AdminTests
    {
        [Fact]
        public void XmlApiOption_LoadChangeSave_WritesTheOption()
        {
            var app = XmlApiSession.Get();
            XmlApiSession.Sql("insert into dba.xmlapioptions (xmlapioption, optionvalue) values ('test026', 'old') on conflict (xmlapioption) do update set optionvalue = 'old'");
            using (var option = new XMLAPIOption(app))
            {
                Assert.Equal(1, option.Load("test026"));
                Assert.Equal("old", option.GetItem(1, "xmlapioptions_optionvalue"));
                Assert.Equal(-1, option.NewRecord()); // options are not created through the API
                option.SetItem(1, "xmlapioptions_optionvalue", "new");
                Assert.Equal(1, option.Save(true));
            }
            Assert.Equal("new", (string)XmlApiSession.Scalar("select optionvalue from dba.xmlapioptions where xmlapioption = 'test026'"));
        }
    }
}
