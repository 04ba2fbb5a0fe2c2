/*
 * Holds one grid row's height, readable anywhere but set only inside the assembly.
 */
namespace Telerik.WinForms.Documents.Model
{
    public class TableGridRow
    {
        public float Height
        {
            get;
            internal set;
        }
    }
}
