/*
 * Writes the settings part of the package from a RadDocument. The settings root gets these
 * children in order: default tab stop, document protection, document variables, the even-and-odd
 * headers flag, hyphenation, line-breaking rules, footnote and endnote properties, compatibility
 * mode and the theme color mapping. Each helper opens and closes its own elements on the shared
 * writer, so the helpers must run one after another inside the open settings element. The order of
 * calls fixes the order of elements in the output.
 */
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.Model.Styles;

namespace Telerik.WinForms.Documents.FormatProviders.OpenXml.Docx.Export
{
    class DocumentSettingsExporter : DocxPartExporterBase
    {
        /// <summary>
        /// Document whose settings are written; every helper reads from it.
        /// </summary>
        private RadDocument document;

        public override string PartPath
        {
            get
            {
                // This part path uses a backslash separator, while the content-types overrides
                // name parts with forward slashes.
                return @"word\settings.xml";
            }
        }

        public DocumentSettingsExporter(DocxExporter writer, RadDocument document)
            : base(writer)
        {
            this.document = document;
        }

        public override void Export()
        {
            Writer.WriteWmlStartElement("settings");
            // WordprocessingML settings lists its children in a fixed sequence, so any new setting
            // should be slotted into the matching position here. The finally closes settings even
            // if a step throws.
            try
            {
                // Converts the tab width from DIPs to twips. At 96 DIPs and 1440 twips per inch, a
                // 48 DIP width becomes 720.
                Writer.WriteWmlValue("defaultTabStop", Unit.DipToTwipF(this.document.DefaultTabWidth));
                this.ExportProtectionSettings();
                this.ExportDocumentVariables();
                // evenAndOddHeaders is a presence flag. It is written as an empty element only
                // when even and odd headers differ, and omitted otherwise.
                if (this.document.HasDifferentEvenAndOddHeadersFooters)
                {
                    Writer.WriteWmlStartElement("evenAndOddHeaders");
                    Writer.WriteEndElement();
                }
                // Automatic hyphenation is written as off on every export, whatever the document
                // holds.
                Writer.WriteWmlValue("autoHyphenation", false);
                this.ExportLineBreakingRules();
                // Both note helpers need DocumentProperties; the cast throws InvalidCastException
                // if Properties holds another type.
                this.ExportFootnotesProperties((DocumentProperties)this.document.Properties);
                this.ExportEndnotesProperties((DocumentProperties)this.document.Properties);
                this.ExportCompatibilitySettings();
                this.ExportThemeColorMapping();
            }
            finally
            {
                Writer.WriteEndElement();
            }
        }

        private void ExportLineBreakingRules()
        {
            // strictFirstAndLastChars is an empty flag element, written only when the strict rule
            // is enabled. The two custom rules follow, and each is skipped when null.
            if (this.document.IsStrictLineBreakingRuleEnabled)
            {
                Writer.WriteWmlStartElement("strictFirstAndLastChars");
                Writer.WriteEndElement();
            }

            this.ExportLineBreakingRule("noLineBreaksBefore", this.document.NoLineBreaksBeforeRule);
            this.ExportLineBreakingRule("noLineBreaksAfter", this.document.NoLineBreaksAfterRule);
        }

        /// <summary>
        /// Writes one rule element with its language and characters as attributes; a null rule
        /// writes nothing.
        /// </summary>
        private void ExportLineBreakingRule(string ruleName, LineBreakingRule rule)
        {
            if (rule == null)
            {
                return;
            }

            Writer.WriteWmlStartElement(ruleName);
            try
            {
                // OpenXmlHelper converts the language to its string form, and the characters go
                // into val as a single string.
                Writer.WriteWmlAttribute("lang", OpenXmlHelper.ConvertLineBreakingRuleLanguageToString(rule.Language));
                Writer.WriteWmlAttribute("val", rule.CharactersString);
            }
            finally
            {
                Writer.WriteEndElement();
            }
        }

        /// <summary>
        /// Writes compat with a single compatSetting that names compatibilityMode under the given
        /// URI. The two end calls close compatSetting, then compat.
        /// </summary>
        private void ExportCompatibilitySettings()
        {
            this.Writer.WriteWmlStartElement("compat");
            this.Writer.WriteWmlStartElement("compatSetting");
            this.Writer.WriteWmlAttribute("name", "compatibilityMode");
            this.Writer.WriteWmlAttribute("uri", "http://schemas.microsoft.com/office/word");
            this.Writer.WriteWmlAttribute("val", "14"); // Word 2010
            this.Writer.WriteEndElement();
            this.Writer.WriteEndElement();
        }

