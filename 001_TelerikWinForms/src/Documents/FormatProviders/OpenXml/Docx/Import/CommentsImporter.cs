/*
 * Reads the comments part of a DOCX package into Comment objects keyed by their w:id, for later
 * lookup through GetCommentByID. Import checks the w:comments root and hands each w:comment start
 * tag to ReadComment. ReadComment takes the id and author attributes and builds the body as a
 * separate document, using a new MainDocumentImporter that shares this reader. GetCommentByID can
 * only find comments that Import has already read.
 */
using System.Collections.Generic;
using Telerik.WinForms.Documents.Model;

namespace Telerik.WinForms.Documents.FormatProviders.OpenXml.Docx.Import
{
	internal class CommentsImporter : DocxPartImporterBase
	{
		private Dictionary<string, Telerik.WinForms.Documents.Model.Comment> commentsById;

		public override string PartPath
		{
			get { return "word\\comments.xml"; }
		}

		public CommentsImporter(DocxImporter importer)
			: base(importer)
		{
			this.commentsById = new Dictionary<string, Telerik.WinForms.Documents.Model.Comment>();
		}

		public override void Import()
		{
			this.Reader.ReadXmlDeclaration();
			this.Reader.Read();

			this.Reader.EnsureStartElementWithName("w:comments");

			while(this.Reader.Read())
			{
				if (this.Reader.IsEndElementWithName("w:comments"))
				{
					break;
				}

				if (this.Reader.IsStartElementWithName("w:comment"))
				{
					string commentId;
					var comment = this.ReadComment(out commentId);

					// A repeated id replaces the earlier comment.
					this.commentsById[commentId] = comment;
				}
			}
		}

		private Comment ReadComment(out string commentId)
		{
			this.Reader.EnsureStartElementWithName("w:comment");

			commentId = this.Reader.GetStringAttribute("w:id");
			Comment comment = new Comment();
			comment.Author = this.Reader.GetStringAttribute("w:author");

			var documentBodyImporter = new MainDocumentImporter(this.Reader);
			documentBodyImporter.BuildDocumentFromBlocks(@"w:comment");
			comment.Body = documentBodyImporter.Document;

			return comment;
		}

		public Comment GetCommentByID(string commentId)
		{
			return this.commentsById.GetValueOrNull(commentId);
		}
	}
}
