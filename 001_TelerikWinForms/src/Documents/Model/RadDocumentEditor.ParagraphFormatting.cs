namespace Telerik.WinForms.Documents.Model
{
	using System.Collections.Generic;
	using System.Linq;

	using Telerik.WinControls.RichTextEditor.UI;
	using Telerik.WinForms.Documents.Commands;
	using Telerik.WinForms.Documents.Commands.DocumentLists;
	using Telerik.WinForms.Documents.Commands.Styles;
	using Telerik.WinForms.Documents.Commands.Styles.Paragraphs;
	using Telerik.WinForms.Documents.Commands.Styles.TableCells;
	using Telerik.WinForms.Documents.History;
	using Telerik.WinForms.Documents.Layout;
	using Telerik.WinForms.Documents.Lists;
	using Telerik.WinForms.Documents.Model.Styles;
	using Telerik.WinForms.Documents.Selection;
	using Telerik.WinForms.Documents.UI;

	/// <summary>
	/// Represents a component that allows the user to edit a <see cref="RadDocument"/>     
	/// </summary>
	public partial class RadDocumentEditor : IDocumentEditor, ITextInputCommandsHandler
	{
		/// <summary>
		/// Changes the paragraph style.
		/// </summary>
		/// <param name="styleInfo">The style info.</param>
		public void ChangeParagraphStyle(StyleDefinition styleInfo)
		{
			// Every public entry point returns silently without editing permissions, so callers
			// get no signal that nothing changed.
			if (!this.permissionChecker.HasEditingPermissions(false))
			{
				return;
			}
			using (new UndoGroupScope(this.Document, GetDisplayText("Documents_Commands_ParagraphFormattingCompositeCommand_Name")))
			{
				// Only properties that the style definition sets are applied; each one becomes its
				// own nested undo group inside this single composite step.
				double? spacingBefore = (double?)styleInfo.GetPropertyValue(Paragraph.SpacingBeforeProperty, null);
				// For a nullable value, the null comparison and HasValue check the same thing.
				if (spacingBefore != null && spacingBefore.HasValue)
				{
					this.ChangeParagraphSpacingBefore(spacingBefore.Value);
				}

				bool? automaticSpacingBefore = (bool?)styleInfo.GetPropertyValue(Paragraph.AutomaticSpacingBeforeProperty, null);
				if (automaticSpacingBefore != null && automaticSpacingBefore.HasValue)
				{
					this.ChangeParagraphAutomaticSpacingBefore(automaticSpacingBefore.Value);
				}

				double? spacingAfter = (double?)styleInfo.GetPropertyValue(Paragraph.SpacingAfterProperty, null);
				if (spacingAfter != null && spacingAfter.HasValue)
				{
					this.ChangeParagraphSpacingAfter(spacingAfter.Value);
				}

				bool? automaticSpacingAfter = (bool?)styleInfo.GetPropertyValue(Paragraph.AutomaticSpacingAfterProperty, null);
				if (automaticSpacingAfter != null && automaticSpacingAfter.HasValue)
				{
					this.ChangeParagraphAutomaticSpacingAfter(automaticSpacingAfter.Value);
				}

				double? leftIndent = (double?)styleInfo.GetPropertyValue(Paragraph.LeftIndentProperty, null);
				if (leftIndent != null && leftIndent.HasValue)
				{
					this.ChangeParagraphLeftIndent(leftIndent.Value);
				}

				double? rightIndent = (double?)styleInfo.GetPropertyValue(Paragraph.RightIndentProperty, null);
				if (rightIndent != null && rightIndent.HasValue)
				{
					this.ChangeParagraphRightIndent(rightIndent.Value);
				}

				FlowDirection? flowDirection = (FlowDirection?)styleInfo.GetPropertyValue(Paragraph.FlowDirectionProperty, null);
				if (flowDirection != null && flowDirection.HasValue)
				{
					this.ChangeParagraphFlowDirection(flowDirection.Value);
				}

				RadTextAlignment? textAlignment = (RadTextAlignment?)styleInfo.GetPropertyValue(Paragraph.TextAlignmentProperty, null);
				if (textAlignment != null && textAlignment.HasValue)
				{
					this.ChangeParagraphTextAlignment(textAlignment.Value);
				}

				// The spacing type is applied before the spacing value, the same order used by the
				// two-argument ChangeParagraphLineSpacing.
				LineSpacingType? lineSpacingType = (LineSpacingType?)styleInfo.GetPropertyValue(Paragraph.LineSpacingTypeProperty, null);
				if (lineSpacingType != null && lineSpacingType.HasValue)
				{
					this.ChangeParagraphLineSpacingType(lineSpacingType.Value);
				}

				double? lineSpacing = (double?)styleInfo.GetPropertyValue(Paragraph.LineSpacingProperty, null);
				if (lineSpacing != null && lineSpacing.HasValue)
				{
					this.ChangeParagraphLineSpacing(lineSpacing.Value);
				}

				Color? backgroundColor = (Color?)styleInfo.GetPropertyValue(Paragraph.BackgroundProperty, null);
				if (backgroundColor != null && backgroundColor.HasValue)
				{
					this.ChangeParagraphBackground(backgroundColor.Value);
				}

				double? firstLineIndent = (double?)styleInfo.GetPropertyValue(Paragraph.FirstLineIndentProperty, null);
				if (firstLineIndent != null && firstLineIndent.HasValue)
				{
					this.ChangeParagraphFirstLineIndent(firstLineIndent.Value);
				}
			}
		}

		/// <summary>
		/// Changes the list style to the specified paragraphs
		/// </summary>
		public void ChangeParagraphListStyle(ListStyle style, IEnumerable<Paragraph> paragraphs)
		{
			if (!this.permissionChecker.HasEditingPermissions(false))
			{
				return;
			}
			using (new UndoGroupScope(this.Document, GetDisplayText("Documents_Commands_ListCommand_Name")))
			{
				// Before the list style is applied, the left indent of the selection is reset to
				// zero so the list's own indentation decides the layout.
				ChangeParagraphStylePropertyCommandContext<double> clearLeftIndentContext = new ChangeParagraphStylePropertyCommandContext<double>(this.Document, 0);
				DocumentCommands.ClearParagraphLeftIndentProperty.Execute(clearLeftIndentContext);

				// A null paragraphs argument, as passed by the single-argument overload, is handed
				// to the command as it is.
				ChangeParagraphListStyleCommandContext commandContext = new ChangeParagraphListStyleCommandContext(this.Document, style, paragraphs);
				DocumentCommands.ChangeParagraphListStyle.Execute(commandContext);
			}
		}

		/// <summary>
		/// Changes the list style.
		/// </summary>
		public void ChangeParagraphListStyle(ListStyle style)
		{
			this.ChangeParagraphListStyle(style, null);
		}

		/// <summary>
		/// Changes the paragraph text alignment to the specified paragraphs.
		/// </summary>
		public void ChangeParagraphTextAlignment(RadTextAlignment alignment)
		{
			if (!this.permissionChecker.HasEditingPermissions(false))
			{
				return;
			}
			using (new UndoGroupScope(this.Document, GetDisplayText("Documents_Commands_TextAlignmentCommand_Name")))
			{
				ChangeParagraphStylePropertyCommandContext<RadTextAlignment> context = new ChangeParagraphStylePropertyCommandContext<RadTextAlignment>(this.Document, alignment);
				DocumentCommands.ChangeParagraphTextAlignment.Execute(context);

				// Table cell alignment is also changed, but only when the selection is not empty;
				// a bare caret changes paragraph alignment only.
				if (!Document.Selection.IsEmpty)
				{
					var tableCells = CommandHelper.GetSelectedTableCells(this.Document);
					DocumentCommands.ChangeTableCellTextAlignment.Execute(new ChangeTableCellStylePropertyCommandContext<RadTextAlignment>(this.Document, alignment, tableCells));
				}
			}
		}

		/// <summary>
		/// Changes the paragraph background of the specified paragraphs.
		/// </summary>
		public void ChangeParagraphBackground(Color color)
		{
			if (!this.permissionChecker.HasEditingPermissions(false))
			{
				return;
			}
			using (new UndoGroupScope(this.Document, GetDisplayText("Documents_Commands_ParagraphBackgroundCommand_Name")))
			{
				ChangeParagraphStylePropertyCommandContext<Color> context = new ChangeParagraphStylePropertyCommandContext<Color>(this.Document, color);
				DocumentCommands.ChangeParagraphBackground.Execute(context);
			}
		}

		/// <summary>
		/// Changes the paragraph flow direction to the specified paragraphs.
		/// </summary>
		public void ChangeParagraphFlowDirection(FlowDirection flowDirection)
		{
			if (!this.permissionChecker.HasEditingPermissions(false))
			{
				return;
			}
			using (new UndoGroupScope(this.Document, GetDisplayText("Documents_Commands_ChangeParagraphFlowDirectionCommand_Name")))
			{
				ChangeParagraphStylePropertyCommandContext<FlowDirection> context = new ChangeParagraphStylePropertyCommandContext<FlowDirection>(this.Document, flowDirection);
				DocumentCommands.ChangeParagraphFlowDirection.Execute(context);
			}
		}

		/// <summary>
		/// Changes the paragraph line spacing of the specified paragraphs.
		/// </summary>
		public void ChangeParagraphLineSpacing(double lineSpacing)
		{
			if (!this.permissionChecker.HasEditingPermissions(false))
			{
				return;
			}
			using (new UndoGroupScope(this.Document, GetDisplayText("Documents_Commands_ParagraphLineSpacingCommand_Name")))
			{
				ChangeParagraphStylePropertyCommandContext<double> context = new ChangeParagraphStylePropertyCommandContext<double>(this.Document, lineSpacing);
				DocumentCommands.ChangeParagraphLineSpacing.Execute(context);
			}
		}

		/// <summary>
		/// Changes the paragraph line spacing type of the specified paragraphs.
		/// </summary>
		public void ChangeParagraphLineSpacingType(LineSpacingType lineSpacingType)
		{
			if (!this.permissionChecker.HasEditingPermissions(false))
			{
				return;
			}
			using (new UndoGroupScope(this.Document, GetDisplayText("Documents_Commands_ParagraphLineSpacingTypeCommand_Name")))
			{
				ChangeParagraphStylePropertyCommandContext<LineSpacingType> context = new ChangeParagraphStylePropertyCommandContext<LineSpacingType>(this.Document, lineSpacingType);
				DocumentCommands.ChangeParagraphLineSpacingType.Execute(context);
			}
		}

		/// <summary>
		/// Changes the paragraph line spacing and line spacing type of the specified paragraphs.
		/// </summary>
		public void ChangeParagraphLineSpacing(double lineSpacing, LineSpacingType lineSpacingType)
		{
			if (!this.permissionChecker.HasEditingPermissions(false))
			{
				return;
			}
			using (new UndoGroupScope(this.Document, GetDisplayText("Documents_Commands_ParagraphLineSpacingCommand_Name")))
			{
				// The line spacing type is set before the spacing value so the value is applied
				// under the new type.
				ChangeParagraphStylePropertyCommandContext<LineSpacingType> type = new ChangeParagraphStylePropertyCommandContext<LineSpacingType>(this.Document, lineSpacingType);
				DocumentCommands.ChangeParagraphLineSpacingType.Execute(type);
				ChangeParagraphStylePropertyCommandContext<double> context = new ChangeParagraphStylePropertyCommandContext<double>(this.Document, lineSpacing);
				DocumentCommands.ChangeParagraphLineSpacing.Execute(context);
			}
		}

		/// <summary>
		/// Increases the left indent of the selected paragraphs.
		/// </summary>
		public void IncreaseLeftIndent()
		{
			if (!this.permissionChecker.HasEditingPermissions(false))
			{
				return;
			}
			// This outer group plus the inner group in the private overload gives one undo step
			// named after the increase.
			using (new UndoGroupScope(Document, GetDisplayText("Documents_Commands_IncrementParagraphLeftIndentCommand_Name")))
			{
				// 24 is the step for one indent press; DecreaseLeftIndent uses the same step with
				// a negative sign so the two cancel out.
				this.IncreaseLeftIndent(24);
			}
		}

		/// <summary>
		/// Decreases the left indent of the selected paragraphs.
		/// </summary>
		public void DecreaseLeftIndent()
		{
			if (!this.permissionChecker.HasEditingPermissions(false))
			{
				return;
			}
			using (new UndoGroupScope(Document, GetDisplayText("Documents_Commands_DecrementParagraphLeftIndentCommand_Name")))
			{
				this.IncreaseLeftIndent(-24);
			}
		}

		private void IncreaseLeftIndent(double value)
		{
			using (new UndoGroupScope(Document, GetDisplayText("Documents_Commands_ParagraphLeftIndentCommand_Name")))
			{
				// The selection is materialized once so the three Where filters below see the same
				// paragraphs even though the commands in between change their formatting.
				IEnumerable<Paragraph> paragraphs = CommandHelper.GetSelectedParagraphs(this.Document).ToList();

				// Paragraphs with a negative ListId are not in a list and only get their own left
				// indent shifted, clamped by GetValidParagraphLeftIndent.
				IEnumerable<Paragraph> paragraphsForIndent = paragraphs.Where(p => p.ListId < 0);
				this.ExecuteChangeParagraphsLeftIndent(paragraphsForIndent, value);

				IEnumerable<Paragraph> paragraphsForListIndent = paragraphs.Where(p => p.ListId >= 0 && p == this.Document.ListManager.GetDocumentListById(p.ListId).FirstParagraph);
				// The first paragraph of a list moves the whole list's indent instead of its own;
				// the returned lists record which lists were shifted this way.
				var alreadyIndentedLists = this.ExecuteIncreaseLeftIndentOfDocumentLists(value, paragraphsForListIndent);

				// A list paragraph changes level only when its list was not shifted above, that is
				// when the selection does not hold the list's first paragraph.
				IEnumerable<Paragraph> paragraphsForIncrementListLevel = paragraphs.Where(p => p.ListId >= 0 && !alreadyIndentedLists.Contains(this.Document.ListManager.GetDocumentListById(p.ListId)));
				// Only the sign of the indent step is used, so a step of 24 or -24 raises or
				// lowers the list level by exactly one.
				this.ExecuteIncrementParagraphsListLevel(System.Math.Sign(value), paragraphsForIncrementListLevel);
			}
		}

		/// <summary>
		/// Runs the list indent command once per list, so a list with several selected
		/// paragraphs is shifted only once. The returned list holds each affected
		/// DocumentList only once.
		/// </summary>
		private List<DocumentList> ExecuteIncreaseLeftIndentOfDocumentLists(double value, IEnumerable<Paragraph> paragraphsForListIndent)
		{
			List<DocumentList> alreadyIndentedLists = new List<DocumentList>();

			foreach (Paragraph paragraph in paragraphsForListIndent)
			{
				DocumentList documentList = this.Document.ListManager.GetDocumentListById(paragraph.ListId);
				// This check keeps the returned list free of duplicates and stops a list from
				// being indented again.
				if (!alreadyIndentedLists.Contains(documentList))
				{
					IncreaseDocumentListLeftIndentCommandContext indentContext = new IncreaseDocumentListLeftIndentCommandContext(this.Document, paragraph.ListId, value);
					DocumentCommands.IncreaseDocumentListLeftIndent.Execute(indentContext);
					alreadyIndentedLists.Add(documentList);
				}
			}

			return alreadyIndentedLists;
		}

		/// <summary>
		/// Keeps a left indent inside the page body. Example: page width 816, horizontal margins
		/// 192, right indent 0 give a body width of 624, so the maximum is 624 minus
		/// MIN_SEPARATORS_MARGIN.
		/// </summary>
		private double GetValidParagraphLeftIndent(Paragraph paragraph, double leftIndent)
		{
			SectionLayoutBox sectionLayoutBox = paragraph.Parent.FirstLayoutBox as SectionLayoutBox;
			// Without a section layout box only the lower bound of zero is applied.
			if (sectionLayoutBox != null)
			{
				Padding margins = sectionLayoutBox.GetPageMarginForLayoutMode();
				RectangleF pageBox = sectionLayoutBox.BoundingRectangle;
				double pageBodyWidth = pageBox.Width - margins.Horizontal;
				double max = pageBodyWidth - paragraph.RightIndent - DocumentDefaultSettings.MIN_SEPARATORS_MARGIN;
				// Returns the maximum as it is, so if the right indent and margins leave a
				// negative maximum, the result can be negative.
				if (leftIndent > max)
				{
					return max;
				}
			}

			// A decrease that would go below zero stops at zero, for example 10 - 24 gives 0.
			return System.Math.Max(leftIndent, 0);
		}

		/// <summary>
		/// Increments the paragraph left indent.
		/// </summary>
		public void IncrementParagraphLeftIndent()
		{
			if (!this.permissionChecker.HasEditingPermissions(false))
			{
				return;
			}
			// Unlike IncreaseLeftIndent, this shifts every selected paragraph, list items
			// included, and never changes list levels.
			IncreaseParagraphsLeftIndent(24);
		}

		/// <summary>
		/// Decrements the paragraph left indent.
		/// </summary>
		public void DecrementParagraphLeftIndent()
		{
			if (!this.permissionChecker.HasEditingPermissions(false))
			{
				return;
			}
			IncreaseParagraphsLeftIndent(-24);
		}

		/// <summary>
		/// Callers check editing permissions before this, so it performs none itself.
		/// </summary>
		private void IncreaseParagraphsLeftIndent(double value)
		{
			using (new UndoGroupScope(this.Document, GetDisplayText("Documents_Commands_ParagraphLeftIndentCommand_Name")))
			{
				IEnumerable<Paragraph> paragraphs = CommandHelper.GetSelectedParagraphs(this.Document).ToList();
				this.ExecuteChangeParagraphsLeftIndent(paragraphs, value);
			}
		}

		private void ExecuteChangeParagraphsLeftIndent(IEnumerable<Paragraph> paragraphs, double value)
		{
			foreach (Paragraph paragraph in paragraphs)
			{
				// The clamp is computed from each paragraph's own current indent, so paragraphs
				// with different indents stay apart after the shift.
				double validLeftIndent = this.GetValidParagraphLeftIndent(paragraph, paragraph.LeftIndent + value);
				// This context names only this paragraph, like the list level context, so the
				// value is applied to it alone.
				ChangeParagraphStylePropertyCommandContext<double> commandContext = new ChangeParagraphStylePropertyCommandContext<double>(this.Document, validLeftIndent, Enumerable.Repeat(paragraph, 1));

				DocumentCommands.ChangeParagraphLeftIndent.Execute(commandContext);
			}
		}

		/// <summary>
		/// Changes the paragraph left indent of the specified paragraphs.
		/// </summary>
		public void ChangeParagraphLeftIndent(double leftIndent)
		{
			if (!this.permissionChecker.HasEditingPermissions(false))
			{
				return;
			}
			using (new UndoGroupScope(this.Document, GetDisplayText("Documents_Commands_ParagraphLeftIndentCommand_Name")))
			{
				ChangeParagraphStylePropertyCommandContext<double> context = new ChangeParagraphStylePropertyCommandContext<double>(this.Document, leftIndent);
				DocumentCommands.ChangeParagraphLeftIndent.Execute(context);
			}
		}

		/// <summary>
		/// Changes the paragraph right indent of the specified paragraphs.
		/// </summary>
		public void ChangeParagraphRightIndent(double rightIndent)
		{
			if (!this.permissionChecker.HasEditingPermissions(false))
			{
				return;
			}
			using (new UndoGroupScope(this.Document, GetDisplayText("Documents_Commands_ParagraphRightIndentCommand_Name")))
			{
				ChangeParagraphStylePropertyCommandContext<double> context = new ChangeParagraphStylePropertyCommandContext<double>(this.Document, rightIndent);
				DocumentCommands.ChangeParagraphRightIndent.Execute(context);
			}
		}

		/// <summary>
		/// Changes the paragraph first line indent of the specified paragraphs.
		/// </summary>
		public void ChangeParagraphFirstLineIndent(double firstLineIndent)
		{
			if (!this.permissionChecker.HasEditingPermissions(false))
			{
				return;
			}
			using (new UndoGroupScope(this.Document, GetDisplayText("Documents_Commands_ParagraphFirstLineIndentCommand_Name")))
			{
				ChangeParagraphStylePropertyCommandContext<double> context = new ChangeParagraphStylePropertyCommandContext<double>(this.Document, firstLineIndent);
				DocumentCommands.ChangeParagraphFirstLineIndent.Execute(context);
			}
		}

		/// <summary>
		/// Changes the paragraph spacing before of the specified paragraphs.
		/// </summary>
		public void ChangeParagraphSpacingBefore(double spacingBefore)
		{
			if (!this.permissionChecker.HasEditingPermissions(false))
			{
				return;
			}
			using (new UndoGroupScope(this.Document, GetDisplayText("Documents_Commands_ParagraphSpacingBeforeCommand_Name")))
			{
				ChangeParagraphStylePropertyCommandContext<double> context = new ChangeParagraphStylePropertyCommandContext<double>(this.Document, spacingBefore);
				DocumentCommands.ChangeParagraphSpacingBefore.Execute(context);
			}
		}

		/// <summary>
		/// Changes the automatic spacing before setting of the specified paragraphs.
		/// </summary>
		public void ChangeParagraphAutomaticSpacingBefore(bool value)
		{
			if (!this.permissionChecker.HasEditingPermissions(false))
			{
				return;
			}
			using (new UndoGroupScope(this.Document, GetDisplayText("Documents_Commands_ParagraphAutomaticSpacingBeforeCommand_Name")))
			{
				ChangeParagraphStylePropertyCommandContext<bool> context = new ChangeParagraphStylePropertyCommandContext<bool>(this.Document, value);
				DocumentCommands.ChangeParagraphAutomaticSpacingBefore.Execute(context);
			}
		}

		/// <summary>
		/// Changes the paragraph spacing after of the specified paragraphs.
		/// </summary>
		public void ChangeParagraphSpacingAfter(double spacingAfter)
		{
			if (!this.permissionChecker.HasEditingPermissions(false))
			{
				return;
			}
			using (new UndoGroupScope(this.Document, GetDisplayText("Documents_Commands_ParagraphSpacingAfterCommand_Name")))
			{
				ChangeParagraphStylePropertyCommandContext<double> context = new ChangeParagraphStylePropertyCommandContext<double>(this.Document, spacingAfter);
				DocumentCommands.ChangeParagraphSpacingAfter.Execute(context);
			}
		}

		/// <summary>
		/// Changes the automatic spacing after setting of the specified paragraphs.
		/// </summary>
		public void ChangeParagraphAutomaticSpacingAfter(bool value)
		{
			if (!this.permissionChecker.HasEditingPermissions(false))
			{
				return;
			}
			using (new UndoGroupScope(this.Document, GetDisplayText("Documents_Commands_ParagraphAutomaticSpacingAfterCommand_Name")))
			{
				ChangeParagraphStylePropertyCommandContext<bool> context = new ChangeParagraphStylePropertyCommandContext<bool>(this.Document, value);
				DocumentCommands.ChangeParagraphAutomaticSpacingAfter.Execute(context);
			}
		}

		/// <summary>
		/// Changes the paragraph list level of the specified paragraphs.
		/// </summary>
		public void ChangeParagraphListLevel(int listLevel)
		{
			if (!this.permissionChecker.HasEditingPermissions(false))
			{
				return;
			}
			using (new UndoGroupScope(this.Document, GetDisplayText("Documents_Commands_ListCommand_Name")))
			{
				ChangeParagraphStylePropertyCommandContext<int> context = new ChangeParagraphStylePropertyCommandContext<int>(this.Document, listLevel);
				DocumentCommands.ChangeParagraphListLevel.Execute(context);
			}
		}

		/// <summary>
		/// Increments the paragraph list level of the specified paragraphs.
		/// </summary>
		public void IncrementParagraphListLevel(int value)
		{
			if (!this.permissionChecker.HasEditingPermissions(false))
			{
				return;
			}
			using (new UndoGroupScope(this.Document, GetDisplayText("Documents_Commands_ListCommand_Name")))
			{
				IEnumerable<Paragraph> paragraphs = CommandHelper.GetSelectedParagraphs(this.Document).Where(p => p.ListId >= 0).ToList();
				this.ExecuteIncrementParagraphsListLevel(value, paragraphs);
			}
		}

		private void ExecuteIncrementParagraphsListLevel(int incrementation, IEnumerable<Paragraph> paragraphs)
		{
			foreach (Paragraph paragraph in paragraphs)
			{
				// The level is clamped to the range 0 to Levels.Count - 1 of the paragraph's list
				// style, so stepping past the first or last level has no effect.
				int validListLevel = this.GetValidParagraphListLevel(paragraph, paragraph.ListLevel + incrementation);
				// Each paragraph gets its own context, because the target level depends on that
				// paragraph's current level.
				ChangeParagraphStylePropertyCommandContext<int> commandContext = new ChangeParagraphStylePropertyCommandContext<int>(this.Document, validListLevel, Enumerable.Repeat(paragraph, 1));
				DocumentCommands.ChangeParagraphListLevel.Execute(commandContext);
			}
		}

		private int GetValidParagraphListLevel(Paragraph paragraph, int listLevel)
		{
			// Assumes the paragraph belongs to a list; this is only reached for paragraphs with
			// ListId of zero or more through IncreaseLeftIndent and IncrementParagraphListLevel.
			DocumentList list = this.Document.ListManager.GetDocumentListById(paragraph.ListId);
			return System.Math.Max(0, System.Math.Min(listLevel, list.ActualStyle.Levels.Count - 1));
		}
	}
}