        /// <summary>
        /// docVars is written even when there are no variables, in which case it is an empty
        /// element. Each variable becomes a docVar carrying a name and a converted value.
        /// </summary>
        private void ExportDocumentVariables()
        {
            Writer.WriteWmlStartElement("docVars");

            try
            {
                foreach (var pair in this.document.DocumentVariables)
                {
                    Writer.WriteWmlStartElement("docVar");

                    try
                    {
                        Writer.WriteWmlAttribute("name", pair.Key);
                        // DocumentVariableField.ConvertValueToString turns each value into
                        // attribute text.
                        Writer.WriteWmlAttribute("val", DocumentVariableField.ConvertValueToString(pair.Value));
                    }
                    finally
                    {
                        Writer.WriteEndElement();
                    }
                }
            }
            finally
            {
                Writer.WriteEndElement();
            }
        }

        /// <summary>
        /// Writes documentProtection only when protection is enabled; disabled protection writes
        /// nothing. Enforced protection sets enforcement to true and adds the password attributes
        /// only when a password exists. Unenforced protection sets enforcement to false and writes
        /// no password data.
        /// </summary>
        private void ExportProtectionSettings()
        {
            if (this.document.ProtectionSettings.EnableDocumentProtection)
            {
                Writer.WriteWmlStartElement("documentProtection");

                if (this.document.ProtectionSettings.Enforce)
                {
                    Writer.WriteWmlAttribute("enforcement", true);
                    Writer.WriteWmlAttribute("edit", "readOnly"); // currently the only supported protection mode is read-only

                    if (this.document.ProtectionSettings.HasPassword)
                    {
                        // Salt, hash and spin count are copied from the stored protection
                        // settings; nothing is hashed here. OpenXmlHelper converts the algorithm
                        // id, and the last three attributes are fixed values.
                        Writer.WriteWmlAttribute("salt", this.document.ProtectionSettings.Salt);
                        Writer.WriteWmlAttribute("hash", this.document.ProtectionSettings.PasswordHash);
                        Writer.WriteWmlAttribute("cryptSpinCount", this.document.ProtectionSettings.HashingSpinCount);
                        Writer.WriteWmlAttribute("cryptAlgorithmSid", OpenXmlHelper.ConvertHashingAlgorithmToString(this.document.ProtectionSettings.HashingAlgorithm));
                        Writer.WriteWmlAttribute("cryptAlgorithmType", "typeAny");
                        Writer.WriteWmlAttribute("cryptAlgorithmClass", "hash");
                        Writer.WriteWmlAttribute("cryptProviderType", "rsaFull");
                    }
                }
                else
                {
                    Writer.WriteWmlAttribute("enforcement", false);
                    Writer.WriteWmlAttribute("edit", "readOnly"); // currently the only supported protection mode is read-only
                }

                Writer.WriteEndElement();
            }
        }

        /// <summary>
        /// Writes each clrSchemeMapping attribute from the ToString text of the document's mapping
        /// for that slot. Note that t1, t2, bg1 and bg2 take the Text and Background entries.
        /// </summary>
        private void ExportThemeColorMapping()
        {
            Writer.WriteWmlStartElement("clrSchemeMapping");
            Writer.WriteWmlAttribute("accent1", this.document.Theme.ThemeColorMapping.Accent1.ToString());
            Writer.WriteWmlAttribute("accent2", this.document.Theme.ThemeColorMapping.Accent2.ToString());
            Writer.WriteWmlAttribute("accent3", this.document.Theme.ThemeColorMapping.Accent3.ToString());
            Writer.WriteWmlAttribute("accent4", this.document.Theme.ThemeColorMapping.Accent4.ToString());
            Writer.WriteWmlAttribute("accent5", this.document.Theme.ThemeColorMapping.Accent5.ToString());
            Writer.WriteWmlAttribute("accent6", this.document.Theme.ThemeColorMapping.Accent6.ToString());
            Writer.WriteWmlAttribute("followedHyperlink", this.document.Theme.ThemeColorMapping.FollowedHyperlink.ToString());
            Writer.WriteWmlAttribute("hyperlink", this.document.Theme.ThemeColorMapping.Hyperlink.ToString());
            Writer.WriteWmlAttribute("t1", this.document.Theme.ThemeColorMapping.Text1.ToString());
            Writer.WriteWmlAttribute("t2", this.document.Theme.ThemeColorMapping.Text2.ToString());
            Writer.WriteWmlAttribute("bg1", this.document.Theme.ThemeColorMapping.Background1.ToString());
            Writer.WriteWmlAttribute("bg2", this.document.Theme.ThemeColorMapping.Background2.ToString());
            Writer.WriteEndElement();
        }

