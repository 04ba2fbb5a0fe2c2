/*
 * Turns parsed CSS declarations into a flat map from property name to declaration. It expands the
 * shorthands font, padding, margin, border, border-left/top/right/bottom, text-decoration and
 * background into longhand entries, and stores any other declaration under its own name.
 * AddDeclaration is the single entry point: the constructor and callers feed declarations through
 * it one at a time, and it routes each by name to a private expander. Every write uses the
 * dictionary indexer, so a later declaration or value for the same longhand replaces the earlier
 * one.
 */
using System;
using System.Collections.Generic;
using Telerik.WinForms.Documents.FormatProviders.Html.CSS;
using Telerik.WinForms.Documents.FormatProviders.Html.Import;

namespace Telerik.WinForms.Documents.FormatProviders.Html
{
    internal class CssDeclarationCollection
    {
        /// <summary>
        /// Keyed by longhand property name. A declaration of a name already present overwrites the
        /// entry rather than adding a second one.
        /// </summary>
        private readonly LowerCaseDictionary<StyleClassPropertyDeclarationBase> properties = new LowerCaseDictionary<StyleClassPropertyDeclarationBase>();

        /// <summary>
        /// Returns the live dictionary, not a copy, so entries added or removed through it change
        /// this collection and any bag that wraps it.
        /// </summary>
        public IDictionary<string, StyleClassPropertyDeclarationBase> Properties
        {
            get
            {
                return this.properties;
            }
        }
        
        public CssDeclarationCollection()
        {
        }

        /// <summary>
        /// Declarations are applied in sequence order, so for a repeated property the last one in
        /// the sequence wins.
        /// </summary>
        public CssDeclarationCollection(IEnumerable<Declaration> declarations)
        {
            foreach (Declaration declaration in declarations)
            {
                this.AddDeclaration(declaration);
            }
        }

        /// <summary>
        /// A collection with the same entries, which can then change without touching this one.
        /// </summary>
        public CssDeclarationCollection Clone()
        {
            CssDeclarationCollection clone = new CssDeclarationCollection();
            foreach (KeyValuePair<string, StyleClassPropertyDeclarationBase> property in this.properties)
            {
                // The declaration objects are shared with the clone and only the mapping is new.
                // Replacing an entry in one collection leaves the other alone, but mutating a
                // shared declaration object is seen by both.
                clone.properties[property.Key] = property.Value;
            }

            return clone;
        }

        public void AddDeclaration(Declaration declaration)
        {
            // Blank or malformed pieces of a style attribute parse to no declaration.
            if (declaration == null)
            {
                return;
            }

            // Names are compared ignoring case under the current culture. Each recognised
            // shorthand is expanded and then returns early, so no entry is ever stored under the
            // shorthand name itself.
            if (string.Compare(declaration.Name, "font", StringComparison.CurrentCultureIgnoreCase) == 0)
            {
                this.ParseFontShorthandProperty(declaration);
                return;
            }

            if (string.Compare(declaration.Name, "padding", StringComparison.CurrentCultureIgnoreCase) == 0)
            {
                this.ParsePaddingShorthandProperty(declaration);
                return;
            }

            if (string.Compare(declaration.Name, "margin", StringComparison.CurrentCultureIgnoreCase) == 0)
            {
                this.ParseMarginShorthandProperty(declaration);
                return;
            }

            if (string.Compare(declaration.Name, "border", StringComparison.CurrentCultureIgnoreCase) == 0)
            {
                this.ParseBorderShorthandProperty(declaration);
                return;
            }

            if (string.Compare(declaration.Name, "border-left", StringComparison.CurrentCultureIgnoreCase) == 0)
            {
                this.ParseBorderSideShorthandProperty(declaration, "left");
                return;
            }

            if (string.Compare(declaration.Name, "border-top", StringComparison.CurrentCultureIgnoreCase) == 0)
            {
                this.ParseBorderSideShorthandProperty(declaration, "top");
                return;
            }

            if (string.Compare(declaration.Name, "border-right", StringComparison.CurrentCultureIgnoreCase) == 0)
            {
                this.ParseBorderSideShorthandProperty(declaration, "right");
                return;
            }

            if (string.Compare(declaration.Name, "border-bottom", StringComparison.CurrentCultureIgnoreCase) == 0)
            {
                this.ParseBorderSideShorthandProperty(declaration, "bottom");
                return;
            }

            if (string.Compare(declaration.Name, "text-decoration", StringComparison.CurrentCultureIgnoreCase) == 0)
            {
                this.ParseTextDecorationProperty(declaration);
                return;
            }

            if (string.Compare(declaration.Name, "background", StringComparison.CurrentCultureIgnoreCase) == 0)
            {
                this.ParseBackgroundShorthandProperty(declaration);
                return;
            }

            // Anything not matched above, including longhands such as font-size or
            // border-left-width, is kept whole as a parsed declaration under its name as written.
            this.properties[declaration.Name] = new StyleClassPropertyParsedDeclaration(declaration);
        }

