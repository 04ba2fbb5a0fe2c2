/*
 * Maps RTF destination names to handler methods that turn a parsed group into document model
 * changes through a shared RtfImportContext. Table groups (fonts, colors, lists, styles, info) go
 * whole to readers on the context. Bookmarks, fields and comments are linked across separate
 * groups through context state. AnnotationRangeStarts pairs starts with ends by name, Comments and
 * CurrentCommentHandler carry comment data between the atnid, atnauthor, atntime and annotation
 * groups, and ShouldIgnoreFieldStyle passes a field's decision on to its fldrslt group. Headers
 * and footers are imported by a nested importer into a separate document.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Telerik.WinForms.Documents.FormatProviders.Rtf.Exceptions;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.Model.Fields;
using Telerik.WinForms.Documents.Model.Fields.CodeExpressions;
using Telerik.WinForms.Documents.Model.Styles;

namespace Telerik.WinForms.Documents.FormatProviders.Rtf.Import.RtfHandlers
{
	/// <summary>
	/// Stateless holder of the group handlers; all state lives in the RtfImportContext passed to
	/// each call.
	/// </summary>
	static class RtfGroupHandlers
	{
		/// <summary>
		/// Keys are destination names without the backslash, and entries are set through the
		/// indexer, so an existing handler for the same key is replaced rather than causing an
		/// error.
		/// </summary>
		public static void InitializeGroupHandlers(Dictionary<string, ControlGroupHandler> groupHandlers)
		{
			groupHandlers["fonttbl"] = FontTableHandler;
			groupHandlers["colortbl"] = ColorTableHandler;
			groupHandlers["generator"] = GeneratorHandler;

			groupHandlers["listtable"] = ListTableHandler;
			groupHandlers["listoverridetable"] = ListOverrideTableHandler;

			groupHandlers["defchp"] = DefaultCharacterPropertiesHandler;
			groupHandlers["defpap"] = DefaultParagraphGroupHandler;
			groupHandlers["stylesheet"] = StylesTableHandler;

			// These destinations map to IgnoreGroupHandler, so their groups produce nothing in the
			// imported document.
			groupHandlers["themedata"] = IgnoreGroupHandler;
            groupHandlers["colorschememapping"] = IgnoreGroupHandler;
            groupHandlers["filetbl"] = IgnoreGroupHandler;
			groupHandlers["pgptbl"] = IgnoreGroupHandler;
			groupHandlers["revtbl"] = IgnoreGroupHandler;
			groupHandlers["rsidtbl"] = IgnoreGroupHandler;
			groupHandlers["protusertbl"] = IgnoreGroupHandler;
			groupHandlers["pntext"] = IgnoreGroupHandler;

			groupHandlers["info"] = DocumentInfoGroupHandler;

			groupHandlers["pict"] = ImageGroupHandler;
			groupHandlers["shp"] = ShapeGroupHandler;


			// nonshppict is dropped while shppict uses VisitGroupHandler, so of the two picture
			// alternatives only the shppict one can reach the pict handler.
			groupHandlers["nonesttables"] = IgnoreGroupHandler;
			groupHandlers["nonshppict"] = IgnoreGroupHandler;
			groupHandlers["shppict"] = VisitGroupHandler;
			groupHandlers["nesttableprops"] = VisitGroupHandler;

			groupHandlers["listtext"] = IgnoreGroupHandler;

			groupHandlers["bkmkstart"] = BookmarkStartHandler;
			groupHandlers["bkmkend"] = BookmarkEndHandler;

			groupHandlers["field"] = FieldHandler;
			groupHandlers["fldrslt"] = FieldResultHandler;

			groupHandlers["atrfstart"] = CommentStartHandler;
			groupHandlers["atrfend"] = CommentEndHandler;
			groupHandlers["atnauthor"] = CommentAuthorHandler;
			groupHandlers["annotation"] = CommentDefinitionHandler;
			groupHandlers["atnid"] = CommentIdHandler;
			groupHandlers["atntime"] = CommentTimeHandler;
			groupHandlers["docvar"] = DocumentVariableHandler;

			// All eight header and footer variants share one handler, which tells them apart by
			// group.Destination.
			groupHandlers["header"] = HeaderFooterHandler;
			groupHandlers["headerf"] = HeaderFooterHandler;
			groupHandlers["headerl"] = HeaderFooterHandler;
			groupHandlers["headerr"] = HeaderFooterHandler;
			groupHandlers["footer"] = HeaderFooterHandler;
			groupHandlers["footerf"] = HeaderFooterHandler;
			groupHandlers["footerl"] = HeaderFooterHandler;
			groupHandlers["footerr"] = HeaderFooterHandler;

			groupHandlers["footnote"] = IgnoreGroupHandler;
		}

		/// <summary>
		/// Returns false and touches nothing, so the group is dropped.
		/// </summary>
		private static bool IgnoreGroupHandler(RtfGroup group, RtfImportContext context)
		{
			return false;
		}

		/// <summary>
		/// Returns true without doing anything, so the group itself adds nothing but is not marked
		/// as consumed.
		/// </summary>
		private static bool VisitGroupHandler(RtfGroup group, RtfImportContext context)
		{
			return true;
		}

		/// <summary>
		/// Like the other table handlers, checks the destination by name, hands the whole group to
		/// the matching reader on the context and returns false because the reader has consumed it.
		/// </summary>
		private static bool FontTableHandler(RtfGroup group, RtfImportContext context)
		{
			Util.EnsureGroupDestination(group, "fonttbl");

			context.FontTable.FillFontTable(group);

			return false;
		}

		private static bool ColorTableHandler(RtfGroup group, RtfImportContext context)
		{
			Util.EnsureGroupDestination(group, "colortbl");

			context.ColorTable.FillColorTable(group);

			return false;
		}

		private static bool GeneratorHandler(RtfGroup group, RtfImportContext context)
		{
			Util.EnsureGroupDestination(group, "generator");

			// Reads the generator name only when the group has exactly three elements and the
			// third is text; any other shape leaves context.Generator unchanged.
			if (group.Elements.Count == 3 && group.Elements[2] is RtfText)
			{
				context.Generator = ((RtfText)group.Elements[2]).Text;
			}

			return false;
		}

		private static bool ListTableHandler(RtfGroup group, RtfImportContext context)
		{
			Util.EnsureGroupDestination(group, "listtable");

			context.ListTable.ReadTable(group, context);

			return false;
		}
		
		private static bool ListOverrideTableHandler(RtfGroup group, RtfImportContext context)
		{
			Util.EnsureGroupDestination(group, "listoverridetable");

			context.ListOverrideTable.ReadTable(group, context);

			return false;
		}

		private static bool DefaultCharacterPropertiesHandler(RtfGroup group, RtfImportContext context)
		{
			Util.EnsureGroupDestination(group, "defchp");

			context.StylesTable.ImportDefaultSpanStyle(group, context);

			return false;
		}

		private static bool DefaultParagraphGroupHandler(RtfGroup group, RtfImportContext context)
		{
			Util.EnsureGroupDestination(group, "defpap");

			context.StylesTable.ImportDefaultParagraphStyle(group, context);

			return false;
		}

		private static bool StylesTableHandler(RtfGroup group, RtfImportContext context)
		{
			Util.EnsureGroupDestination(group, "stylesheet");

			context.StylesTable.ReadTable(group, context);

			return false;
		}

		private static bool ImageGroupHandler(RtfGroup group, RtfImportContext context)
		{
			Util.EnsureGroupDestination(group, "pict");

            var inline = context.ImageBuilder.ReadImage(group);

			// ReadImage can return null, in which case the picture is skipped and no inline is
			// added.
			if (inline != null)
			{
                context.AddInline(inline);
			}

			return false;
		}

        /// <summary>
        /// One shape can yield an inline, watermark settings, both or neither. A watermark is
        /// stored on the context, where HeaderFooterHandler reads it back from the child context of
        /// a header.
        /// </summary>
        private static bool ShapeGroupHandler(RtfGroup group, RtfImportContext context)
        {
            Inline inline = null;
            DocumentWatermarkSettings watermarkSettings = null;

            context.ShapeBuilder.ReadShape(group, out inline, out watermarkSettings);

            if (inline != null)
            {
                context.AddInline(inline);
            }

            if (watermarkSettings != null)
            {
                context.CurrentWatermarkSettings = watermarkSettings;
            }

            return false;
        }

		private static bool DocumentInfoGroupHandler(RtfGroup group, RtfImportContext context)
		{
			Util.EnsureGroupDestination(group, "info");

			context.DocumentInfo.FillDocumentInfo(group);

			return false;
		}

		private static bool BookmarkStartHandler(RtfGroup group, RtfImportContext context)
		{
			// The first text element of the group is used as the bookmark name.
			RtfText text = group.Elements.FirstOrDefault(e=> e is RtfText) as RtfText;

			if(text != null)
			{
				// Bookmarks share AnnotationRangeStarts with comments. A name already present is
				// skipped, so when a name repeats only its first start is kept.
				if(context.AnnotationRangeStarts.ContainsKey(text.Text) == false)
				{
					BookmarkRangeStart bookmarkStart = new BookmarkRangeStart(text.Text);

					context.AddInline(bookmarkStart);
					context.AnnotationRangeStarts[text.Text] = bookmarkStart;
				}
			}

			return false;
		}

		private static bool BookmarkEndHandler(RtfGroup group, RtfImportContext context)
		{
			RtfText text = group.Elements.FirstOrDefault(e => e is RtfText) as RtfText;

			if (text != null)
			{
				// An end is added only when its start exists and is still unpaired. An end with no
				// start, or a second end for the same name, is dropped.
				if (context.AnnotationRangeStarts.ContainsKey(text.Text) && context.AnnotationRangeStarts[text.Text].End == null)
				{
					BookmarkRangeEnd bookmarkEnd = new BookmarkRangeEnd();
					bookmarkEnd.PairWithStart(context.AnnotationRangeStarts[text.Text]);
				
					context.AddInline(bookmarkEnd);
				}
			}

			return false;
		}

        private static bool FieldHandler(RtfGroup group, RtfImportContext context)
        {
            // The instruction is the child group with destination fldinst. Without it no field is
            // created, but the handler still returns true.
            RtfGroup instructionGroup = group.Elements.FirstOrDefault(e => e is RtfGroup && ((RtfGroup)e).Destination == "fldinst") as RtfGroup;

            if (instructionGroup != null)
            {
                string instructionText = RtfHelper.GetGroupText(instructionGroup);

                // A child context keeps the imported instruction out of the main document; its own
                // document later becomes the instruction fragment.
                RtfImportContext childContext = new RtfImportContext(context);
                RtfStyleImporter styleImporter = new RtfStyleImporter(childContext);
                // The field group's character formatting is read into the child context and then
                // copied into the parent's current span properties.
                styleImporter.ImportStyleGroup(group);
                context.CurrentStyle.SpanStyle.SpanProperties.CopyPropertiesFrom(childContext.CurrentStyle.SpanStyle.Properties);

                RtfDocumentImporter importer = new RtfDocumentImporter(childContext);
                importer.ImportRoot(instructionGroup);

                Model.DocumentFragment fieldInstructions = new DocumentFragment(importer.Context.Document);
                // The factory builds the field from the instruction fragment. A null result means
                // no field start is added for this group.
                CodeBasedField codeBasedField = CodeBasedFieldFactory.CreateFromFieldFragment(fieldInstructions);

                if (codeBasedField != null)
                {
                    // The flag stays on the context until the next field replaces it, and
                    // FieldResultHandler reads it for this field's result group.
                    if (ShouldIgnoreFieldStyle(codeBasedField.GetType()))
                    {
                        context.ShouldIgnoreFieldStyle = true;
                    }
                    else
                    {
                        context.ShouldIgnoreFieldStyle = false;
                    }

                    // The field is registered for update when PostProcessField took an image URI
                    // from the \d switch, or when the field is a hyperlink.
                    bool shouldProcessField = PostProcessField(codeBasedField, instructionText);
                    shouldProcessField |= codeBasedField is HyperlinkField;
                    FieldRangeStart fieldStart = new FieldRangeStart();
                    codeBasedField.DisplayMode = FieldDisplayMode.Result;

                    fieldStart.Field = codeBasedField;
                    if (!context.ShouldIgnoreFieldStyle)
                    {
                        fieldStart.UpdateDefaultSpanStyle(childContext.CurrentStyle.SpanStyle);
                    }

                    context.AddInline(fieldStart);
                    // Recording the start on the current style links later content to this field.
                    context.CurrentStyle.CurrentFieldStart = fieldStart;

                    if (shouldProcessField)
                    {
                        context.RegisterFieldToUpdate(fieldStart);
                    }
                }
            }

            return true;
        }

        private static bool FieldResultHandler(RtfGroup group, RtfImportContext context)
        {
            Util.EnsureGroupDestination(group, "fldrslt");

            // For fields whose style is ignored, this returns true without building a span, so the
            // result is not collapsed into one styled span here.
            if (context.ShouldIgnoreFieldStyle)
            {
                return true;
            }

            string text = RtfHelper.GetGroupText(group);

            // An empty result becomes a single zero-width space, so the field still has a result
            // span.
            if (string.IsNullOrEmpty(text))
            {
                text = '\u200B'.ToString();
            }

            // The whole result text becomes one span with the current style, so differing
            // formatting inside the result group is not kept.
            Span span = new Span(text);
            context.CurrentStyle.ApplyStyleToSpan(span);

            context.AddInline(span);

            return false;
        }

        /// <summary>
        /// Matches exact types with ==, so a subclass of ReferenceFieldBase returns false unless
        /// its own type is listed here.
        /// </summary>
        private static bool ShouldIgnoreFieldStyle(Type fieldType)
        {
            //ignore IncludePictureField and TOC fields to prevent side effects from direct formatting of the field content per specification - section 17.16. and 17.16.1
            if (fieldType == typeof(IncludePictureField) || fieldType == typeof(TableOfContentsField) || fieldType == typeof(TCField) ||
                fieldType == typeof(BibliographyField) || fieldType == typeof(CitationField) ||
                fieldType == typeof(ReferenceFieldBase) || fieldType == typeof(StyleReferenceField) || fieldType == typeof(HyperlinkField) ||
				fieldType == typeof(SequentialField) ||
				fieldType == typeof(NotSupportedField))
            {
                return true;
            }

            return false;
        }

        /// <summary>
        /// Acts only on an IncludePictureField whose ImageUri is empty. It parses the raw
        /// instruction text and uses the argument of the \d switch as the URI, returning true only
        /// when a URI was set.
        /// </summary>
        private static bool PostProcessField(CodeBasedField codeBasedField, string instructionText)
        {
            IncludePictureField includePictureField = codeBasedField as IncludePictureField;

            if (includePictureField != null && string.IsNullOrEmpty(includePictureField.ImageUri))
            {
                FieldCodeParser parser = new FieldCodeParser();
                FieldCodeExpression fieldExpression;
                if(parser.TryParse(instructionText, out fieldExpression))
                {
                    FieldSwitchNode fieldSwitch = fieldExpression.GetFieldSwitch("\\d");

                    if (fieldSwitch != null && fieldSwitch.FieldArgumentNode != null &&
                        !string.IsNullOrEmpty(fieldSwitch.FieldArgumentNode.Text))
                    {
                        string imageSourceUri = fieldSwitch.FieldArgumentNode.Text;
                        if(imageSourceUri.StartsWith("//"))
                        {
                            imageSourceUri = "http:" + imageSourceUri;
                        }

                        includePictureField.ImageUri = imageSourceUri;
                        return true;
                    }
                }
            }

            return false;
        }

		private static bool CommentStartHandler(RtfGroup group, RtfImportContext context)
		{
			// Unlike bookmark starts, a comment start replaces any earlier entry with the same id.
			RtfText text = group.Elements.FirstOrDefault(e => e is RtfText) as RtfText;

			if (text != null)
			{
				CommentRangeStart commentRangeStart = new CommentRangeStart();

				context.AddInline(commentRangeStart);

				context.AnnotationRangeStarts[text.Text] = commentRangeStart;
			}

			return false;
		}
		
		private static bool CommentEndHandler(RtfGroup group, RtfImportContext context)
		{
			RtfText text = group.Elements.FirstOrDefault(e => e is RtfText) as RtfText;

			if (text != null)
			{
				// A comment end needs a start under the same id. The Comment is taken from
				// context.Comments, or a placeholder is created there so that
				// CommentDefinitionHandler can later fill the same object.
				if (context.AnnotationRangeStarts.ContainsKey(text.Text))
				{
					CommentRangeEnd bookmarkEnd = new CommentRangeEnd();
					
					Comment comment;

					if(context.Comments.ContainsKey(text.Text))
					{
						comment = context.Comments[text.Text];
					}
					else
					{
						comment = new Comment();

						context.Comments[text.Text] = comment;
					}

					bookmarkEnd.Comment = comment;

					bookmarkEnd.PairWithStart(context.AnnotationRangeStarts[text.Text]);

					context.AddInline(bookmarkEnd);
				}
			}

			return false;
		}
		
		private static bool CommentIdHandler(RtfGroup group, RtfImportContext context)
		{
			// Each atnid group starts a new CommentImporter, replacing any earlier one.
			context.CurrentCommentHandler = new CommentImporter(context);

			context.CurrentCommentHandler.ImportCommentId(group);

			return false;
		}
		
		private static bool CommentAuthorHandler(RtfGroup group, RtfImportContext context)
		{
			// Uses the importer created by CommentIdHandler with no null check, so atnauthor must
			// come after atnid.
			context.CurrentCommentHandler.ImportAuthor(group);

			return false;
		}
		
		private static bool CommentTimeHandler(RtfGroup group, RtfImportContext context)
		{
			context.CurrentCommentHandler.ImportTime(group);
			return false;
		}

		private static bool CommentDefinitionHandler(RtfGroup group, RtfImportContext context)
		{
			// An annotation without a preceding atnid still gets an importer here.
			if (context.CurrentCommentHandler == null)
			{
				context.CurrentCommentHandler = new CommentImporter(context);
			}

			CommentImporter commentHandler = context.CurrentCommentHandler;
			commentHandler.ImportCommentDefinition(group);

			// When a range end already created the Comment for this id, its Author, Name and Body
			// are copied into that object, because the range end holds a reference to it.
			if(context.Comments.ContainsKey(commentHandler.RefID))
			{
				context.Comments[commentHandler.RefID].Author = commentHandler.Comment.Author;
				context.Comments[commentHandler.RefID].Name = commentHandler.Comment.Name;
				context.Comments[commentHandler.RefID].Body = commentHandler.Comment.Body;
			}
			else
			{
				context.Comments[commentHandler.RefID] = commentHandler.Comment;
			}

			// Clearing the importer makes the next comment start from a fresh one.
			context.CurrentCommentHandler = null;
			return false;
		}

		private static bool HeaderFooterHandler(RtfGroup group, RtfImportContext context)
		{
			// Each header or footer is imported into its own document. IsChildDocument marks the
			// child context, and the resulting document is used as the part's Body.
			RtfImportContext childContext = new RtfImportContext(context);
			childContext.IsChildDocument = true;
			RtfDocumentImporter subImporter = new RtfDocumentImporter(childContext);

			subImporter.ImportRoot(group);

			switch (group.Destination)
			{
			    // Plain "header" unlinks the Default, First and Even headers but sets only the
			    // Default body.
			    case "header":
			        context.CurrentSection.UnlinkHeaderFromPrevious(HeaderFooterType.Default);
			        context.CurrentSection.UnlinkHeaderFromPrevious(HeaderFooterType.First);
			        context.CurrentSection.UnlinkHeaderFromPrevious(HeaderFooterType.Even);
			        context.CurrentSection.Headers.Default.Body = subImporter.Context.Document;
			        if (subImporter.Context.CurrentWatermarkSettings != null)
                        {
			            context.CurrentSection.Headers.Default.WatermarkSettings = subImporter.Context.CurrentWatermarkSettings;
			        }
			        break;
			    // "headerr" unlinks and sets only the Default header.
			    case "headerr":
			        context.CurrentSection.UnlinkHeaderFromPrevious(HeaderFooterType.Default);
			        context.CurrentSection.Headers.Default.Body = subImporter.Context.Document;
			        if (subImporter.Context.CurrentWatermarkSettings != null)
			        {
			            context.CurrentSection.Headers.Default.WatermarkSettings = subImporter.Context.CurrentWatermarkSettings;
			        }
			        break;
			    case "headerf":
			        context.CurrentSection.UnlinkHeaderFromPrevious(HeaderFooterType.First);
			        context.CurrentSection.Headers.First.Body = subImporter.Context.Document;
			        if (subImporter.Context.CurrentWatermarkSettings != null)
			        {
			            context.CurrentSection.Headers.First.WatermarkSettings = subImporter.Context.CurrentWatermarkSettings;
			        }
			        break;
			    // "headerl" is applied to the Even header.
			    case "headerl":
			        context.CurrentSection.UnlinkHeaderFromPrevious(HeaderFooterType.Even);
			        context.CurrentSection.Headers.Even.Body = subImporter.Context.Document;
			        if (subImporter.Context.CurrentWatermarkSettings != null)
			        {
			            context.CurrentSection.Headers.Even.WatermarkSettings = subImporter.Context.CurrentWatermarkSettings;
			        }
			        break;
			    // Footer cases never copy watermark settings; only headers do.
			    case "footer":
			        context.CurrentSection.UnlinkFooterFromPrevious(HeaderFooterType.First);
			        context.CurrentSection.UnlinkFooterFromPrevious(HeaderFooterType.Even);
			        context.CurrentSection.UnlinkFooterFromPrevious(HeaderFooterType.Default);
			        context.CurrentSection.Footers.Default.Body = subImporter.Context.Document;
			        break;
			    case "footerr":
			        context.CurrentSection.UnlinkFooterFromPrevious(HeaderFooterType.Default);
			        context.CurrentSection.Footers.Default.Body = subImporter.Context.Document;
			        break;
			    case "footerf":
			        context.CurrentSection.UnlinkFooterFromPrevious(HeaderFooterType.First);
			        context.CurrentSection.Footers.First.Body = subImporter.Context.Document;
			        break;
			    case "footerl":
			        context.CurrentSection.UnlinkFooterFromPrevious(HeaderFooterType.Even);
			        context.CurrentSection.Footers.Even.Body = subImporter.Context.Document;
			        break;
			    default:
					// Reached for any destination mapped to this handler but not listed above.
					throw new RtfUnexpectedElementException("Unexpected header/footer group.", group.Destination);
			}

			return false;
		}

        private static bool DocumentVariableHandler(RtfGroup group, RtfImportContext context)
        {
            // The first child group holds the variable name and the second its value. Further
            // groups are ignored, and with fewer than two groups nothing is stored.
            var pairGroups = from e in @group.Elements
                             where e is RtfGroup
                             select (RtfGroup)e;

            var pairGroupsArray = pairGroups.ToArray();

            if (pairGroupsArray.Length >= 2)
            {
                string name = RtfHelper.GetGroupText(pairGroupsArray[0]);
                string value = RtfHelper.GetGroupText(pairGroupsArray[1]);

                // An empty name is skipped, and a repeated name overwrites the earlier value.
                if (!String.IsNullOrEmpty(name))
                {
                    context.Document.DocumentVariables[name] = value;
                }
            }

            return false;
        }
	}
}