        /// <summary>
        /// Writes footnotePr only when OpenXmlHelper.ShouldSerializeProperty accepts any of the
        /// four footnote properties. Inside, numStart, numFmt and numRestart are each written only
        /// when their own property passes the same check.
        /// </summary>
        private void ExportFootnotesProperties(DocumentProperties docProperties)
        {
            bool shouldSerializeProperties =
                OpenXmlHelper.ShouldSerializeProperty(RadDocument.FootnotesPositionProperty, docProperties) ||
                OpenXmlHelper.ShouldSerializeProperty(RadDocument.FootnotesFirstNumberProperty, docProperties) ||
                OpenXmlHelper.ShouldSerializeProperty(RadDocument.FootnotesNumberingFormatProperty, docProperties) ||
                OpenXmlHelper.ShouldSerializeProperty(RadDocument.FootnotesNumberingRestartTypeProperty, docProperties);

            if (!shouldSerializeProperties)
            {
                return;
            }

            Writer.WriteWmlStartElement("footnotePr");

            try
            {
                if (OpenXmlHelper.ShouldSerializeProperty(RadDocument.FootnotesFirstNumberProperty, docProperties))
                {
                    Writer.WriteWmlValue("numStart", docProperties.FootnotesFirstNumber);
                }

                if (OpenXmlHelper.ShouldSerializeProperty(RadDocument.FootnotesNumberingFormatProperty, docProperties))
                {
                    // The numbering format is converted by the same helper that list numbering
                    // formats use.
                    Writer.WriteWmlValue("numFmt", OpenXmlHelper.GetListNumberingFormat(docProperties.FootnotesNumberingFormat));
                }

                if (OpenXmlHelper.ShouldSerializeProperty(RadDocument.FootnotesNumberingRestartTypeProperty, docProperties))
                {
                    Writer.WriteWmlValue("numRestart", OpenXmlHelper.ConvertNumberingRestartTypeToString(docProperties.FootnotesNumberingRestartType));
                }
            }
            finally
            {
                Writer.WriteEndElement();
            }
        }

        /// <summary>
        /// Follows the footnote pattern for endnotePr, and also writes pos after numRestart when
        /// the position passes the check. For example, if only EndnotesFirstNumber qualifies, the
        /// output is an endnotePr with a single numStart child.
        /// </summary>
        private void ExportEndnotesProperties(DocumentProperties docProperties)
        {
            bool shouldSerializeProperties =
                OpenXmlHelper.ShouldSerializeProperty(RadDocument.EndnotesPositionProperty, docProperties) ||
                OpenXmlHelper.ShouldSerializeProperty(RadDocument.EndnotesFirstNumberProperty, docProperties) ||
                OpenXmlHelper.ShouldSerializeProperty(RadDocument.EndnotesNumberingFormatProperty, docProperties) ||
                OpenXmlHelper.ShouldSerializeProperty(RadDocument.EndnotesNumberingRestartTypeProperty, docProperties);

            if (!shouldSerializeProperties)
            {
                return;
            }

            Writer.WriteWmlStartElement("endnotePr");

            try
            {
                if (OpenXmlHelper.ShouldSerializeProperty(RadDocument.EndnotesFirstNumberProperty, docProperties))
                {
                    Writer.WriteWmlValue("numStart", docProperties.EndnotesFirstNumber);
                }

                if (OpenXmlHelper.ShouldSerializeProperty(RadDocument.EndnotesNumberingFormatProperty, docProperties))
                {
                    Writer.WriteWmlValue("numFmt", OpenXmlHelper.GetListNumberingFormat(docProperties.EndnotesNumberingFormat));
                }

                if (OpenXmlHelper.ShouldSerializeProperty(RadDocument.EndnotesNumberingRestartTypeProperty, docProperties))
                {
                    Writer.WriteWmlValue("numRestart", OpenXmlHelper.ConvertNumberingRestartTypeToString(docProperties.EndnotesNumberingRestartType));
                }

                if (OpenXmlHelper.ShouldSerializeProperty(RadDocument.EndnotesPositionProperty, docProperties))
                {
                    Writer.WriteWmlValue("pos", OpenXmlHelper.ConvertEndnotesPositionToString(docProperties.EndnotesPosition));
                }
            }
            finally
            {
                Writer.WriteEndElement();
            }
        }
    }
}
