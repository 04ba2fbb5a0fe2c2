/*
 * Resolves CSS property values for HTML nodes during import, using a stack of style bags that
 * mirrors how the elements nest. For each element, PushNewNodeBegin records the node's class-based
 * paragraph and character styles and pushes a sentinel. PushNodeStyle then matches the registered
 * rule sets against the node and pushes their declarations, followed by the inline and attribute
 * declarations. Pop discards everything down to the sentinel. Lookups walk the stack from the
 * newest bag down, so later and higher-priority declarations win. Selectors with several parts are
 * matched across ancestors by remembering partial matches per rule set, together with the depth
 * where each occurred.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using Telerik.WinForms.Documents.FormatProviders.Html.CSS;
using Telerik.WinForms.Documents.FormatProviders.Html.Import;
using Telerik.WinForms.Documents.FormatProviders.Html.Import.CssEngine;
using Telerik.WinForms.Documents.FormatProviders.Html.Parsing.Dom;
using Telerik.WinForms.Documents.Model.Styles;

namespace Telerik.WinForms.Documents.FormatProviders.Html
{
    /// <summary>
    /// The constructor puts a DefaultStyleBag at the bottom of the bag stack. It sits below every
    /// sentinel pushed later, so Pop calls stop before reaching it and it serves as the final
    /// fallback in lookups.
    /// </summary>
    internal class StyleEvaluator
    {
        /// <summary>
        /// Nesting depth of the current element. PushNodeStyle raises it and Pop lowers it. Partial
        /// selector matches store it so they can be dropped when their element closes.
        /// </summary>
        private int depthIndex = 0;

        public IEnumerable<RuleSet> RuleSets
        {
            get
            {
                return this.ruleSets;
            }
        }

        /// <summary>
        /// Maps each registered selector to its StyleSet. It is used to tell whether an evaluated
        /// value came from one of an element's own styles.
        /// </summary>
        private Dictionary<Selector, StyleSet> slectorsToStyles = new Dictionary<Selector, StyleSet>();
        /// <summary>
        /// Maps a class name to its StyleSet; a later registration for the same name replaces the
        /// earlier one.
        /// </summary>
        private Dictionary<string, StyleSet> classNamesToStyles = new Dictionary<string, StyleSet>();

        /// <summary>
        /// Declaration bags with the newest on top; SentinelStyleBag entries mark where each
        /// element's bags begin.
        /// </summary>
        private Stack<ElementStyleBag> styleBagStack = new Stack<ElementStyleBag>();
        private List<RuleSet> ruleSets = new List<RuleSet>();
        /// <summary>
        /// For each rule set, the partial selector matches found at ancestor elements, in the order
        /// they were found. Only the last entry is consulted when matching a new node.
        /// </summary>
        private Dictionary<RuleSet, LinkedList<MatchedSelectorIndex>> matchedSelectorsList = new Dictionary<RuleSet, LinkedList<MatchedSelectorIndex>>();
        /// <summary>
        /// One entry per open element, holding its resolved class styles; the top entry is the
        /// current element.
        /// </summary>
        private Stack<NodeClassInfo> nodeClassInfos = new Stack<NodeClassInfo>();

        public StyleEvaluator(bool useDefaultStylesheetForFontProperties)
        {
            this.PushStyleNodeValue(new DefaultStyleBag(useDefaultStylesheetForFontProperties));
        }

        /// <summary>
        /// Records that part partIndex of selector selectorIndex in ruleSet matched at the current
        /// depth, and creates the rule set's list on first use.
        /// </summary>
        public void PushSelectorMatch(RuleSet ruleSet, int selectorIndex, int partIndex)
        {
            LinkedList<MatchedSelectorIndex> list = this.matchedSelectorsList.GetValueOrNull(ruleSet);
            if (list == null)
            {
                this.matchedSelectorsList[ruleSet] = new LinkedList<MatchedSelectorIndex>();
            }

            this.matchedSelectorsList[ruleSet].AddLast(new MatchedSelectorIndex(this.depthIndex, selectorIndex, partIndex));
        }

        /// <summary>
        /// Matches every registered rule set against the node and pushes the declarations of full
        /// matches, ordered by priority. It then pushes the node's style attribute and its other
        /// attributes as inline declarations. Those end up above the rule declarations, so they win
        /// lookups.
        /// </summary>
        public void PushNodeStyle(INode parentNode)
        {
            this.depthIndex++;

            List<StyleMatch> matching = new List<StyleMatch>();

            string classAttributeValue = parentNode.GetAttributeValue("class");
            // Without a class attribute the list holds one empty string and classAttributeValue
            // stays null, which makes MatchSelectorPart skip its class test.
            string[] nodeClassList = new[] { string.Empty };
            if (classAttributeValue != null)
            {
                nodeClassList = classAttributeValue.Split(new[] { ' ' }, StringSplitOptions.RemoveEmptyEntries);
            }

            foreach (RuleSet ruleSet in ruleSets)
            {
                int selectorIndex = 0;
                // Counts matched parts across all selectors of this rule set and scales each
                // part's weight, so a part matched later weighs more.
                int matchedPartNum = 1;
                StyleMatch matchedClassRule = null;
                MatchedSelectorIndex matchedSelectors = null;
                var matchedSelectorList = this.matchedSelectorsList.GetValueOrNull(ruleSet);
                if (matchedSelectorList != null && matchedSelectorList.Last != null)
                {
                    matchedSelectors = matchedSelectorList.Last.Value;
                }

                // One StyleMatch is shared by all selectors of the rule set, so its priority is
                // the highest weight any of them reached.
                matchedClassRule = new StyleMatch(ruleSet);

                foreach (var selector in ruleSet.Selectors)
                {
                    int selectorPartIndex = 0;
                    bool match = false;

                    foreach (SelectorPart part in selector.SelectorParts)
                    {
                        // Parts up to the recorded PartIndex, already matched at an ancestor, are
                        // skipped. Example for "div p": at the div node, part 0 matches and is
                        // recorded with PartIndex 0. At the child p node, part 0 is skipped,
                        // selectorPartIndex becomes 1, and part 1 is tested.
                        if (matchedSelectors != null && matchedSelectors.SelectorIndex == selectorIndex && matchedSelectors.PartIndex >= selectorPartIndex)
                        {
                            selectorPartIndex++;
                        }
                        else
                        {
                            // At most one new part is matched per node, plus its Child tested
                            // against the same node; the loop breaks right after.
                            match = MatchSelectorPart(part, parentNode, classAttributeValue, nodeClassList, matchedPartNum, ref matchedClassRule);

                            if (!match)
                            {
                                break;
                            }

                            matchedPartNum++;
                            if (part.Child == null)
                            {
                                break;
                            }
                            else
                            {
                                match = MatchSelectorPart(part.Child, parentNode, classAttributeValue, nodeClassList, matchedPartNum, ref matchedClassRule);
                                if (!match)
                                {
                                    break;
                                }

                                matchedPartNum++;
                                break;
                            }
                        }
                    }

                    if (match)
                    {
                        // A full match requires the matched part to be the selector's last part.
                        // Otherwise the partial match is recorded so descendants can continue from
                        // it.
                        if (selectorPartIndex == selector.SelectorParts.Count - 1)
                        {
                            matchedClassRule.Selector = selector;
                            matching.Add(matchedClassRule);
                        }
                        else
                        {
                            this.PushSelectorMatch(ruleSet, selectorIndex, selectorPartIndex);
                        }
                    }

                    selectorIndex++;
                }
            }

            // The ascending sort pushes the highest priority last, so its declarations lie on top
            // and are found first in lookups.
            matching.Sort((pair1, pair2) => Comparer<int>.Default.Compare(pair1.Priority, pair2.Priority));
            foreach (StyleMatch match in matching)
            {
                foreach (var declaration in match.Value.Declarations)
                {
                    var styleBag = new ElementStyleBag(DeclarationOrigin.UserStylesheet, parentNode, declaration, match.Selector);
                    this.styleBagStack.Push(styleBag);
                }
            }


            // Each attribute with a non-empty name and value becomes an inline bag. The style
            // attribute's text is used as is; any other attribute becomes "name: value", so
            // width="100" becomes "width: 100".
            for (int i = 0; i < parentNode.Attributes.Length; i++)
            {
                var attribute = parentNode.Attributes.Item(i);
                if (!string.IsNullOrEmpty(attribute.NodeName) && !string.IsNullOrEmpty(attribute.NodeValue))
                {
                    if (attribute.NodeName == "style")
                    {
                        this.PushNodeStyle(parentNode, attribute.NodeValue);
                    }
                    else
                    {
                        this.PushNodeStyle(parentNode, attribute.NodeName + ": " + attribute.NodeValue);
                    }
                }
            }
        }

        /// <summary>
        /// Tests one selector part against the node and raises the match priority on success. Only
        /// the first set field among Class, ID, ElementName, Pseudo and Attribute is tested. A
        /// class part falls through to the later branches when the node has no class attribute.
        /// Weights are multiplied by matchedPartNum: class (list index + 100), ID 1000, element 10,
        /// pseudo 10, attribute with operator 1000.
        /// </summary>
        private static bool MatchSelectorPart(SelectorPart part, INode currentNode, string nodeClassValue, string[] nodeClassList, int matchedPartNum, ref StyleMatch matchedClassRule)
        {
            bool match = false;
            if (!string.IsNullOrEmpty(part.Class) && nodeClassValue != null)
            {
                for (int i = 0; i < nodeClassList.Length; i++)
                {
                    var nodeClassName = nodeClassList[i];
                    if (part.Class == nodeClassName)
                    {
                        // Example: the class at index 1, matched as the second part, gives (1 +
                        // 100) * 2 = 202; UpdatePriority keeps the larger of this and the current
                        // priority.
                        matchedClassRule.UpdatePriority((i + 100) * matchedPartNum);
                        match = true;
                        break;
                    }
                }
            }
            else if (!string.IsNullOrEmpty(part.ID))
            {
                var idValue = currentNode.GetAttributeValue("id");
                if (part.ID == idValue)
                {
                    matchedClassRule.UpdatePriority(1000 * matchedPartNum);
                    match = true;
                }
            }
            else if (!string.IsNullOrEmpty(part.ElementName))
            {
                var nodeName = currentNode.NodeName;
                if (part.ElementName == nodeName)
                {
                    matchedClassRule.UpdatePriority(10 * matchedPartNum);
                    match = true;
                }
            }
            else if (part.Pseudo != null)
            {
                // The "link" pseudo-class matches without looking at the node; any other
                // pseudo-class does not match here.
                if (part.Pseudo == "link")
                {
                    matchedClassRule.UpdatePriority(10 * matchedPartNum);
                    match = true;
                }
            }
            else if (part.Attribute != null)
            {
                var attributeValue = currentNode.GetAttributeValue(part.Attribute.Operand);
                // With no operator, the attribute's presence is enough, and the priority is left
                // unchanged.
                if (!part.Attribute.Operator.HasValue)
                {
                    match = attributeValue != null;
                }
                else if (!string.IsNullOrEmpty(attributeValue))
                {
                    // Reached only when the attribute value is non-empty, so a missing or empty
                    // value never matches a part that has an operator.
                    switch (part.Attribute.Operator.Value)
                    {
                        case AttributeOperator.Equals:
                            if (attributeValue == part.Attribute.Value)
                            {
                                match = true;
                            }

                            break;
                        case AttributeOperator.InList:
                            break;
                        case AttributeOperator.Hyphenated:
                            break;
                        case AttributeOperator.EndsWith:
                            if (attributeValue.EndsWith(part.Attribute.Value))
                            {
                                match = true;
                            }

                            break;
                        case AttributeOperator.BeginsWith:
                            if (attributeValue.StartsWith(part.Attribute.Value))
                            {
                                match = true;
                            }

                            break;
                        case AttributeOperator.Contains:
                            if (attributeValue.Contains(part.Attribute.Value))
                            {
                                match = true;
                            }

                            break;
                    }

                    if (match)
                    {
                        matchedClassRule.UpdatePriority(1000 * matchedPartNum);
                    }
                }
            }

            return match;
        }

        /// <summary>
        /// Pushes one inline-origin bag for the node, built from raw declaration text.
        /// </summary>
        private void PushNodeStyle(INode node, string styleNodeValue)
        {
            var styleBag = new ElementStyleBag(DeclarationOrigin.InlineStyle, node, styleNodeValue);
            this.styleBagStack.Push(styleBag);
        }

        /// <summary>
        /// Pushes an externally built bag on top of the stack, where lookups see it first.
        /// </summary>
        public void PushStyleNodeValue(ElementStyleBag node)
        {
            this.styleBagStack.Push(node);
        }

        /// <summary>
        /// Marker bag pushed at each element start; lookups skip it, and Pop removes bags down to
        /// and including it.
        /// </summary>
        private class SentinelStyleBag : ElementStyleBag
        {
            public SentinelStyleBag()
                : base(null)
            {
            }
        }

        /// <summary>
        /// Opens an element. It resolves the node's class paragraph style if the node is a
        /// paragraph, and its character style if it can contain text. It then pushes the info and a
        /// sentinel. Pop undoes one call.
        /// </summary>
        public void PushNewNodeBegin(INode node)
        {
            NodeClassInfo info = new NodeClassInfo(node);

            if (HtmlDocumentImporter.NodeIsParagraph(node))
            {
                this.FillParagrahStyleForNode(info);
            }

            if (HtmlDocumentImporter.NodeCanContainText(node))
            {
                this.FillCharacterStyleForNode(info);
            }

            // A content node with no class character style takes its parent element's character
            // style, so character styles carry into nested content.
            if (info.CharacterStyle == null && HtmlDocumentImporter.NodeIsContentNode(node) && this.nodeClassInfos.Count > 0)
            {
                info.CharacterStyle = this.nodeClassInfos.Peek().CharacterStyle;
            }

            this.nodeClassInfos.Push(info);

            this.styleBagStack.Push((ElementStyleBag)new SentinelStyleBag());
        }

        private void FillCharacterStyleForNode(NodeClassInfo info)
        {
            info.CharacterStyle = this.GetStyleFromNodeAndType(info, StyleType.Character);
        }

        private void FillParagrahStyleForNode(NodeClassInfo info)
        {
            info.ParagraphStyle = this.GetStyleFromNodeAndType(info, StyleType.Paragraph);
        }

        /// <summary>
        /// Returns the style of the given type from the last class in the node's class attribute
        /// that has one registered, or null. Example: class="a b" with both names registered gives
        /// b's style; unregistered names are skipped.
        /// </summary>
        private StyleDefinition GetStyleFromNodeAndType(NodeClassInfo info, StyleType styleType)
        {
            string attributeValue = info.Node.GetAttributeValue("class");
            if (string.IsNullOrEmpty(attributeValue))
            {
                return null;
            }

            var nodeClassList = attributeValue.Split(new[] { ' ' }, StringSplitOptions.RemoveEmptyEntries);

            var matchingStyles = new List<StyleDefinition>();

            foreach (var className in nodeClassList)
            {
                var styleSet = this.classNamesToStyles.GetValueOrNull(className);
                if (styleSet != null)
                {
                    var style = styleSet.GetStyleForType(styleType);
                    if (style != null)
                    {
                        matchingStyles.Add(style);
                    }
                }
            }

            if (matchingStyles.Count > 0)
            {
                return matchingStyles[matchingStyles.Count - 1];
            }

            return null;
        }

        /// <summary>
        /// Closes the current element. It drops the element's info, pops bags down to and including
        /// the nearest sentinel, and lowers the depth. It then discards partial selector matches
        /// recorded deeper than the new depth and removes rule sets left with none.
        /// </summary>
        public void Pop()
        {
            this.nodeClassInfos.Pop();

            SentinelStyleBag styleBag = null;

            while (styleBag == null)
            {
                styleBag = this.styleBagStack.Pop() as SentinelStyleBag;
            }
            this.depthIndex--;

            // Keys are collected and removed after the loop because a dictionary cannot be changed
            // while it is enumerated.
            List<RuleSet> toRemove = new List<RuleSet>();
            foreach (var pair in this.matchedSelectorsList)
            {
                var list = pair.Value;
                // ToList copies the matches first, so removing them from the linked list does not
                // disturb the enumeration.
                foreach (MatchedSelectorIndex match in list.Where(matchItem => matchItem.DepthIndex > this.depthIndex).ToList())
                {
                    pair.Value.Remove(match);
                }

                if (pair.Value.Count == 0)
                {
                    toRemove.Add(pair.Key);
                }
            }

            foreach (RuleSet source in toRemove)
            {
                this.matchedSelectorsList.Remove(source);
            }
        }

        public void RegisterRuleSet(RuleSet ruleSet)
        {
            this.ruleSets.Add(ruleSet);
        }

        /// <summary>
        /// Evaluates with a starting value of 1 for unit conversion.
        /// </summary>
        public bool EvaluatePropertyValue(INode node, string propertyName, bool isPropertyInheriting, out PropertyEvaluationResult value, IEnumerable<string> disregarderdDefaultProperties = null)
        {
            return this.EvaluateNumericPropertyValue(node, propertyName, 1, isPropertyInheriting, out value, disregarderdDefaultProperties);
        }

        /// <summary>
        /// Walks the bag stack from top to bottom and stops at the first usable declaration of
        /// propertyName. Non-inheriting properties accept only bags that target forNode. "inherit"
        /// values are skipped so an older bag supplies the value. Colors and "grey" become Color
        /// values, font-family keeps its unparsed text, unitless values are returned as is, and
        /// values with units go through HtmlDocumentImporter.ConvertUnit.
        /// </summary>
        public bool EvaluateNumericPropertyValue(INode forNode, string propertyName, double currentValue, bool isPropertyInheriting, out PropertyEvaluationResult result, IEnumerable<string> disregarderdDefaultProperties = null)
        {
            bool retVal = false;
            result = new PropertyEvaluationResult();
            ElementStyleBag styleBag = null;
            foreach (var bag in this.styleBagStack)
            {
                if (bag is SentinelStyleBag)
                {
                    continue;
                }

                if (disregarderdDefaultProperties != null)
                {
                    // Lets callers ignore the default stylesheet for the listed properties.
                    if (bag is DefaultStyleBag && disregarderdDefaultProperties.Contains(propertyName))
                    {
                        continue;
                    }
                }

                // Set before the checks below, so SourceSelector comes from the bag where the loop
                // stopped or the last bag it visited.
                styleBag = bag;

                var propValue = bag.Properties.GetValueOrNull(propertyName);
                if (propValue != null && propValue.PropertyValue != null)
                {
                    if (!isPropertyInheriting && bag.TargetNode != forNode)
                    {
                        continue;
                    }

                    if (propValue.PropertyValue.Value as string == "inherit")
                    {
                        continue;
                    }

                    if (propValue.PropertyValue.Value as string == "grey")
                    {
                        result.Value = Color.Gray;
                        retVal = true;
                        break;
                    }
                    else if (propValue.PropertyValue.IsColor)
                    {
                        result.Value = propValue.PropertyValue.ToColor();
                        retVal = true;
                        break;
                    }

                    if (propertyName == "font-family")
                    {
                        result.Value = propValue.NotParsedValueString;
                        retVal = true;
                        break;
                    }

                    if (!propValue.PropertyValue.Unit.HasValue)
                    {
                        result.Value = propValue.PropertyValue.Value;
                        retVal = true;
                        break;
                    }

                    // ConvertUnit updates currentValue in place. When it reports the conversion as
                    // not completed, the loop keeps going and older bags continue from the
                    // converted value, while the result already holds it as a fallback.
                    bool completed = HtmlDocumentImporter.ConvertUnit(propValue.PropertyValue.Unit.Value, (string)propValue.PropertyValue.Value, ref currentValue);
                    result.Value = currentValue;
                    result.Unit = propValue.PropertyValue.Unit;
                    retVal = true;

                    if (completed)
                    {
                        break;
                    }
                }
            }

            if (retVal)
            {
                result.SourceSelector = styleBag.SourceSelector;
            }

            return retVal;
        }

        /// <summary>
        /// Works like EvaluateNumericPropertyValue, but reports no value when the winning
        /// declaration's selector is registered for a StyleSet that contains one of elementStyles,
        /// compared by reference.
        /// </summary>
        public bool EvaluatePropertyValueOfElementWithStyle(INode node, string propertyName, List<StyleDefinition> elementStyles, bool isPropertyInheriting, out PropertyEvaluationResult evalResult, IEnumerable<string> disregarderdDefaultProperties = null)
        {
            var hasResult = this.EvaluateNumericPropertyValue(node, propertyName, 1, isPropertyInheriting, out evalResult, disregarderdDefaultProperties);
            if (hasResult)
            {
                StyleSet styleSetFromSelector;
                if (elementStyles != null && evalResult.SourceSelector != null && this.slectorsToStyles.TryGetValue(evalResult.SourceSelector, out styleSetFromSelector))
                {
                    if (elementStyles.Any(elementStyle => styleSetFromSelector.Styles.Any(styleSetStyle => (object)elementStyle == (object)styleSetStyle)))
                    {
                        return false;
                    }
                }

                return true;
            }

            return false;
        }

        /// <summary>
        /// Evaluates a property straight from a declaration collection, without the bag stack or
        /// any selector. For a value with a unit, it returns false when ConvertUnit reports the
        /// conversion as not completed, though Value and Unit are still filled.
        /// </summary>
        public bool EvaluatePropertyValue(CssDeclarationCollection cssDecalrations, string propertyName, out PropertyEvaluationResult result)
        {
            result = new PropertyEvaluationResult();

            bool retVal = false;
            StyleClassPropertyDeclarationBase val;
            if (cssDecalrations.Properties.TryGetValue(propertyName, out val))
            {
                retVal = true;
                result.SourceSelector = null;

                if (val.PropertyValue.Value as string == "grey")
                {
                    result.Value = Color.Gray;
                }
                else if (val.PropertyValue.IsColor)
                {
                    result.Value = val.PropertyValue.ToColor();
                }
                else
                {
                    result.Value = val.PropertyValue.Value;
                    if (propertyName == "font-family")
                    {
                        result.Value = val.NotParsedValueString;
                    }
                    else
                    {
                        if (!val.PropertyValue.Unit.HasValue)
                        {
                            result.Value = val.PropertyValue.Value;
                        }
                        else
                        {
                            double currentValue = 1;
                            retVal = HtmlDocumentImporter.ConvertUnit(val.PropertyValue.Unit.Value, (string)val.PropertyValue.Value, ref currentValue);
                            result.Value = currentValue;
                            result.Unit = val.PropertyValue.Unit;
                        }
                    }
                }
            }

            return retVal;
        }

        /// <summary>
        /// Registers a style set under both its selector and its class name; a repeated key
        /// overwrites the earlier entry.
        /// </summary>
        public void RegisterStyleDefinition(string className, Selector selector, StyleSet styleSet)
        {
            this.slectorsToStyles[selector] = styleSet;
            this.classNamesToStyles[className] = styleSet;
        }

        /// <summary>
        /// Peeks at the open element's info, so it needs at least one PushNewNodeBegin still open;
        /// Stack.Peek throws InvalidOperationException on an empty stack.
        /// </summary>
        public StyleDefinition GetCurrentCharacterStyle()
        {
            return this.nodeClassInfos.Peek().CharacterStyle;
        }

        public StyleDefinition GetCurrentParagraphStyle()
        {
            return this.nodeClassInfos.Peek().ParagraphStyle;
        }
    }

    /// <summary>
    /// Pairs a matched rule set with a priority and the selector that completed the match; the
    /// priority starts at 0 and only rises.
    /// </summary>
    internal class StyleMatch
    {
        public StyleMatch(int priority, RuleSet value)
        {
            this.Priority = priority;
            this.Value = value;
        }

        public StyleMatch(RuleSet value)
        {
            this.Value = value;
        }

        public int Priority { get; set; }

        public RuleSet Value { get; set; }

        public Selector Selector { get; set; }

        /// <summary>
        /// Keeps the maximum, so the weights of several matched parts are not summed.
        /// </summary>
        public void UpdatePriority(int newPriority)
        {
            this.Priority = Math.Max(this.Priority, newPriority);
        }
    }
}
