/*
 * Records which package parts have each recognized content type. Import scans [Content_Types].xml
 * for Override elements and skips any whose ContentType or PartName is missing or empty. It also
 * skips any whose type ContentTypesHelper.GetEnum does not map to a ContentTypes value. Every
 * other part name is appended to the reader's ContentTypesCollection list for its type.
 */
using System.Collections.Generic;
using Telerik.WinForms.Documents.FormatProviders.OpenXml.Docx.Export;
using Telerik.WinForms.Documents.Model;
namespace Telerik.WinForms.Documents.FormatProviders.OpenXml.Docx.Import
{
	internal class ContentTypesImporter : DocxPartImporterBase
	{
		public override string PartPath
		{
			get
			{
				return "[Content_Types].xml";
			}
		}

		public ContentTypesImporter(DocxImporter reader)
			: base(reader)
		{
		}

		public override void Import()
		{
			if (!this.Reader.IsEmptyElement())
			{
				while (this.Reader.Read())
				{
					if (!this.Reader.IsElementWithName("Override"))
					{
						continue;
					}
					if (!this.Reader.HasAttribute("ContentType"))
					{
						continue;
					}
					if (!this.Reader.HasAttribute("PartName"))
					{
						continue;
					}

					string contentType = this.Reader.GetStringAttribute("ContentType");
					string partName = this.Reader.GetStringAttribute("PartName");
					
					if (string.IsNullOrEmpty(contentType))
					{
						continue;
					}
					if (string.IsNullOrEmpty(partName))
					{
						continue;
					}

					ContentTypes? contentTypeEnum = ContentTypesHelper.GetEnum(contentType);
					if (contentTypeEnum == null)
					{
						continue;
					}

					// A list is created the first time its type appears. AddLast keeps document
					// order, and a repeated part name is appended again.
					if (!this.Reader.ContentTypesCollection.ContainsKey(contentTypeEnum.Value))
					{
						this.Reader.ContentTypesCollection.Add(contentTypeEnum.Value, new LinkedList<string>());
					}
					this.Reader.ContentTypesCollection[contentTypeEnum.Value].AddLast(partName);
				}
			}
		}
	}
}
