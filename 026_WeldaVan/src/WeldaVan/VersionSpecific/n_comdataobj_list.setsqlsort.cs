// 006's ListObject.SetSqlSort(sql) calls setsqlsort with the sort alone; the list takes a second argument
// (clear the DataWindow's own sort). The one-argument form clears it, so the SQL ORDER BY decides the order.
namespace WeldaVan.VersionSpecific
{
    public partial class n_comdataobj_list
    {
        public virtual short setsqlsort(string sort) { return setsqlsort(sort, true); }
    }
}
