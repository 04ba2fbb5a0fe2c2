using System;
using System.Collections.Generic;
using Telerik.WinForms.Documents.FormatProviders.Html.CSS;

namespace Telerik.WinForms.Documents.FormatProviders.Html
{
    /// <summary>
    /// Common shape for declarations kept as raw text or as parsed expressions, so both can stand
    /// in the same place.
    /// </summary>
    abstract class StyleClassPropertyDeclarationBase
    {
        public abstract string Name { get; }
        public abstract bool Important { get; }
        public abstract EvaluatorPropertyValueBase PropertyValue { get; set; }
        public abstract object NotParsedValueString { get; }
    }

    //This is the declaration which stores the string value for the property and requires a parse in order to be used.
    //It is used when building the style sheet tree where the declaration's value is just a string. This is done in order to not parse the value at this point. (due to performance)
    //This property declaration is replaced with one which can be processed by the CssEngine, depending on the selector which matches the element which the style is processed for.
    class StyleClassPropertyDeclaration : StyleClassPropertyDeclarationBase
    {
        string name;
        bool important;
        /// <summary>
        /// Always holds exactly one value when built with a value or after PropertyValue is set.
        /// </summary>
        List<EvaluatorPropertyValueBase> termValues = new List<EvaluatorPropertyValueBase>();

        /// <summary>
        /// Leaves the value list empty, so PropertyValue and NotParsedValueString throw until
        /// PropertyValue is set.
        /// </summary>
        public StyleClassPropertyDeclaration(string name)
        {
            this.name = name;
        }

        public StyleClassPropertyDeclaration(string name, object value)
        {
            this.name = name;
            this.termValues.Add(new EvaluatorPropertyValue(value));
        }

        public override string Name
        {
            get
            {
                return this.name;
            }
        }

        public override bool Important
        {
            get
            {
                return this.important;
            }
        }

        public void SetImportant(bool value)
        {
            this.important = value;
        }
        
        public override EvaluatorPropertyValueBase PropertyValue
        {
            get
            {
                // Only the first term is used.
                return this.termValues[0];
            }
            set
            {
                // Replaces the whole list with a single value instead of changing it in place.
                this.termValues = new List<EvaluatorPropertyValueBase>() { value };
            }
        }

        public override object NotParsedValueString
        {
            get
            {
                return this.termValues[0].Value;
            }
        }
    }

    //This is used after the StyleClassPropertyDeclaration is "instantiated" to a new object with a parsed structure.
    //It is used when applying the StyleDefinitionTree to an element, since at that point only the used selector is matched and all other should be ommited.
    class StyleClassPropertyParsedDeclaration : StyleClassPropertyDeclarationBase
    {
        /// <summary>
        /// Position of the term within the parsed expression; zero when the one-argument
        /// constructor is used.
        /// </summary>
        int termValueIndex;
        Declaration parsedDeclaration;
        IList<EvaluatorPropertyValueBase> termValues;

        public StyleClassPropertyParsedDeclaration(Declaration parsedDeclaration)
        {
            this.parsedDeclaration = parsedDeclaration;
        }

        public StyleClassPropertyParsedDeclaration(Declaration parsedDeclaration, int termValueIndex)
        {
            this.parsedDeclaration = parsedDeclaration;
            this.termValueIndex = termValueIndex;
        }

        public override bool Important
        {
            get
            {
                return this.parsedDeclaration.Important;
            }
        }

        public override string Name
        {
            get
            {
                return this.parsedDeclaration.Name;
            }
        }

        IList<EvaluatorPropertyValueBase> TermValues
        {
            get
            {
                // Built on first use, and each parsed term is wrapped once; later reads and a set
                // PropertyValue reuse the same list.
                if (this.termValues == null)
                {
                    this.termValues = new List<EvaluatorPropertyValueBase>();
                    foreach (var p in this.parsedDeclaration.Expression.PropertyValues)
                    {
                        termValues.Add(new EvaluatorPropertyValueParsed(p));
                    }
                }
                return this.termValues;
            }
        }

        public override EvaluatorPropertyValueBase PropertyValue
        {
            get
            {
                // Returns null rather than throwing when the expression has fewer terms than the
                // index.
                if (this.TermValues.Count > this.termValueIndex)
                {
                    return this.TermValues[this.termValueIndex];
                }
                return null;
            }
            set
            {
                if (this.TermValues.Count > this.termValueIndex)
                {
                    this.TermValues[this.termValueIndex] = value;
                }
                else throw new InvalidOperationException();
            }
        }

        public override object NotParsedValueString
        {
            get
            {
                // Rebuilds the text from the whole expression, not only the term at
                // termValueIndex.
                return this.parsedDeclaration.Expression.ToString();
            }
        }
    }
}
