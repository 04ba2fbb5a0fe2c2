/*
 * Converts one WordprocessingML paragraph element and its children into a Paragraph of the
 * document model, reading forward through a shared DocxImporter. Import walks the paragraph's
 * child elements and hands runs, hyperlinks, field characters, annotations and revision marks to
 * helpers, which append inlines to the paragraph in document order. Paragraph properties collect
 * in one Style, and ApplyStyle copies it onto the paragraph at the end. Much state lives on the
 * reader rather than here: the field stack, the id-to-annotation-start map, hanging bookmarks and
 * permissions, and the revision context, so starts and ends can pair across paragraphs. Helpers
 * that read nested content loop on Read until their element's end tag, so the caller's loop
 * resumes after it.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Globalization;
using Telerik.WinControls.RichTextEditor.UI;
using Telerik.WinForms.Documents.FormatProviders.OpenXml.Docx.Parsing;
using Telerik.WinForms.Documents.Layout;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.Model.Notes;
using Telerik.WinForms.Documents.Model.Revisions;

namespace Telerik.WinForms.Documents.FormatProviders.OpenXml.Docx.Import
{
    /// <summary>
    /// Represents a service that is responsible for importing the document paragraph
    /// from <see cref="DocxPackage"/>.
    /// </summary>
    internal class ParagraphImporter : DocumentElementImporter<Paragraph>
    {
        RadDocument associatedDocument;
        /// <summary>
        /// Paragraph-level style filled from w:pPr during Import and applied to the paragraph at
        /// the end. The same instance is also passed to the run and hyperlink builders as the
        /// parent style for span formatting. It is created once in the constructor.
        /// </summary>
        Style style;
        /// <summary>
        /// Bookmark names in this list produce no BookmarkRangeStart. Because no start is
        /// registered under its id, the matching bookmarkEnd finds nothing in the map and is
        /// dropped as well.
        /// </summary>
        static readonly string[] BookmarkNamesToSkip = new string[] { "_GoBack" };
        /// <summary>
        /// Most recent comment range end created by ReadCommentRangeEnd. A later w:commentReference
        /// inside a run attaches the comment to it and resets it to null, so each end receives at
        /// most one comment.
        /// </summary>
        CommentRangeEnd lastCommentRangeEnd;

        /// <summary>
        /// Passed to every ParagraphStyleImporter created for a w:pPr element.
        /// </summary>
        public bool ShouldImportSectionProperties { get; set; }

        public Style Style
        {
            get
            {
                return this.style;
            }
        }

        /// <summary>
        /// When null, VML shapes whose id carries one of the watermark prefixes are handled like
        /// any other picture shape. When set, such shapes fill these settings and produce no
        /// inline.
        /// </summary>
        public DocumentWatermarkSettings WatermarkSettings { get; set; }

        /// <summary>
        /// Initializes a new instance of the <see cref="ParagraphImporter"/> class.
        /// </summary>
        /// <param name="importer">Document reader that provides input for the importer service.</param>
        public ParagraphImporter(DocxImporter importer, RadDocument associatedDocument)
            : base(importer)
        {
            this.associatedDocument = associatedDocument;
            // The style is marked as a paragraph style before any w:pPr content is read into it.
            this.style = new Style();
            this.style.StyleType = Model.Styles.StyleType.Paragraph;
        }

        /// <summary>
        /// Requires the reader to be on a w:p start tag. Hanging bookmarks and permission ranges
        /// are attached first, so they sit before any content. Each child element is then
        /// dispatched until the matching w:p end tag, and the collected style is applied last. An
        /// empty w:p yields a default paragraph that carries only hanging annotations and the
        /// style.
        /// </summary>
        public override Paragraph Import(Style parentStyle)
        {
            this.Reader.EnsureStartElementWithName("w:p");
            Paragraph paragraph = this.Reader.CreateDefaultParagraph();

            // Bookmarks are attached before permission ranges, so when both are hanging, the
            // bookmark markers come first in the inline list.
            this.ProcessHangingBookmarks(paragraph);
            this.ProcessHangingPermissionRanges(paragraph);

            // A self-closing w:p has no children and no end tag, so the read loop runs only for an
            // element with content.
            if (!this.Reader.IsEmptyElement())
            {
                while (this.Reader.Read())
                {
                    if (this.Reader.IsEndElementWithName("w:p"))
                    {
                        break;
                    }
                    else if (this.Reader.IsElementWithName("w:hyperlink"))
                    {
                        this.BuildHyperlink(this.style, paragraph);
                    }
                    else if (this.Reader.IsElementWithName("w:r"))
                    {
                        this.BuildRun(this.style, paragraph);
                    }
                    else if (this.Reader.IsElementWithName("w:fldChar"))
                    {
                        // A w:fldChar found directly under w:p, outside a run, goes through the
                        // same field-stack logic that BuildRun uses for field characters inside
                        // runs.
                        FieldCharacterInline fldChar = this.BuildFieldCharacterInline();
                        this.ProcessFieldCharacterInline(fldChar, paragraph);
                    }
                    else if (this.Reader.IsElementWithName("w:commentRangeStart"))
                    {
                        this.ReadCommentRangeStart(paragraph);
                    }
                    else if (this.Reader.IsElementWithName("w:commentRangeEnd"))
                    {
                        this.ReadCommentRangeEnd(paragraph);
                    }
                    else if (this.Reader.IsElementWithName("w:pPr"))
                    {
                        // Each w:pPr gets a fresh style importer that writes into the shared
                        // style. Nothing reaches the paragraph until ApplyStyle runs after the
                        // loop.
                        ParagraphStyleImporter styleImporter = new ParagraphStyleImporter(this.Reader, this.ShouldImportSectionProperties);
                        styleImporter.ReadStyle(this.style);
                    }
                    else if (this.Reader.IsElementWithName("w:bookmarkStart"))
                    {
                        this.HandleBookmarkRangeStart(paragraph, ReadBookmarkRangeStart(this.Reader));
                    }
                    else if (this.Reader.IsElementWithName("w:bookmarkEnd"))
                    {
                        this.HandleBookmarkRangeEnd(paragraph, ReadBookmarkRangeEnd(this.Reader));
                    }
                    else if (this.Reader.IsStartElementWithName("w:fldSimple"))
                    {
                        // A simple field carries its whole instruction in the w:instr attribute.
                        // The instruction fragment is therefore a single span of that text, and
                        // the field start is created at once, with no begin or separate step.
                        var documentFragment = DocumentFragment.CreateFromInline(new Span(this.Reader.GetStringAttribute("w:instr")));
                        var fieldStartSimple = ProcessFieldStart(documentFragment);
                        if (fieldStartSimple != null)
                        {
                            // Pushed with IsInInstruction false because the element's children
                            // form the field result. Runs read before the end tag are routed
                            // through this stack entry by BuildRun.
                            this.Reader.FieldsStack.Push(new FieldStartInfo() { FieldStart = fieldStartSimple, IsInInstruction = false });
                            paragraph.Inlines.Add(fieldStartSimple);
                        }
                    }
                    else if (this.Reader.IsEndElementWithName("w:fldSimple"))
                    {
                        // The end tag pops whichever field is on top of the stack. With an empty
                        // stack the end tag is ignored.
                        if (this.Reader.FieldsStack.Count > 0)
                        {
                            var fieldInfo = this.Reader.FieldsStack.Pop();
                            if (fieldInfo.FieldStart != null)
                            {
                                var fieldEnd = this.ProcessFieldEnd(fieldInfo.FieldStart);
                                paragraph.Inlines.Add(fieldEnd);
                            }
                        }
                    }
                    else if (this.Reader.IsStartElementWithName("w:permStart"))
                    {
                        this.HandlePermissionRangeStart(paragraph, ReadPermissionRangeStart(this.Reader));
                    }
                    else if (this.Reader.IsStartElementWithName("w:permEnd"))
                    {
                        this.HandlePermissionRangeEnd(paragraph, ReadPermissionRangeEnd(this.Reader));
                    }
                    else if ((this.Reader.IsStartElementWithName("w:del") || this.Reader.IsStartElementWithName("w:moveFrom")) && !this.Reader.IsEmptyElement())
                    {
                        this.HandleDeleteRangeStart(paragraph);
                    }
                    else if (this.Reader.IsEndElementWithName("w:del") || this.Reader.IsEndElementWithName("w:moveFrom"))
                    {
                        this.HandleDeleteRangeEnd(paragraph);
                    }
                    else if ((this.Reader.IsStartElementWithName("w:ins") || this.Reader.IsStartElementWithName("w:moveTo")) && !this.Reader.IsEmptyElement())
                    {
                        this.HandleInsertRangeStart(paragraph);
                    }
                    else if (this.Reader.IsEndElementWithName("w:ins") || this.Reader.IsEndElementWithName("w:moveTo"))
                    {
                        this.HandleInsertRangeEnd(paragraph);
                    }
                    else if (this.Reader.IsElementWithName("w:moveFromRangeStart"))
                    {
                        this.HandleMoveFromRangeStart();
                    }
                    else if (this.Reader.IsElementWithName("w:moveFromRangeEnd"))
                    {
                        this.HandleMoveFromRangeEnd();
                    }
                    else if (this.Reader.IsElementWithName("w:moveToRangeStart"))
                    {
                        this.HandleMoveFromToRangeStart();
                    }
                    else if (this.Reader.IsElementWithName("w:moveToRangeEnd"))
                    {
                        this.HandleMoveToRangeEnd();
                    }
                }
            }

            // Runs after the loop so that every w:pPr value read into the style is present before
            // it is copied onto the paragraph.
            this.ApplyStyle(paragraph, this.style);
            return paragraph;
        }

        /// <summary>
        /// Attaches permission starts and ends that the reader recorded outside any paragraph to
        /// the start of this paragraph. The reader's lists are then cleared so no later paragraph
        /// receives them again. Starts are handled before ends, so an end whose start is in the
        /// same hanging list finds it already registered by id.
        /// </summary>
        void ProcessHangingPermissionRanges(Paragraph paragraph)
        {
            foreach (var start in this.Reader.HangingPermissionRangeStarts)
            {
                this.HandlePermissionRangeStart(paragraph, start);
            }

            this.Reader.HangingPermissionRangeStarts.Clear();

            foreach (var end in this.Reader.HangingPermissionRangeEnds)
            {
                this.HandlePermissionRangeEnd(paragraph, end);
            }

            this.Reader.HangingPermissionRangeEnds.Clear();
        }

        /// <summary>
        /// Same handling as for hanging permission ranges, applied to bookmarks. Starts go first so
        /// hanging ends can pair with them, and both lists are cleared afterwards.
        /// </summary>
        void ProcessHangingBookmarks(Paragraph paragraph)
        {
            foreach (var start in this.Reader.HangingBookmarkStarts)
            {
                this.HandleBookmarkRangeStart(paragraph, start);
            }

            this.Reader.HangingBookmarkStarts.Clear();

            foreach (var end in this.Reader.HangingBookmarkEnds)
            {
                this.HandleBookmarkRangeEnd(paragraph, end);
            }

            this.Reader.HangingBookmarkEnds.Clear();
        }

        /// <summary>
        /// Routes a run's inlines by field state. A run that begins with a field character only
        /// updates the field stack. Instruction text goes into the innermost open field's current
        /// fragment and reaches the paragraph only when AreAllFieldsInResult holds. Ordinary text
        /// reaches the paragraph when no field is open. Otherwise it is copied into that fragment
        /// as well, and added to the paragraph only when AreAllFieldsInResult holds.
        /// </summary>
        void BuildRun(Style style, Paragraph paragraph)
        {
            RunContent run = this.BuildInline(style);

            Inline firstInline = run.Inlines.FirstOrDefault();
            // Only the first inline is checked. When it is a field character, the run adds nothing
            // else to the paragraph or to any field fragment.
            if (firstInline is FieldCharacterInline)
            {
                this.ProcessFieldCharacterInline((FieldCharacterInline)firstInline, paragraph);
                return;
            }

            if (run.IsInstructionText)
            {
                if (this.Reader.FieldsStack.Count > 0)
                {
                    FieldStartInfo currentField = this.Reader.FieldsStack.Peek();
                    // CurrentFragment belongs to the innermost open field, so nested field text is
                    // collected only there. The nested field's start and end markers are added to
                    // the parent's fragment by ProcessFieldCharacterInline.
                    currentField.CurrentFragment.AddRange(run.Inlines.CastCovariant<Inline, DocumentElement>());
                }

                if (this.Reader.FieldsStack.AreAllFieldsInResult)
                {
                    paragraph.Inlines.AddRange(run.Inlines);
                }
            }
            else if (run.Inlines.Count > 0)
            {
                if (this.Reader.FieldsStack.Count == 0)
                {
                    paragraph.Inlines.AddRange(run.Inlines);
                }
                else
                {
                    FieldStartInfo currentField = this.Reader.FieldsStack.Peek();
                    currentField.CurrentFragment.AddRange(run.Inlines.CastCovariant<Inline, DocumentElement>());
                    if (this.Reader.FieldsStack.AreAllFieldsInResult)
                    {
                        paragraph.Inlines.AddRange(run.Inlines);
                    }
                }
            }

        }

        /// <summary>
        /// Carries out the begin, separate and end steps of complex fields over the reader's
        /// FieldsStack. begin pushes an empty entry. separate turns the collected instruction into
        /// a field start and moves the entry into its result. end pops the entry, creates the start
        /// if no separate came, and emits the matching end. Any other type value is ignored.
        /// Example: begin, instrText, separate, text, end yields field start, text and field end in
        /// the paragraph, provided AreAllFieldsInResult holds at each step.
        /// </summary>
        void ProcessFieldCharacterInline(FieldCharacterInline fldChar, Paragraph paragraph)
        {
            if (fldChar.Type == "begin")
            {
                this.Reader.FieldsStack.Push(new FieldStartInfo());
            }
            else if (fldChar.Type == "separate")
            {
                if (this.Reader.FieldsStack.Count > 0)
                {
                    FieldStartInfo currentFieldData = this.Reader.FieldsStack.Peek();
                    // IsInInstruction is cleared after the start is built but before
                    // AreAllFieldsInResult is checked. This entry therefore already counts as
                    // being in its result when the code decides whether the start goes into the
                    // paragraph.
                    currentFieldData.FieldStart = this.ProcessFieldStart(currentFieldData.InstructionFragment);
                    currentFieldData.IsInInstruction = false;
                    if (this.Reader.FieldsStack.AreAllFieldsInResult)
                    {
                        paragraph.Inlines.Add(currentFieldData.FieldStart);
                    }

                    // For a nested field, the start also goes into the fragment of the enclosing
                    // entry returned by DoublePeekFieldsStack. This way the outer field's content
                    // keeps the inner field's marker.
                    if (this.Reader.FieldsStack.Count > 1)
                    {
                        FieldStartInfo parentFieldData = this.Reader.FieldsStack.DoublePeekFieldsStack();
                        parentFieldData.CurrentFragment.Add(currentFieldData.FieldStart);
                    }
                }
            }
            else if (fldChar.Type == "end")
            {
                if (this.Reader.FieldsStack.Count > 0)
                {
                    FieldStartInfo currentField = this.Reader.FieldsStack.Pop();

                    // A null start means no separate was seen, so the field has no result part.
                    // The start is created here from the instruction fragment and placed just
                    // before the end marker.
                    if (currentField.FieldStart == null)
                    {
                        currentField.FieldStart = this.ProcessFieldStart(currentField.InstructionFragment);

                        if (this.Reader.FieldsStack.AreAllFieldsInResult)
                        {
                            paragraph.Inlines.Add(currentField.FieldStart);
                        }

                        // After the pop, Peek is the direct parent, the same fragment that
                        // receives the end marker below.
                        if (this.Reader.FieldsStack.Count > 0)
                        {
                            FieldStartInfo parentFieldData = this.Reader.FieldsStack.Peek();
                            parentFieldData.CurrentFragment.Add(currentField.FieldStart);
                        }
                    }

                    if (currentField.FieldStart != null)
                    {
                        // The end marker goes to the paragraph when AreAllFieldsInResult holds.
                        // When an enclosing field remains after the pop, it also goes to that
                        // field's current fragment, mirroring where the start was placed.
                        AnnotationRangeEnd fieldEnd = this.ProcessFieldEnd(currentField.FieldStart);

                        if (this.Reader.FieldsStack.AreAllFieldsInResult)
                        {
                            paragraph.Inlines.Add(fieldEnd);
                        }

                        if (this.Reader.FieldsStack.Count > 0)
                        {
                            FieldStartInfo parentField = this.Reader.FieldsStack.Peek();
                            parentField.CurrentFragment.Add(fieldEnd);
                        }

                        FieldRangeStart frs = currentField.FieldStart as FieldRangeStart;
                        if (frs != null)
                        {
                            // The result and display-name fragments each receive their own
                            // CreateDeepCopy result of the ResultFragment gathered for this entry.
                            frs.Field.ResultFragment = currentField.ResultFragment.CreateDeepCopy();
                            frs.Field.DisplayNameFragment = currentField.ResultFragment.CreateDeepCopy();
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Builds the end marker that matches the start's type and pairs the two. Only hyperlink
        /// and field starts are accepted; any other start type throws NotSupportedException.
        /// </summary>
        AnnotationRangeEnd ProcessFieldEnd(AnnotationRangeStart fieldStart)
        {
            if (fieldStart is HyperlinkRangeStart)
            {
                HyperlinkRangeEnd hre = new HyperlinkRangeEnd();
                hre.PairWithStart(fieldStart);
                return hre;
            }
            else if (fieldStart is FieldRangeStart)
            {
                FieldRangeEnd fld = new FieldRangeEnd();
                fld.PairWithStart(fieldStart);
                return fld;
            }
            else
            {
                throw new NotSupportedException("Unsupported field start: " + fieldStart.GetType().Name);
            }
        }

        /// <summary>
        /// Always returns a FieldRangeStart. The factory parses the instruction; if it throws or
        /// returns null, the instruction is wrapped in a NotSupportedField, so unknown or malformed
        /// codes still import in result display mode. If the factory succeeds but copying the code
        /// fragment throws, the parsed field is kept without a CodeFragment.
        /// </summary>
        AnnotationRangeStart ProcessFieldStart(DocumentFragment instructionFragment)
        {
            FieldRangeStart start = new FieldRangeStart();

            CodeBasedField field = null;
            try
            {
                field = CodeBasedFieldFactory.CreateFromFieldFragment(instructionFragment);
                field.CodeFragment = instructionFragment.CreateDeepCopy();
            }
            catch (Exception)
            {
            }

            if (field == null)
            {
                field = new NotSupportedField(instructionFragment);
            }

            field.DisplayMode = FieldDisplayMode.Result;

            start.Field = field;

            if (field is HyperlinkField)
            {
                // Only hyperlink fields are registered with the reader for a later update step.
                this.Reader.RegisterFieldToUpdate(start);
            }

            return start;
        }

        /// <summary>
        /// Reads the w:permStart attributes. w:edGrp takes precedence over w:ed. The group value
        /// everyone maps to PermissionType.Everyone with no name, and any other group value becomes
        /// a named group. With neither attribute, the info keeps its default type and name.
        /// </summary>
        public static PermissionRangeStartInfo ReadPermissionRangeStart(DocxImporter reader)
        {
            var info = new PermissionRangeStartInfo();
            info.AnnotationID = reader.GetStringAttribute("w:id");

            var permissionInfo = new PermissionRangeInfo();
            if (reader.HasAttribute("w:edGrp"))
            {
                var groupName = reader.GetStringAttribute("w:edGrp");
                if (groupName == "everyone")
                {
                    permissionInfo.Type = PermissionType.Everyone;
                }
                else
                {
                    permissionInfo.Type = PermissionType.Group;
                    permissionInfo.Name = groupName;
                }
            }
            else if (reader.HasAttribute("w:ed"))
            {
                permissionInfo.Type = PermissionType.Individual;
                permissionInfo.Name = reader.GetStringAttribute("w:ed");
            }

            info.PermissionInfo = permissionInfo;
            return info;

        }

        public static AnnotationRangeEndInfo ReadPermissionRangeEnd(DocxImporter reader)
        {
            var info = new AnnotationRangeEndInfo();
            info.AnnotationID = reader.GetStringAttribute("w:id");
            return info;
        }

        /// <summary>
        /// Registers the start under its w:id in the reader-wide map, replacing any earlier start
        /// with the same id, and appends it to the paragraph.
        /// </summary>
        private void HandlePermissionRangeStart(Paragraph paragraph, PermissionRangeStartInfo startInfo)
        {
            var start = new PermissionRangeStart();
            start.Info = startInfo.PermissionInfo;
            this.Reader.AnnotationStartsById[startInfo.AnnotationID] = start;
            paragraph.Inlines.Add(start);
        }

        /// <summary>
        /// An end whose id has no registered start is dropped. A matched id is removed from the
        /// map, so a second end with the same id is dropped as well.
        /// </summary>
        private void HandlePermissionRangeEnd(Paragraph paragraph, AnnotationRangeEndInfo endInfo)
        {
            if (this.Reader.AnnotationStartsById.ContainsKey(endInfo.AnnotationID))
            {
                var end = new PermissionRangeEnd();

                var start = this.Reader.AnnotationStartsById[endInfo.AnnotationID];
                this.Reader.AnnotationStartsById.Remove(endInfo.AnnotationID);

                end.PairWithStart(start);
                paragraph.Inlines.Add(end);
            }
        }

        /// <summary>
        /// Reading is kept apart from HandleBookmarkRangeStart, so the handler can take info either
        /// from the current element or from the reader's hanging list.
        /// </summary>
        public static BookmarkRangeStartInfo ReadBookmarkRangeStart(DocxImporter reader)
        {
            var info = new BookmarkRangeStartInfo();
            info.BookmarkName = reader.GetStringAttribute("w:name");
            info.AnnotationID = reader.GetStringAttribute("w:id");
            return info;
        }

        private void HandleBookmarkRangeStart(Paragraph paragraph, BookmarkRangeStartInfo startInfo)
        {
            if (!ParagraphImporter.BookmarkNamesToSkip.Contains(startInfo.BookmarkName))
            {
                var start = new BookmarkRangeStart();
                start.Name = startInfo.BookmarkName;
                // Bookmarks, permission ranges and comments all share one AnnotationStartsById
                // map, keyed by the w:id text.
                this.Reader.AnnotationStartsById[startInfo.AnnotationID] = start;
                paragraph.Inlines.Add(start);
            }
        }

        public static AnnotationRangeEndInfo ReadBookmarkRangeEnd(DocxImporter reader)
        {
            var info = new AnnotationRangeEndInfo();
            info.AnnotationID = reader.GetStringAttribute("w:id");
            return info;
        }

        /// <summary>
        /// Same pairing rule as for permission ends: an unknown id is ignored, and a matched id is
        /// removed before the end is paired and appended.
        /// </summary>
        private void HandleBookmarkRangeEnd(Paragraph paragraph, AnnotationRangeEndInfo endInfo)
        {
            if (this.Reader.AnnotationStartsById.ContainsKey(endInfo.AnnotationID))
            {
                var end = new BookmarkRangeEnd();

                var start = this.Reader.AnnotationStartsById[endInfo.AnnotationID];
                this.Reader.AnnotationStartsById.Remove(endInfo.AnnotationID);

                end.PairWithStart(start);
                paragraph.Inlines.Add(end);
            }
        }

        /// <summary>
        /// The comment start is registered by id and added at once. The Comment object is set later
        /// on the paired end, not on the start.
        /// </summary>
        void ReadCommentRangeStart(Paragraph paragraph)
        {
            var id = this.Reader.GetStringAttribute("w:id");
            var start = new CommentRangeStart();
            this.Reader.AnnotationStartsById[id] = start;
            paragraph.Inlines.Add(start);
        }

        /// <summary>
        /// The end is created before the lookup but added only when its start is known.
        /// lastCommentRangeEnd changes only in that case, so after an unmatched end it keeps its
        /// previous value.
        /// </summary>
        void ReadCommentRangeEnd(Paragraph paragraph)
        {
            var id = this.Reader.GetStringAttribute("w:id");
            var end = new CommentRangeEnd();

            if (this.Reader.AnnotationStartsById.ContainsKey(id))
            {
                var start = this.Reader.AnnotationStartsById[id];
                this.Reader.AnnotationStartsById.Remove(id);

                end.PairWithStart(start);
                paragraph.Inlines.Add(end);
                lastCommentRangeEnd = end;
            }
        }

        /// <summary>
        /// Copies the collected style onto the paragraph: the style id, the paragraph properties,
        /// and the span properties of the paragraph mark. When the style carries property revision
        /// info, the original style is rebuilt into OriginalProperties. Element-level revision info
        /// comes from the style or, failing that, from the open move range.
        /// </summary>
        void ApplyStyle(Paragraph paragraph, Style style)
        {
            paragraph.StyleName = this.GetStyleId(style);
            Telerik.WinForms.Documents.Model.Styles.ParagraphProperties paragraphProperties = paragraph.ParagraphProperties;

            style.ApplyParagraphProperties(paragraphProperties);
            style.ApplySpanProperties(paragraphProperties.ParagraphSymbolProperties);
            if (style.RevisionInfo != null)
            {
                paragraph.RevisionInfo = style.RevisionInfo;
                paragraph.OriginalProperties = new Model.Styles.ParagraphProperties();
                Telerik.WinForms.Documents.Model.Styles.ParagraphProperties originalProperties = 
                               (Model.Styles.ParagraphProperties)paragraph.OriginalProperties;
                originalProperties.StyleName = style.OriginalStyle.StyleID;
                style.OriginalStyle.ApplyParagraphProperties(originalProperties);
                style.OriginalStyle.ApplySpanProperties(originalProperties.ParagraphSymbolProperties);

                // When the recorded original differs from the current paragraph in neither local
                // values nor style name, the revision marks no visible change and is cleared.
                if (paragraph.Properties.HasSameLocalValues(paragraph.OriginalProperties)
                    && paragraph.StyleName == paragraph.OriginalProperties.StyleName)
                {
                    paragraph.ClearRevisionInfo();
                }
            }

            if (style.ElementRevisionInfo != null)
            {
                this.Reader.RevisionContext.RegisterRevisionedParagraph(paragraph, style.ElementRevisionInfo);
            }
            else if(this.Reader.RevisionContext.CurrentMoveRange != null)
            {
                this.Reader.RevisionContext.RegisterRevisionedParagraph(paragraph, this.Reader.RevisionContext.CurrentMoveRange.ElementRevisionInfo); 
            }

            this.ApplyTabStopLeaderPropertyOnTOC(paragraph, style);
        }

        /// <summary>
        /// Finds the last table-of-contents field start among the paragraph's children. When the
        /// style defines tab stops, that field gets the leader of the last tab stop. Paragraphs
        /// without such a field, or without tab stops in the style, are left unchanged.
        /// </summary>
        private void ApplyTabStopLeaderPropertyOnTOC(Paragraph paragraph, Style style)
        {
            var fieldStarts = paragraph.EnumerateChildrenOfType<FieldRangeStart>();
            var tocFieldStart = fieldStarts.Where(frs => frs.Field is TableOfContentsField).LastOrDefault();

            TabStopCollection tabStops;
            if (tocFieldStart != null && style.TryGetPropertyValue(StylePropertyKeys.ParagraphTabStops, out tabStops))
            {
                ((TableOfContentsField)tocFieldStart.Field).TabStopLeader = tabStops.Last().TabStopLeader;
            }
        }

        /// <summary>
        /// Reads one w:r into a RunContent. Most children feed a single current inline: w:rPr
        /// creates a formatted span, while text, tabs and no-break hyphens append to it, and
        /// pictures, drawings, symbols and field characters replace it. Breaks go straight into the
        /// result. After the end tag, a note reference or note mark wraps the current span between
        /// range markers; otherwise the current inline is added unless it is an empty span.
        /// </summary>
        RunContent BuildInline(Style style)
        {
            this.Reader.EnsureStartElementWithName("w:r");

            NoteInfo noteInfo = null;
            NoteRefInfo noteRefInfo = null;

            RunContent result = new RunContent();
            SpanImporter spanImporter = new SpanImporter(this.Reader);
            Inline inline = null;
            bool isReadingLastSpan = false;


            // The flag is also set after w:instrText. It is reset at the top of each pass, so only
            // the single following pass skips Read.
            while (isReadingLastSpan || this.Reader.Read())
            {
                isReadingLastSpan = false;// When a w:t tag is encountered the if we should NOT read another element (to not lose the last element).

                if (this.Reader.IsEndElementWithName("w:r"))
                {
                    break;
                }
                else if (this.Reader.IsElementWithName("w:rPr"))
                {
                    inline = spanImporter.Import(style);
                }
                else if (this.Reader.IsElementWithName("w:br"))
                {
                    BreakType breakType = BreakType.LineBreak;
                    // Only the value page produces a page break. Any other w:type value, or a
                    // missing attribute, falls back to a line break.
                    if (this.Reader.HasAttribute("w:type") && this.Reader.GetStringAttribute("w:type") == "page")
                    {
                        breakType = BreakType.PageBreak;
                    }

                    Break br = new Break(breakType);
                    result.Inlines.Add(br);
                }
                else if ((this.Reader.IsElementWithName("w:t") || this.Reader.IsElementWithName("w:delText")))
                {
                    // The span created from w:rPr is reused when present; otherwise a span is
                    // imported for this style. If the current inline is not a span, such as an
                    // image, the text element is not read.
                    inline = inline ?? spanImporter.Import(style);
                    var span = inline as Span;

                    if (span != null)
                    {
                        this.ReadSpanText(span);
                        isReadingLastSpan = true;
                    }
                }
                else if (this.Reader.IsStartElementWithName("w:tab"))
                {
                    inline = inline ?? spanImporter.Import(style);
                    Span span = (Span)inline;
                    // A tab element appends the layout tab symbol to the current span's text, so
                    // tabs and text in one run share one span.
                    span.Text += FormattingSymbolLayoutBox.TAB;
                }
                else if (this.Reader.IsElementWithName("w:sym"))
                {
                    inline = this.ReadSymbol(result, style, spanImporter, inline);
                }
                else if (this.Reader.IsElementWithName("w:pict"))
                {
                    inline = this.ReadImageInlineFromShape();
                }
                else if (this.Reader.IsElementWithName("w:drawing"))
                {
                    inline = this.ReadImageFromDrawing();
                }
                else if (this.Reader.IsElementWithName("w:fldChar"))
                {
                    inline = this.BuildFieldCharacterInline();
                }
                else if (this.Reader.IsElementWithName("w:instrText"))
                {
                    // An existing span is reused only while its text is empty; otherwise a fresh
                    // span is imported. The element content then replaces the span text rather
                    // than appending to it, and the whole run is flagged as instruction text for
                    // BuildRun.
                    var instrTextSpan = inline as Span;
                    if (instrTextSpan == null || !string.IsNullOrEmpty(instrTextSpan.Text))
                    {
                        inline = instrTextSpan = spanImporter.Import(style);
                    }

                    instrTextSpan.Text = this.Reader.GetStringContent();
                    result.IsInstructionText = true;
                    isReadingLastSpan = true;
                }
                else if (this.Reader.IsElementWithName("w:commentReference"))
                {
                    // Attaches the comment named by this reference's id to the last comment end.
                    // The pointer is cleared even when no comment with that id exists, so one
                    // reference consumes one end.
                    if (this.lastCommentRangeEnd != null)
                    {
                        var id = this.Reader.GetStringAttribute("w:id");
                        var comment = this.Reader.GetCommentByID(id);

                        if (comment != null)
                        {
                            this.lastCommentRangeEnd.Comment = this.Reader.GetCommentByID(id);
                        }

                        this.lastCommentRangeEnd = null;
                    }
                }
                else if (this.Reader.IsElementWithName("w:noBreakHyphen"))
                {
                    inline = inline ?? spanImporter.Import(style);

                    var span = (Span)inline;
                    // The no-break hyphen is stored as the fixed character shown, appended to the
                    // current span's text.
                    span.Text += "–";
                }
                else if (this.Reader.IsElementWithName("w:footnoteReference"))
                {
                    // Footnote and endnote references share one path. ReadNoteReference decides
                    // the type from the current element name.
                    noteInfo = this.ReadNoteReference();
                }
                else if (this.Reader.IsElementWithName("w:endnoteReference"))
                {
                    noteInfo = this.ReadNoteReference();
                }
                else if (this.Reader.IsElementWithName("w:footnoteRef"))
                {
                    // No id is read for these marks; only the note type is kept.
                    noteRefInfo = new NoteRefInfo(NoteType.Footnote);
                }
                else if (this.Reader.IsElementWithName("w:endnoteRef"))
                {
                    noteRefInfo = new NoteRefInfo(NoteType.Endnote);
                }
            }

            // A note reference takes precedence over a note mark. If the run's current inline is a
            // span, or there is none, it becomes the visible mark between range markers. Any other
            // inline is added on its own and the note info is discarded.
            if (noteInfo != null)
            {
                if (inline == null || inline is Span)
                {
                    this.BuildNote(result, inline as Span, noteInfo);
                }
                else
                {
                    result.Inlines.Add(inline);
                }
            }
            else if (noteRefInfo != null)
            {
                if (inline == null || inline is Span)
                {
                    this.BuildNoteReference(result, inline as Span, noteRefInfo);
                }
                else
                {
                    result.Inlines.Add(inline);
                }
            }
            else
            {
                // Without note info, an empty span is dropped, for example one created by w:rPr in
                // a run that had no text.
                result.AddIfNotEmpty(inline);
            }

            return result;
        }

        /// <summary>
        /// Missing or empty span text falls back to MarkRangeStartBase.DEFAULT_TEXT. The order of
        /// steps matters: the span is appended, then the start is inserted at index 0 and the end
        /// appended. Example: a result holding [Break] becomes [Break, span], then [start, Break,
        /// span], then [start, Break, span, end].
        /// </summary>
        private void BuildNoteReference(RunContent result, Span span, NoteRefInfo noteRefInfo)
        {
            var rangeStart = new NoteReferenceMarkStart();
            var rangeEnd = new NoteReferenceMarkEnd();
            rangeEnd.PairWithStart(rangeStart);
            if (span == null)
            {
                span = new Span(MarkRangeStartBase.DEFAULT_TEXT);
            }

            if (string.IsNullOrEmpty(span.Text))
            {
                span.Text = MarkRangeStartBase.DEFAULT_TEXT;
            }

            result.Inlines.Add(span);
            result.Inlines.Insert(0, rangeStart);
            result.Inlines.Add(rangeEnd);
        }

        /// <summary>
        /// Links the new end to the footnote or endnote body looked up by id, and pairs it with a
        /// new start. The mark span is then wrapped between them in the same order as in
        /// BuildNoteReference. Without a span, the mark text comes from a span created by the
        /// start.
        /// </summary>
        void BuildNote(RunContent result, Span span, NoteInfo noteInfo)
        {

            NoteRangeStartBase rangeStart = null;
            NoteRangeEndBase rangeEnd = null;

            if (noteInfo.NoteType == NoteType.Footnote)
            {
                rangeStart = new FootnoteRangeStart();
                rangeEnd = new FootnoteRangeEnd();
                rangeEnd.Note = this.Reader.GetFootnoteById(noteInfo.NoteId);
                rangeEnd.PairWithStart(rangeStart);
            }
            else if (noteInfo.NoteType == NoteType.Endnote)
            {
                rangeStart = new EndnoteRangeStart();
                rangeEnd = new EndnoteRangeEnd();
                rangeEnd.Note = this.Reader.GetEndnoteById(noteInfo.NoteId);
                rangeEnd.PairWithStart(rangeStart);
            }
            else
            {
                throw new InvalidOperationException("Unknown note type");
            }

            if (noteInfo.CustomMarkFollows && span != null)
            {
                // CustomMark is copied from the span before any default text is filled in, so an
                // empty span gives an empty custom mark.
                rangeEnd.Note.CustomMark = span.Text;
            }

            if (span == null)
            {
                span = rangeStart.CreateSpan();
            }

            if (string.IsNullOrEmpty(span.Text))
            {
                span.Text = rangeStart.CreateSpan().Text;
            }

            result.Inlines.Add(span);
            result.Inlines.Insert(0, rangeStart);
            result.Inlines.Add(rangeEnd);
        }

        /// <summary>
        /// Must be called while the reader is on a footnote or endnote reference; any other element
        /// throws. customMarkFollows defaults to false when the attribute is absent.
        /// </summary>
        NoteInfo ReadNoteReference()
        {
            NoteInfo noteInfo = new NoteInfo();

            if (this.Reader.IsElementWithName("w:footnoteReference"))
            {
                noteInfo.NoteType = NoteType.Footnote;
            }
            else if (this.Reader.IsElementWithName("w:endnoteReference"))
            {
                noteInfo.NoteType = NoteType.Endnote;
            }
            else
            {
                throw new InvalidOperationException("Note reference expected");
            }

            noteInfo.NoteId = this.Reader.GetStringAttribute("w:id");
            noteInfo.CustomMarkFollows = this.Reader.GetBoolAttribute("w:customMarkFollows", false);

            return noteInfo;
        }

        /// <summary>
        /// Only the fldCharType value is kept. ProcessFieldCharacterInline compares it with begin,
        /// separate and end.
        /// </summary>
        FieldCharacterInline BuildFieldCharacterInline()
        {
            FieldCharacterInline fieldChar = new FieldCharacterInline();
            fieldChar.Type = this.Reader.GetStringAttribute("w:fldCharType");

            return fieldChar;
        }

        /// <summary>
        /// A self-closing hyperlink adds nothing. Otherwise a paired start and end are created, and
        /// the start is added before the hyperlink's runs and the end after them.
        /// </summary>
        void BuildHyperlink(Style style, Paragraph paragraph)
        {
            this.Reader.EnsureStartElementWithName("w:hyperlink");
            if (this.Reader.IsEmptyElement())
            {
                return;
            }

            HyperlinkRangeEnd hyperlinkEnd = new HyperlinkRangeEnd();
            HyperlinkRangeStart hyperlinkStart = (HyperlinkRangeStart)hyperlinkEnd.CreatePairedStart();
            hyperlinkStart.HyperlinkInfo = new HyperlinkInfo();
            // New hyperlinks target Blank. A relationship id resolves to a target through the
            // reader. An anchor is stored with IsAnchor set. With neither attribute, NavigateUri
            // stays unset.
            hyperlinkStart.HyperlinkInfo.Target = HyperlinkTargets.Blank;

            if (this.Reader.HasAttribute("r:id"))
            {
                string id = this.Reader.GetStringAttribute("r:id");
                hyperlinkStart.HyperlinkInfo.NavigateUri = this.Reader.GetHyperlinkTargetFromRelationID(id);
            }
            else if (this.Reader.HasAttribute("w:anchor"))
            {
                hyperlinkStart.HyperlinkInfo.IsAnchor = true;
                hyperlinkStart.HyperlinkInfo.NavigateUri = this.Reader.GetStringAttribute("w:anchor");
            }

            paragraph.Inlines.Add(hyperlinkStart);

            // Only w:r children become content. They use the same BuildRun path as direct runs, so
            // fields inside a hyperlink still use the field stack; other children are skipped.
            while (this.Reader.Read())
            {
                if (this.Reader.IsEndElementWithName("w:hyperlink"))
                {
                    break;
                }
                else if (this.Reader.IsElementWithName("w:r"))
                {
                    this.BuildRun(style, paragraph);
                }
            }

            // The end marker is added even when the hyperlink held no runs, so a non-empty
            // hyperlink always yields a matched pair.
            paragraph.Inlines.Add(hyperlinkEnd);
        }

        /// <summary>
        /// Appends the element's text to the span, so several w:t elements in one run join into one
        /// span. Characters equal to the layout tab symbol are kept. Every other whitespace
        /// character, such as a line feed or a non-breaking space, becomes a plain space. Example:
        /// a line feed between a and b is appended as "a b".
        /// </summary>
        void ReadSpanText(Span span)
        {
            //Run case covered by outer if
            if (!this.Reader.IsStartElementWithName("w:delText"))
            {
                this.Reader.EnsureStartElementWithName("w:t");
            }

            string text = this.Reader.GetStringContent();

            System.Text.StringBuilder builder = new System.Text.StringBuilder(text.Length);
            foreach (char character in text)
            {
                if (character.ToString() == FormattingSymbolLayoutBox.TAB)
                {
                    builder.Append(FormattingSymbolLayoutBox.TAB);
                }
                else if (Char.IsWhiteSpace(character))
                {
                    builder.Append(' ');
                }
                else
                {
                    builder.Append(character);
                }
            }

            span.Text += builder.ToString();
        }

        /// <summary>
        /// Turns a w:sym into its own span. Without both a font and a w:char value, the element is
        /// ignored and the current inline is returned unchanged. Otherwise the pending inline is
        /// flushed to the result and a symbol span is built from its formatting. The font is
        /// applied only if FontManager has it registered.
        /// </summary>
        Inline ReadSymbol(RunContent result, Style style, SpanImporter spanImporter, Inline inline)
        {
            FontFamily font = this.Reader.GetFontFamilyAttribute("w:font");
            string ch = this.Reader.GetStringAttribute("w:char");
            
            if (font != null && !string.IsNullOrEmpty(ch))
            {
                result.AddIfNotEmpty(inline);
                Span span = null;

                if (inline is Span)
                {
                    span = new Span((Span)inline);
                }
                else
                {
                    span = spanImporter.Import(style);
                }

                // The returned inline is a new span built from span before its text is set. Text
                // that follows in the same run therefore goes into that new span, not into the
                // symbol's span.
                inline = new Span(span);
                // The w:char value is converted through ConvertHexToInt and cast to a single
                // UTF-16 character.
                span.Text = ((char)OpenXmlHelper.ConvertHexToInt(ch)).ToString();

                if (Telerik.WinForms.Documents.Layout.FontManager.HasRegisteredFontFamily(font))
                {
                    span.FontFamily = font;
                }

                result.AddIfNotEmpty(span);
            }

            return inline;
        }

        void SetImageInlineProperties(string imageRelationID, IImageDocumentElement imageInline)
        {
            this.Reader.InitIImageDocumentElementFromRelationID(imageInline, imageRelationID);
        }

        /// <summary>
        /// Reads a VML w:pict. The skip flag is shared across all v:shape children, so the last
        /// shape processed decides the outcome. The image is returned only when that flag ends up
        /// false. Empty pictures, watermark shapes and shapes without image data give null.
        /// </summary>
        Inline ReadImageInlineFromShape()
        {
            this.Reader.EnsureStartElementWithName("w:pict");

            if (this.Reader.IsEmptyElement())
            {
                return null;
            }

            bool skip = true;
            ImageInline imageInline = new ImageInline();
            while (this.Reader.Read())
            {
                if (this.Reader.IsEndElementWithName("w:pict"))
                {
                    break;
                }
                else if (this.Reader.IsStartElementWithName("v:shape"))
                {
                    this.ReadImageInlineShape(imageInline, ref skip);
                }
            }

            return skip ? null : (Inline)imageInline;
        }

        /// <summary>
        /// Takes size and rotation from the style attribute, then sets skip to false when a
        /// v:imagedata child is read. Shapes whose id starts with one of two watermark prefixes go
        /// to the watermark readers instead and force skip to true, but only when WatermarkSettings
        /// is set.
        /// </summary>
        void ReadImageInlineShape(ImageInline imageInline, ref bool skip)
        {
            if (this.Reader.IsEmptyElement())
            {
                return;
            }

            this.Reader.EnsureStartElementWithName("v:shape");
            string id = this.Reader.GetStringAttribute("id");

            if (id != null && this.WatermarkSettings != null)
            {
                if (id.StartsWith("WordPictureWatermark"))
                {
                    skip = true;
                    this.ReadPictureWatermark();
                    return;
                }
                else if (id.StartsWith("PowerPlusWaterMarkObject"))
                {
                    skip = true;
                    this.ReadTextWatermark();
                    return;
                }
            }

            if (this.Reader.HasAttribute("style"))
            {
                string style = this.Reader.GetStringAttribute("style");
                
                // Width and height are parsed from the style attribute. The rotation is set only
                // when the style yields one.
                SizeF size = OpenXmlHelper.GetSizeFFromString(style);
                imageInline.Width = size.Width;
                imageInline.Height = size.Height;

                double? angle = OpenXmlHelper.GetRotationFromString(style);
                if (angle.HasValue)
                {
                    imageInline.RotateAngle = angle.Value;
                }
            }

            if (this.Reader.IsEmptyElement())
            {
                skip = true;
                return;
            }

            while (this.Reader.Read())
            {
                if (this.Reader.IsEndElementWithName("v:shape"))
                {
                    return;
                }
                else if (this.Reader.IsElementWithName("v:imagedata"))
                {
                    skip = false;
                    this.ReadImageInlineFile(imageInline);
                }
            }
        }

        /// <summary>
        /// Replaces any previous watermark settings with an image watermark, sized and rotated from
        /// the shape style. Its image comes from a v:imagedata child, and reading continues until
        /// the shape's end tag.
        /// </summary>
        void ReadPictureWatermark()
        {
            WatermarkSettings.Type = WatermarkType.ImageWatermark;
            WatermarkSettings.ImageSettings = new WatermarkImageSettings();
            var imageInline = WatermarkSettings.ImageSettings;

            this.Reader.EnsureStartElementWithName("v:shape");
            string style = this.Reader.GetStringAttribute("style");

            SizeF size = OpenXmlHelper.GetSizeFFromString(style);
            imageInline.Width = size.Width;
            imageInline.Height = size.Height;

            if (style != null)
            {
                double? angle = OpenXmlHelper.GetRotationFromString(style);
                if (angle.HasValue)
                {
                    imageInline.RotateAngle = angle.Value;
                }
            }

            while (this.Reader.Read())
            {
                if (this.Reader.IsEndElementWithName("v:shape"))
                {
                    return;
                }
                else if (this.Reader.IsElementWithName("v:imagedata"))
                {
                    this.ReadImageInlineFile(imageInline);
                }
            }
        }

        /// <summary>
        /// Replaces any previous watermark settings with a text watermark. Rotation and fill color
        /// come from the shape attributes, text and font from v:textpath, and opacity from v:fill.
        /// </summary>
        void ReadTextWatermark()
        {
            WatermarkSettings.Type = WatermarkType.TextWatermark;
            WatermarkSettings.TextSettings = new WatermarkTextSettings();
            var textSettings = WatermarkSettings.TextSettings;

            this.Reader.EnsureStartElementWithName("v:shape");
            string style = this.Reader.GetStringAttribute("style");
            if (style != null)
            {
                double? angle = OpenXmlHelper.GetRotationFromString(style);
                if (angle.HasValue)
                {
                    textSettings.RotateAngle = angle.Value;
                }
            }

            string fillColor = this.Reader.GetStringAttribute("fillcolor");
            // Only values starting with a hash and at least seven characters long are read, and
            // only the six characters after the hash are used. Example: #C0C0C0 passes C0C0C0 to
            // ConvertStringToColor. Other forms leave the foreground color unset.
            if (fillColor != null && fillColor.Length >= 7 && fillColor[0] == '#')
            {
                string hex = fillColor.Substring(1, 6);
                Color? color = OpenXmlHelper.ConvertStringToColor(hex);
                if (color.HasValue)
                {
                    textSettings.ForegroundColor = color.Value;
                }
            }

            while (this.Reader.Read())
            {
                if (this.Reader.IsEndElementWithName("v:shape"))
                {
                    return;
                }
                else if (this.Reader.IsElementWithName("v:textpath"))
                {
                    textSettings.Text = this.Reader.GetStringAttribute("string");

                    string textpathStyle = this.Reader.GetStringAttribute("style");


                    float? fontSize = OpenXmlHelper.GetLengthCssProperty(textpathStyle, "font-size");
                    // The font size is converted from points to DIP. A parsed value of exactly 1
                    // leaves the size unset.
                    if (fontSize.HasValue && fontSize.Value != 1)
                    {
                        textSettings.FontSize = Unit.PointToDip(fontSize.Value);
                    }

                    string fontFamilyName = OpenXmlHelper.GetCssPropertyValue(textpathStyle, "font-family");

                    if (fontFamilyName != null)
                    {
                        // Quotes around the family name are trimmed, so 'My Font' becomes My Font.
                        fontFamilyName = fontFamilyName.Trim('\'', '"');
                        textSettings.FontFamily = new FontFamily(fontFamilyName);
                    }
                }
                else if (this.Reader.IsElementWithName("v:fill"))
                {
                    string opacity = this.Reader.GetStringAttribute("opacity");
                    // A trailing f is stripped before parsing. Example: 32768f becomes 32768,
                    // which is above 1 and gives 32768 / 65536 = 0.5. A plain 0.5 is used as it
                    // is.
                    if (opacity != null && opacity.EndsWith("f"))
                    {
                        opacity = opacity.Substring(0, opacity.Length - 1);
                    }

                    double percent;
                    // Parsing uses the invariant culture, so the decimal point is read the same
                    // way under any system locale. A missing or unparseable value leaves the
                    // opacity unchanged.
                    if (double.TryParse(opacity, NumberStyles.Float, CultureInfo.InvariantCulture, out percent))
                    {
                        // if 1 is a fraction; if more - point.
                        if (percent <= 1)
                            textSettings.Opacity = percent;
                        else
                            textSettings.Opacity = percent / 65536;
                    }
                }
            }
        }

        /// <summary>
        /// Only the r:id attribute is used. An image data element without it leaves the image
        /// untouched.
        /// </summary>
        void ReadImageInlineFile(IImageDocumentElement imageInline)
        {
            this.Reader.EnsureStartElementWithName("v:imagedata");
            string id = this.Reader.GetStringAttribute("r:id");

            if (id != null)
            {
                this.SetImageInlineProperties(id, imageInline);
            }
        }

        /// <summary>
        /// A w:drawing becomes a FloatingImageBlock for wp:anchor or an ImageInline for wp:inline.
        /// If both appear, the later one wins; if neither appears, null is returned.
        /// </summary>
        Inline ReadImageFromDrawing()
        {
            this.Reader.EnsureStartElementWithName("w:drawing");

            Inline result = null;
            while (this.Reader.Read())
            {
                if (this.Reader.IsEndElementWithName("w:drawing"))
                {
                    break;
                }
                else if (this.Reader.IsElementWithName("wp:anchor"))
                {
                    result = this.ReadFloatingImageBlockFromDrawing();
                }
                else if (this.Reader.IsElementWithName("wp:inline"))
                {
                    result = this.ReadImageInlineFromDrawing();
                }
            }

            return result;
        }

        /// <summary>
        /// Reads the extent, the embedded image relationship and the rotation. The image is
        /// returned even when no a:blip with r:embed was found.
        /// </summary>
        ImageInline ReadImageInlineFromDrawing()
        {
            this.Reader.EnsureStartElementWithName("wp:inline");

            ImageInline imageInline = new ImageInline();
            while (this.Reader.Read())
            {
                if (this.Reader.IsEndElementWithName("wp:inline"))
                {
                    break;
                }
                else if (this.Reader.IsElementWithName("wp:extent"))
                {
                    this.ReadImageExtent(imageInline);
                }
                else if (this.Reader.IsStartElementWithName("a:blip"))
                {
                    string id = this.Reader.GetStringAttribute("r:embed");
                    if (id != null)
                    {
                        this.SetImageInlineProperties(id, imageInline);
                    }
                }
                else if (this.Reader.IsStartElementWithName("pic:spPr"))
                {
                    this.ReadShapeProperties(imageInline);
                }
            }

            return imageInline;
        }

        /// <summary>
        /// Anchor attributes are read before the loop. allowOverlap defaults to true, and the four
        /// distances default to 0 and are converted from EMU to DIP. behindDoc is kept to choose
        /// between behind-text and in-front-of-text when wp:wrapNone appears.
        /// </summary>
        FloatingImageBlock ReadFloatingImageBlockFromDrawing()
        {
            this.Reader.EnsureStartElementWithName("wp:anchor");

            FloatingImageBlock floatingImageBlock = new FloatingImageBlock();
            floatingImageBlock.AllowOverlap = this.Reader.GetBoolAttribute("allowOverlap", true);
            floatingImageBlock.Margin = new Thickness(Unit.EmuToDip(this.Reader.GetDoubleAttribute("distL", 0)),
                Unit.EmuToDip(this.Reader.GetDoubleAttribute("distT", 0)), Unit.EmuToDip(this.Reader.GetDoubleAttribute("distR", 0)), Unit.EmuToDip(this.Reader.GetDoubleAttribute("distB", 0)));
            bool behindDoc = this.Reader.GetBoolAttribute("behindDoc", false);

            while (this.Reader.Read())
            {
                if (this.Reader.IsEndElementWithName("wp:anchor"))
                {
                    break;
                }
                else if (this.Reader.IsElementWithName("wp:positionH"))
                {
                    floatingImageBlock.HorizontalPosition = this.ReadFloatingBlockPositionH();
                }
                else if (this.Reader.IsElementWithName("wp:positionV"))
                {
                    floatingImageBlock.VerticalPosition = this.ReadFloatingBlockPositionV();
                }
                else if (this.Reader.IsElementWithName("wp:wrapSquare"))
                {
                    floatingImageBlock.WrappingStyle = WrappingStyle.Square;
                    // wrapSquare also reads wrapText into TextWrap. The other wrapping elements
                    // leave TextWrap as it was.
                    floatingImageBlock.TextWrap = OpenXmlHelper.ConvertStringToTextWrap(this.Reader.GetStringAttribute("wrapText"));
                }
                else if (this.Reader.IsElementWithName("wp:wrapNone"))
                {
                    if (behindDoc)
                    {
                        floatingImageBlock.WrappingStyle = WrappingStyle.BehindText;
                    }
                    else
                    {
                        floatingImageBlock.WrappingStyle = WrappingStyle.InFrontOfText;
                    }
                }
                else if (this.Reader.IsElementWithName("wp:wrapTopAndBottom"))
                {
                    floatingImageBlock.WrappingStyle = WrappingStyle.TopAndBottom;
                }
                else if (this.Reader.IsElementWithName("wp:extent"))
                {
                    this.ReadImageExtent(floatingImageBlock.ImageInline);
                }
                else if (this.Reader.IsStartElementWithName("a:blip"))
                {
                    string id = this.Reader.GetStringAttribute("r:embed");
                    if (id != null)
                    {
                        this.SetImageInlineProperties(id, floatingImageBlock.ImageInline);
                    }
                }
                else if (this.Reader.IsStartElementWithName("pic:spPr"))
                {
                    this.ReadShapeProperties(floatingImageBlock.ImageInline);
                }
            }

            return floatingImageBlock;
        }

        /// <summary>
        /// relativeFrom is converted before the empty check, so a self-closing element still has
        /// it. If both posOffset and align occur, the later one sets ValueType, and both Offset and
        /// Alignment keep the values they were given.
        /// </summary>
        FloatingBlockHorizontalPosition ReadFloatingBlockPositionH()
        {
            this.Reader.EnsureStartElementWithName("wp:positionH");
            FloatingBlockHorizontalPosition position = new FloatingBlockHorizontalPosition();
            position.RelativeFrom = OpenXmlHelper.ConvertStringToHorizontalRelativeFrom(this.Reader.GetStringAttribute("relativeFrom"));

            if (this.Reader.IsEmptyElement())
            {
                return position;
            }

            while (this.Reader.Read())
            {
                if (this.Reader.IsEndElementWithName("wp:positionH"))
                {
                    break;
                }
                else if (this.Reader.IsElementWithName("wp:posOffset"))
                {
                    // The offset text is read as an integer EMU count and converted to DIP.
                    position.Offset = Unit.EmuToDip(this.Reader.GetIntContent());
                    position.ValueType = Model.FloatingBlocks.PositionValueType.Offset;
                }
                else if (this.Reader.IsElementWithName("wp:align"))
                {
                    position.Alignment = OpenXmlHelper.ConvertStringToHorizontalAlignment(this.Reader.GetStringContent());
                    position.ValueType = Model.FloatingBlocks.PositionValueType.Alignment;
                }
            }

            return position;
        }

        /// <summary>
        /// Mirrors ReadFloatingBlockPositionH, using the vertical conversions for relativeFrom and
        /// alignment.
        /// </summary>
        FloatingBlockVerticalPosition ReadFloatingBlockPositionV()
        {
            this.Reader.EnsureStartElementWithName("wp:positionV");
            FloatingBlockVerticalPosition position = new FloatingBlockVerticalPosition();
            position.RelativeFrom = OpenXmlHelper.ConvertStringToVerticalRelativeFrom(this.Reader.GetStringAttribute("relativeFrom"));

            if (this.Reader.IsEmptyElement())
            {
                return position;
            }

            while (this.Reader.Read())
            {
                if (this.Reader.IsEndElementWithName("wp:positionV"))
                {
                    break;
                }
                else if (this.Reader.IsElementWithName("wp:posOffset"))
                {
                    position.Offset = Unit.EmuToDip(this.Reader.GetIntContent());
                    position.ValueType = Model.FloatingBlocks.PositionValueType.Offset;
                }
                else if (this.Reader.IsElementWithName("wp:align"))
                {
                    position.Alignment = OpenXmlHelper.ConvertStringToVerticalAlignment(this.Reader.GetStringContent()).Value;
                    position.ValueType = Model.FloatingBlocks.PositionValueType.Alignment;
                }
            }

            return position;
        }

        /// <summary>
        /// Only rotation is read: an a:xfrm with a rot attribute sets RotateAngle through
        /// GetDegreesAttribute. Other shape properties are skipped.
        /// </summary>
        void ReadShapeProperties(ImageInline inline)
        {
            this.Reader.EnsureStartElementWithName("pic:spPr");

            if (this.Reader.IsEmptyElement())
            {
                return;
            }

            while (this.Reader.Read())
            {
                if (this.Reader.IsEndElementWithName("pic:spPr"))
                {
                    return;
                }
                else if (this.Reader.IsStartElementWithName("a:xfrm") && this.Reader.HasAttribute("rot"))
                {
                    inline.RotateAngle = this.Reader.GetDegreesAttribute("rot");
                }
            }
        }

        void ReadImageExtent(ImageInline imageInline)
        {
            this.Reader.EnsureStartElementWithName("wp:extent");
            // The cx and cy attributes are read as integers and converted from EMU to DIP.
            imageInline.Width = Unit.EmuToDip(this.Reader.GetIntAttribute("cx"));
            imageInline.Height = Unit.EmuToDip(this.Reader.GetIntAttribute("cy"));
        }

        /// <summary>
        /// Opens a move-from range only when no move range is open, and marks its element revision
        /// as deleted. Starts that arrive while another move range is open are ignored.
        /// </summary>
        private void HandleMoveFromRangeStart()
        {
            if (this.Reader.RevisionContext.CurrentMoveRange == null)
            {
                MoveRangeInfo moveInfo = new MoveRangeInfo(MoveType.MoveFrom);
                moveInfo.AnnotationID = this.Reader.GetStringAttribute("w:id");
                moveInfo.ElementRevisionInfo = new Model.Revisions.DocumentElementRevisionInfo(OpenXmlHelper.ReadRevisionInfo(this.Reader));
                moveInfo.ElementRevisionInfo.IsDeleted = true;

                this.Reader.RevisionContext.CurrentMoveRange = moveInfo;
            }
        }

        /// <summary>
        /// Closes the open move range only when this end's w:id matches the open range's id; any
        /// other end is ignored.
        /// </summary>
        private void HandleMoveFromRangeEnd()
        {
            if (this.Reader.RevisionContext.CurrentMoveRange != null)
            {
                var annotationId = this.Reader.GetStringAttribute("w:id");

                if (this.Reader.RevisionContext.CurrentMoveRange.AnnotationID == annotationId)
                {
                    this.Reader.RevisionContext.CurrentMoveRange = null;
                }
            }
        }

        /// <summary>
        /// Same as the move-from start, except the element revision is marked inserted.
        /// </summary>
        private void HandleMoveFromToRangeStart()
        {
            if (this.Reader.RevisionContext.CurrentMoveRange == null)
            {
                MoveRangeInfo moveInfo = new MoveRangeInfo(MoveType.MoveTo);
                moveInfo.AnnotationID = this.Reader.GetStringAttribute("w:id");
                moveInfo.ElementRevisionInfo = new Model.Revisions.DocumentElementRevisionInfo(OpenXmlHelper.ReadRevisionInfo(this.Reader));
                moveInfo.ElementRevisionInfo.IsInserted = true;

                this.Reader.RevisionContext.CurrentMoveRange = moveInfo;
            }
        }

        private void HandleMoveToRangeEnd()
        {
            if (this.Reader.RevisionContext.CurrentMoveRange != null)
            {
                var annotationId = this.Reader.GetStringAttribute("w:id");

                if (this.Reader.RevisionContext.CurrentMoveRange.AnnotationID == annotationId)
                {
                    this.Reader.RevisionContext.CurrentMoveRange = null;
                }
            }
        }

        /// <summary>
        /// Pushes the start onto the revision context's stack, which is shared with insert ranges,
        /// and adds it to the paragraph. The revision info comes from
        /// OpenXmlHelper.ReadRevisionInfo on the current element.
        /// </summary>
        private void HandleDeleteRangeStart(Paragraph paragraph)
        {
            var rangeStart = new DeleteRangeStart();
            rangeStart.RevisionInfo = OpenXmlHelper.ReadRevisionInfo(this.Reader);
            this.Reader.RevisionContext.RevisionStack.Push(rangeStart);
            paragraph.Inlines.Add(rangeStart);
        }

        /// <summary>
        /// Pops the innermost open revision range, whatever its kind, and adds its paired end. For
        /// well-formed XML that is the range this end tag closes. An end that arrives with an empty
        /// stack is ignored.
        /// </summary>
        private void HandleDeleteRangeEnd(Paragraph paragraph)
        {
            if (this.Reader.RevisionContext.RevisionStack.Count > 0)
            {
                var rangeStart = this.Reader.RevisionContext.RevisionStack.Pop();
                var rangeEnd = rangeStart.CreatePairedEnd();
                paragraph.Inlines.Add(rangeEnd);
            }
        }

        /// <summary>
        /// Same as HandleDeleteRangeStart, but creates an InsertRangeStart.
        /// </summary>
        private void HandleInsertRangeStart(Paragraph paragraph)
        {
            var rangeStart = new InsertRangeStart();
            rangeStart.RevisionInfo = OpenXmlHelper.ReadRevisionInfo(this.Reader);
            this.Reader.RevisionContext.RevisionStack.Push(rangeStart);
            paragraph.Inlines.Add(rangeStart);
        }

        private void HandleInsertRangeEnd(Paragraph paragraph)
        {
            if (this.Reader.RevisionContext.RevisionStack.Count > 0)
            {
                var rangeStart = this.Reader.RevisionContext.RevisionStack.Pop();
                var rangeEnd = rangeStart.CreatePairedEnd();
                paragraph.Inlines.Add(rangeEnd);
            }
        }

        /// <summary>
        /// Attributes of a footnote or endnote reference, read by ReadNoteReference and used by
        /// BuildNote after the run ends.
        /// </summary>
        private class NoteInfo
        {
            public NoteType NoteType { get; set; }

            public string NoteId { get; set; }

            public bool CustomMarkFollows { get; set; }
        }


        /// <summary>
        /// Marks a run that holds a note's own reference mark. Only the note type is recorded.
        /// </summary>
        private class NoteRefInfo
        {
            public NoteType NoteType { get; set; }

            public NoteRefInfo(NoteType noteType)
            {
                this.NoteType = noteType;
            }
        }

        /// <summary>
        /// Content gathered from one w:r: inlines in insertion order, plus a flag telling BuildRun
        /// to route them as field instruction text.
        /// </summary>
        private class RunContent
        {
            public bool IsInstructionText { get; set; }

            /// <summary>
            /// Gets the content of the run as inlines. More than one inline could be result of e.g. bold and italic together.
            /// </summary>
            public List<Inline> Inlines { get; set; }

            public RunContent()
            {
                this.Inlines = new List<Inline>();
            }

            /// <summary>
            /// Null is ignored. A span is added only when it has text, and any non-span inline is
            /// added as it is.
            /// </summary>
            public void AddIfNotEmpty(Inline inline)
            {
                if (inline == null)
                {
                    return;
                }

                var inlineSpan = inline as Span;
                if (inlineSpan != null && !String.IsNullOrEmpty(inlineSpan.Text)
                    || inlineSpan == null)
                {
                    this.Inlines.Add(inline);
                }
            }
        }

        /// <summary>
        /// Marker inline that carries the fldCharType of a w:fldChar through BuildInline's result
        /// to BuildRun. It has no properties, creates no new instance and produces no layout box.
        /// </summary>
        private class FieldCharacterInline : Inline
        {
            public string Type { get; set; }

            protected override void CopyContentFromOverride(DocumentElement fromElement)
            {
            }

            protected override DocumentElement CreateNewElementInstance()
            {
                return null;
            }

            public override Layout.LayoutBox CreateLayoutBox(DocumentStructure.DocumentStructureCollection documentCollection)
            {
                return null;
            }

            internal override Model.Styles.DocumentElementPropertiesBase Properties
            {
                get
                {
                    return null;
                }
            }
        }

        private enum NoteType
        {
            Footnote,
            Endnote
        }
    }
}
