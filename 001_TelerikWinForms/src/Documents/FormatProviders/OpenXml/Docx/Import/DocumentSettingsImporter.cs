/*
 * Reads the settings part of a DOCX package and applies the settings it recognizes to the Document
 * of the MainDocumentImporter given to the constructor. Colour mapping goes to Reader.Theme
 * instead. Because of this, that importer's Document must exist before Import runs. Import walks
 * nodes until the closing w:settings and handles each recognized element as it comes. Elements
 * with children go to helpers that read up to the element's own end tag and return there, so the
 * main loop resumes at the next sibling. Unrecognized elements are walked over node by node.
 */
using Telerik.WinForms.Documents.FormatProviders.OpenXml.Docx.Parsing;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.Model.Notes;
using Telerik.WinForms.Documents.Model.Themes;
namespace Telerik.WinForms.Documents.FormatProviders.OpenXml.Docx.Import
{
	internal class DocumentSettingsImporter : DocxPartImporterBase
	{	
		/// <summary>
		/// Owner of the Document that receives the settings.
		/// </summary>
		MainDocumentImporter importer;

		public override string PartPath
		{
			get { return "word\\settings.xml"; }
		}

		public DocumentSettingsImporter(DocxImporter reader, MainDocumentImporter importer)
			: base(reader)
		{
			this.importer = importer;
		}
		public override void Import()
		{
			this.Reader.ReadXmlDeclaration();
			// The declaration is consumed and one Read reaches the root, so the loop below starts
			// at the root's first child.
			this.Reader.Read();
			
			while (Reader.Read())
			{
				if (Reader.IsEndElementWithName("w:settings"))
				{
					return;
				}
				else if (Reader.IsElementWithName("w:docVars") && !Reader.IsEmptyElement())
				{
					this.ReadDocumentVariables();
				}
				else if (this.Reader.IsStartElementWithName("w:evenAndOddHeaders"))
				{
					importer.Document.HasDifferentEvenAndOddHeadersFooters = this.Reader.GetBoolValue(true);
				}
				else if (this.Reader.IsElementWithName("w:defaultTabStop"))
				{
					// The fallback of 720 twips is half an inch. At 1440 twips and 96 DIPs per
					// inch, that is 48 DIPs.
					importer.Document.DefaultTabWidth = this.Reader.GetTwipToDipAttribute("w:val", Unit.TwipToDip(720d));
				}
				else if (Reader.IsElementWithName("w:documentProtection"))
				{
					ReadDocumentProtectionSettings();
				} 
				else if (Reader.IsElementWithName("w:clrSchemeMapping"))
				{
					this.ReadColorSchemeMapping();
				}
				else if (this.Reader.IsStartElementWithName("w:footnotePr"))
				{
					this.ReadFootnoteProperties();
				}
				else if (this.Reader.IsStartElementWithName("w:endnotePr"))
				{
					this.ReadEndnoteProperties();
				}
				else if (this.Reader.IsStartElementWithName("w:noLineBreaksBefore"))
				{
					importer.Document.NoLineBreaksBeforeRule = this.ReadLineBreakingRule("w:noLineBreaksBefore");
				}
				else if (this.Reader.IsStartElementWithName("w:noLineBreaksAfter"))
				{
					importer.Document.NoLineBreaksAfterRule = this.ReadLineBreakingRule("w:noLineBreaksAfter");
				}
				else if (this.Reader.IsStartElementWithName("w:strictFirstAndLastChars"))
				{
					importer.Document.IsStrictLineBreakingRuleEnabled = Reader.GetBoolValue(true);
				}
			}
		}