        /// <summary>
        /// Keeps only colour terms from the background shorthand; every other term is dropped. When
        /// there are several colour terms, each overwrites the previous one, so the last ends up in
        /// background-color.
        /// </summary>
        private void ParseBackgroundShorthandProperty(Declaration declaration)
        {
            const string backgroundColorPropertyName = "background-color";

            for (int i = 0; i < declaration.Expression.PropertyValues.Count; i++)
            {
                PropertyValue pv = declaration.Expression.PropertyValues[i];
                if (pv.IsColor)
                {
                    this.properties[backgroundColorPropertyName] = new StyleClassPropertyDeclaration(backgroundColorPropertyName)
                    {
                        PropertyValue = new EvaluatorPropertyValueParsed(pv)
                    };
                }
            }
        }

        /// <summary>
        /// Maps line-through and underline to two separate keys, so one declaration can set both:
        /// 'underline line-through' adds both entries. Other keywords add nothing and leave
        /// existing entries in place.
        /// </summary>
        private void ParseTextDecorationProperty(Declaration declaration)
        {
            for (int i = 0; i < declaration.Expression.PropertyValues.Count; i++)
            {
                PropertyValue pv = declaration.Expression.PropertyValues[i];
                if (string.Compare(pv.Value, "line-through", StringComparison.CurrentCultureIgnoreCase) == 0)
                {
                    this.properties["text-decoration-strikethrough"] = new StyleClassPropertyDeclaration("text-decoration-strikethrough", "line-through");
                }
                else if (string.Compare(pv.Value, "underline", StringComparison.CurrentCultureIgnoreCase) == 0)
                {
                    this.properties["text-decoration-underline"] = new StyleClassPropertyDeclaration("text-decoration-underline", Telerik.WinForms.Documents.UI.TextDecorations.DecorationProviders.UnderlineTypes.Line);
                }
            }
        }

        /// <summary>
        /// Assigns values to sides purely by position: the first goes to padding-top, then right,
        /// bottom and left. The counter always equals i + 1. A value whose Unit is null still uses
        /// up its slot but writes nothing, so with two values where only the second has a unit,
        /// only padding-right is written.
        /// </summary>
        private void ParsePaddingShorthandProperty(Declaration declaration)
        {
            string[] shorthandProperties = new string[] { "padding-top", "padding-right", "padding-bottom", "padding-left" };
            int propertyCounter = 0;
            for (int i = 0; i < declaration.Expression.PropertyValues.Count; i++)
            {
                PropertyValue pv = declaration.Expression.PropertyValues[i];
                propertyCounter++;
                if (pv.Unit != null)
                {
                    string sideProperty = shorthandProperties[propertyCounter - 1];
                    this.properties[sideProperty] = new StyleClassPropertyDeclaration(sideProperty)
                    {
                        PropertyValue = new EvaluatorPropertyValueParsed(pv)
                    };
                }
            }
        }

