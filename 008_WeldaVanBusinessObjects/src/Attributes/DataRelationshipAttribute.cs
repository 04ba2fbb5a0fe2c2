using System;

namespace WeldaVan.BusinessObjects.Attributes
{
    /// <remarks>
    /// This attribute is a deprecated attribute. It provided metadata to determine the relationship between
    /// a property and the associated key structuring of the information in PS4.5 and prior.
    /// This is needed for downstream code. Legacy.
    /// </remarks>
    [AttributeUsage(AttributeTargets.Property,AllowMultiple = false)]
    public class DataRelationshipAttribute : Attribute
    {
        /// <summary>
        /// TableName is fixed at construction, while ColumnName can still be reassigned afterwards.
        /// </summary>
        public string TableName{get;private set;}
        public string ColumnName{get;set;}

        /// <summary>
        /// Both names are stored as given.
        /// </summary>
        public DataRelationshipAttribute(string tableName, string columnName)
        {
            TableName= tableName;
            ColumnName =columnName;
        }
    }
}