		/// <summary>
		/// Returns null when w:lang does not map to a language, and the caller assigns that null as
		/// the document rule. Otherwise each character of the element's value becomes one rule
		/// character, so the value "!?" gives '!' and '?'.
		/// </summary>
		private LineBreakingRule ReadLineBreakingRule(string ruleName)
		{
			this.Reader.EnsureStartElementWithName(ruleName);

			string languageAttribute = this.Reader.GetStringAttribute(@"w:lang");
			LineBreakingRuleLanguage language = OpenXmlHelper.ConvertStringToLineBreakingRuleLanguage(languageAttribute);
			if (language == LineBreakingRuleLanguage.None)
			{
				return null;
			}

			string rule = this.Reader.GetStringValue();
			return new LineBreakingRule(language, rule.ToCharArray());
		}

		private void ReadFootnoteProperties()
		{
			Reader.EnsureStartElementWithName("w:footnotePr");
			// Reads child settings until the closing w:footnotePr. Each recognized child sets one
			// document property, and the numbering format and restart text go through
			// OpenXmlHelper conversions.
			while(Reader.Read())
			{
				if (Reader.IsEndElementWithName("w:footnotePr"))
				{
					return;
				}
				else if (Reader.IsElementWithName("w:pos"))
				{
					importer.Document.FootnotesPosition = FootnotesPosition.PageBottom;
				}
				else if (Reader.IsElementWithName("w:numFmt"))
				{
					string numberingFormat = Reader.GetStringValue();
					importer.Document.FootnotesNumberingFormat = OpenXmlHelper.GetListNumberingFormatFromString(numberingFormat);
				}
				else if (Reader.IsElementWithName("w:numStart"))
				{
					importer.Document.FootnotesFirstNumber = Reader.GetIntValue();
				}
				else if (Reader.IsElementWithName("w:numRestart"))
				{
					string restartOption = Reader.GetStringValue();
					importer.Document.FootnotesNumberingRestartType = OpenXmlHelper.ConvertStringToNumberingRestartType(restartOption);
				}
			}
		}

		private void ReadEndnoteProperties()
		{
			Reader.EnsureStartElementWithName("w:endnotePr");

			while (Reader.Read())
			{
				if (Reader.IsEndElementWithName(@"w:endnotePr"))
				{
					return;
				}
				if (Reader.IsElementWithName(@"w:pos"))
				{
					string pos = Reader.GetStringValue();
					importer.Document.EndnotesPosition = OpenXmlHelper.ConvertStringToEndnotesPosition(pos);
				}
				else if (Reader.IsElementWithName(@"w:numFmt"))
				{
					string numberingFormat = Reader.GetStringValue();
					importer.Document.EndnotesNumberingFormat = OpenXmlHelper.GetListNumberingFormatFromString(numberingFormat);
				}
				else if (Reader.IsElementWithName(@"w:numStart"))
				{
					importer.Document.EndnotesFirstNumber = Reader.GetIntValue();
				}
				else if (Reader.IsElementWithName(@"w:numRestart"))
				{
					string restartOption = Reader.GetStringValue();
					importer.Document.EndnotesNumberingRestartType = OpenXmlHelper.ConvertStringToNumberingRestartType(restartOption);
				}
			}
		}

		/// <summary>
		/// Any w:documentProtection element turns protection on in read-only mode. Enforcement is
		/// false when its attribute is absent. Only an enforced setting changes the password
		/// fields: with w:hash present it copies hash, salt, spin count and algorithm, and without
		/// it it clears hash and salt. An unenforced setting keeps the password fields the document
		/// already had.
		/// </summary>
		private void ReadDocumentProtectionSettings()
		{
			importer.Document.ProtectionSettings.EnableDocumentProtection = true;
			importer.Document.ProtectionSettings.ProtectionMode = DocumentProtectionMode.ReadOnly; 
			importer.Document.ProtectionSettings.Enforce = Reader.GetBoolAttribute("w:enforcement", false);
			if (importer.Document.ProtectionSettings.Enforce)
			{
				if (Reader.HasAttribute("w:hash"))
				{
					importer.Document.ProtectionSettings.PasswordHash = Reader.GetStringAttribute("w:hash");
					importer.Document.ProtectionSettings.Salt = Reader.GetStringAttribute("w:salt");
					importer.Document.ProtectionSettings.HashingSpinCount = Reader.GetIntAttribute("w:cryptSpinCount");
					importer.Document.ProtectionSettings.HashingAlgorithm = OpenXmlHelper.ConvertStringToHashingAlgorithm(Reader.GetStringAttribute("w:cryptAlgorithmSid"));
				}
				else
				{
					importer.Document.ProtectionSettings.PasswordHash = null;
					importer.Document.ProtectionSettings.Salt = null;
				}
			}
		}