        /// <summary>
        /// Uses the same positional mapping as padding: value i goes to margin-top, -right, -bottom
        /// or -left in that order. Values without a unit are skipped without shifting the later
        /// ones.
        /// </summary>
        private void ParseMarginShorthandProperty(Declaration declaration)
        {
            string[] shorthandProperties = new string[] { "margin-top", "margin-right", "margin-bottom", "margin-left" };
            int propertyCounter = 0;
            for (int i = 0; i < declaration.Expression.PropertyValues.Count; i++)
            {
                PropertyValue pv = declaration.Expression.PropertyValues[i];
                propertyCounter++;
                if (pv.Unit != null)
                {
                    string sideProperty = shorthandProperties[propertyCounter-1];
                    this.properties[sideProperty] = new StyleClassPropertyDeclaration(sideProperty)
                    {
                        PropertyValue = new EvaluatorPropertyValueParsed(pv)
                    };
                }
            }
        }
        
        /// <summary>
        /// Builds single-name groups for one side, in the width, style and colour order that
        /// ParseBorderShorthandPropertyProcessor indexes as 0, 1 and 2.
        /// </summary>
        private void ParseBorderSideShorthandProperty(Declaration declaration, string side)
        {
            string[][] propertyOrder = new string[][]
            {
                new string[]
                {
                    "border-" + side + "-width"
                },
                new string[]
                {
                    "border-" + side+ "-style"
                },
                new string[]
                {
                    "border-" + side+ "-color"
                }
            };
            
            this.ParseBorderShorthandPropertyProcessor(declaration, propertyOrder);
        }

        /// <summary>
        /// Each group lists six edges, including insidehorizontal and insidevertical, so one
        /// 'border' declaration writes the width, style or colour to all six at once.
        /// </summary>
        private void ParseBorderShorthandProperty(Declaration declaration)
        {
            string[][] propertyOrder = new string[][]
            {
                new string[]
                {
                    "border-left-width",
                    "border-top-width",
                    "border-right-width",
                    "border-bottom-width",
                    "border-insidehorizontal-width",
                    "border-insidevertical-width",
                },
                new string[]
                {
                    "border-left-style",
                    "border-top-style",
                    "border-right-style",
                    "border-bottom-style",
                    "border-insidehorizontal-style",
                    "border-insidevertical-style",
                },
                new string[]
                {
                    "border-left-color",
                    "border-top-color",
                    "border-right-color",
                    "border-bottom-color",
                    "border-insidehorizontal-color",
                    "border-insidevertical-color",
                }
            };
            
            this.ParseBorderShorthandPropertyProcessor(declaration, propertyOrder);
        }
        
        /// <summary>
        /// Classifies each term by its content rather than its position, so 'red 1px solid' and
        /// '1px solid red' give the same result. propertyOrder[0] holds width names, [1] style
        /// names and [2] colour names. The checks run in order: colour first, then number, then
        /// border style keyword. A term matching none of them is ignored.
        /// </summary>
        private void ParseBorderShorthandPropertyProcessor(Declaration declaration, string[][] propertyOrder)
        {
            for (int i = 0; i < declaration.Expression.PropertyValues.Count; i++)
            {
                PropertyValue pv = declaration.Expression.PropertyValues[i];
                if (pv.IsColor)
                {
                    foreach (string propertyName in propertyOrder[2])
                    {
                        this.properties[propertyName] = new StyleClassPropertyDeclaration(propertyName)
                        {
                            PropertyValue = new EvaluatorPropertyValueParsed(pv)
                        };
                    }
                    continue;
                }

                if (pv.Type == PropertyValueType.Number)
                {
                    // A bare number such as 1 is treated as pixels. This sets Unit on the parsed
                    // term itself, so any other holder of that PropertyValue sees the change.
                    if (!pv.Unit.HasValue)
                    {
                        pv.Unit = Unit.PX;
                    }

                    foreach (string propertyName in propertyOrder[0])
                    {
                        this.properties[propertyName] = new StyleClassPropertyDeclaration(propertyName)
                        {
                            PropertyValue = new EvaluatorPropertyValueParsed(pv)
                        };
                    }
                    continue;
                }
                
                // A null result from the converter means the term is not a recognised border
                // style, and nothing is written for it.
                Telerik.WinForms.Documents.Model.BorderStyle? borderStyle = HtmlDocumentImporter.ConvertToBorderStyle(pv.Value);
                if (borderStyle != null)
                {
                    foreach (string propertyName in propertyOrder[1])
                    {
                        this.properties[propertyName] = new StyleClassPropertyDeclaration(propertyName, borderStyle.Value);
                    }
                }
            }
        }

