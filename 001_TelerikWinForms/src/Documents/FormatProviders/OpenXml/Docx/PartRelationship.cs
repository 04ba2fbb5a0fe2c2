namespace Telerik.WinForms.Documents.FormatProviders.OpenXml.Docx
{
	/// <summary>
	/// One Relationship of a package part (.rels): its Id, its type URI and the target part or URL.
	/// </summary>
	internal class PartRelationship
	{
		public PartRelationship(string id, string type, string target)
		{
			this.ID = id;
			this.Type = type;
			this.Target = target;
		}

		public string ID { get; private set; }

		public string Type { get; private set; }

		public string Target { get; private set; }
	}
}