		/// <summary>
		/// Each mapping slot changes only when its attribute is present, so absent attributes keep
		/// the theme's current mapping. A present but empty or unknown colour name maps to
		/// ThemeColorsEnum.none through ReadMappedColor.
		/// </summary>
		private void ReadColorSchemeMapping()
		{
			if (Reader.HasAttribute("w:bg1"))
			{
				Reader.Theme.ThemeColorMapping.Background1 = ReadMappedColor("w:bg1");
			}
			if (Reader.HasAttribute("w:bg2"))
			{
				Reader.Theme.ThemeColorMapping.Background2 = ReadMappedColor("w:bg2");
			}
			if (Reader.HasAttribute("w:t1"))
			{
				Reader.Theme.ThemeColorMapping.Text1 = ReadMappedColor("w:t1");
			}
			if (Reader.HasAttribute("w:t2"))
			{
				Reader.Theme.ThemeColorMapping.Text2 = ReadMappedColor("w:t2");
			}
			if (Reader.HasAttribute("w:accent1"))
			{
				Reader.Theme.ThemeColorMapping.Accent1 = ReadMappedColor("w:accent1");
			}
			if (Reader.HasAttribute("w:accent2"))
			{
				Reader.Theme.ThemeColorMapping.Accent2 = ReadMappedColor("w:accent2");
			}
			if (Reader.HasAttribute("w:accent3"))
			{
				Reader.Theme.ThemeColorMapping.Accent3 = ReadMappedColor("w:accent3");
			}
			if (Reader.HasAttribute("w:accent4"))
			{
				Reader.Theme.ThemeColorMapping.Accent4 = ReadMappedColor("w:accent4");
			}
			if (Reader.HasAttribute("w:accent5"))
			{
				Reader.Theme.ThemeColorMapping.Accent5 = ReadMappedColor("w:accent5");
			}
			if (Reader.HasAttribute("w:accent6"))
			{
				Reader.Theme.ThemeColorMapping.Accent6 = ReadMappedColor("w:accent6");
			}
			if (Reader.HasAttribute("w:hyperlink"))
			{
				Reader.Theme.ThemeColorMapping.Hyperlink = ReadMappedColor("w:hyperlink");
			}
			if (Reader.HasAttribute("w:followedHyperlink"))
			{
				Reader.Theme.ThemeColorMapping.FollowedHyperlink = ReadMappedColor("w:followedHyperlink");
			}
		}

		private void ReadDocumentVariables()
		{
			Reader.EnsureStartElementWithName("w:docVars");

			while (Reader.Read())
			{
				if (Reader.IsEndElementWithName("w:docVars"))
				{
					return;
				}
				else if (Reader.IsElementWithName("w:docVar"))
				{
					// The indexer assignment means a repeated w:name replaces the earlier value.
					importer.Document.DocumentVariables[Reader.GetStringAttribute("w:name")] = Reader.GetStringAttribute("w:val");
				}
			}
		}

		private ThemeColorsEnum ReadMappedColor(string attributeName)
		{
			string colorName = Reader.GetStringAttribute(attributeName);
			if (!string.IsNullOrEmpty(colorName))
			{
				ThemeColorsEnum? themeColor = ThemeColors.GetThemeColorsEnum(colorName);
				if (themeColor.HasValue)
				{
					return themeColor.Value;
				}
			}
			return ThemeColorsEnum.none;
		}
	}
}