        /// <summary>
        /// Walks the terms with a slot counter that only moves forward through font-style,
        /// font-variant, font-weight, font-size, line-height and font-family. A term is offered to
        /// the current slot; if it fits, it is stored and the loop moves on. Otherwise the same
        /// term falls through to the following slots in the same pass. Trace for 'italic bold 12px
        /// Arial', assuming the converters accept italic and bold and 12px parses with a unit:
        /// italic fills slot 0; bold passes variant and fills weight; 12px fills font-size; Arial
        /// has no unit, so it passes line-height and becomes font-family.
        /// </summary>
        private void ParseFontShorthandProperty(Declaration declaration)
        {
            string[] shorthandProperties = new string[] { "font-style", "font-variant", "font-weight", "font-size", "line-height", "font-family" };

            int propertyCounter = 0;
            for (int i = 0; i < declaration.Expression.PropertyValues.Count; i++)
            {
                PropertyValue pv = declaration.Expression.PropertyValues[i];
                if (propertyCounter == 0)
                {
                    propertyCounter++;
                    Telerik.WinControls.RichTextEditor.UI.FontStyle? fontStyle = HtmlDocumentImporter.ConvertToFontStyle(pv.Value);
                    if (fontStyle.HasValue)
                    {
                        this.properties[shorthandProperties[propertyCounter - 1]] = new StyleClassPropertyDeclaration(shorthandProperties[propertyCounter - 1], fontStyle.Value);
                        continue;
                    }
                }

                // Parse and ignore font-variant
                if (propertyCounter == 1)
                {
                    // Only the counter moves here. No term is consumed, so the term being checked
                    // goes straight on to the weight slot.
                    propertyCounter++;
                }
            
                if (propertyCounter == 2)
                {
                    propertyCounter++;
                    Telerik.WinControls.RichTextEditor.UI.FontWeight? weight = HtmlDocumentImporter.ConvertToFontWeight(pv.Value);
                    if (weight.HasValue)
                    {
                        this.properties[shorthandProperties[propertyCounter - 1]] = new StyleClassPropertyDeclaration(shorthandProperties[propertyCounter - 1], weight.Value);
                        continue;
                    }
                }
                
                if (propertyCounter == 3)
                {
                    propertyCounter++;
                    // Only a term with a unit can be the size. Otherwise the size slot is passed
                    // over for good, and the term is tried as line-height and then family.
                    if (pv.Unit != null)
                    {
                        this.properties[shorthandProperties[propertyCounter - 1]] = new StyleClassPropertyDeclaration(shorthandProperties[propertyCounter - 1])
                        {
                            PropertyValue = new EvaluatorPropertyValueParsed(pv)
                        };
                        continue;
                    }
                }
                
                // Parse and ignore line-height
                if (propertyCounter == 4)
                {
                    propertyCounter++;
                    // A term with a unit is consumed here and dropped; a term without one falls
                    // through to the family slot.
                    if (pv.Unit != null)
                    {
                        continue;
                    }
                }

                if (propertyCounter == 5)
                {
                    propertyCounter++;
                    // Only the first term to reach slot 5 becomes the family; any later term finds
                    // every slot already used.
                    if (declaration.Expression.PropertyValues[i].Value != null)
                    {
                        this.properties[shorthandProperties[propertyCounter - 1]] = new StyleClassPropertyDeclaration(shorthandProperties[propertyCounter - 1], pv.Value);
                        continue;
                    }
                }

                // Reached when all slots are used or when a term fell through every remaining
                // slot. Any such term with a unit stores the whole font declaration under
                // font-size, replacing a value set above.
                if (declaration.Expression.PropertyValues[i].Unit != null)
                {
                    this.properties["font-size"] = new StyleClassPropertyParsedDeclaration(declaration);
                }
            }
        }
    }
}
