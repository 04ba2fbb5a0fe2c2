/*
 * Wraps an XmlWriter in chainable methods that each return the same HtmlWriter, so elements,
 * attributes, text and comments can be emitted in one fluent sequence. WriteStartDocument emits
 * the XML declaration and an XHTML 1.0 Transitional doctype. AddAttribute has to follow StartTag
 * before any content, because XmlWriter accepts attributes only there. Text passes through
 * HtmlHelper.HtmlEncode and is then written raw, so XmlWriter does not escape it a second time.
 * Starting the document and closing any element flush the underlying writer.
 */
using System;
using System.Xml;

namespace Telerik.WinForms.Documents.FormatProviders.Html.Export
{
    internal class HtmlWriter
	{
		private readonly XmlWriter xmlWriter;

		public HtmlWriter(XmlWriter writer)
		{
			this.xmlWriter = writer;
		}

        private static readonly String NonBreakingSpace = "&nbsp;";
        /// <summary>
        /// Used for each tab: two non-breaking spaces, each followed by an ordinary space.
        /// </summary>
        private static readonly String NonBreakingTab = "&nbsp; &nbsp; ";
        private static readonly String Space = " ";
        private static readonly String Tab = "\t";

		public HtmlWriter WriteStartDocument()
		{
            this.xmlWriter.WriteStartDocument();
            this.xmlWriter.WriteDocType("html", "-//W3C//DTD XHTML 1.0 Transitional//EN", "http://www.w3.org/TR/xhtml1/DTD/xhtml1-transitional.dtd", null);
            this.xmlWriter.Flush();
            return this;
		}

		public HtmlWriter AddAttribute(String key, String value)
		{
			this.xmlWriter.WriteAttributeString(key, value);
			return this;
		}

		public HtmlWriter StartTag(string tagName)
		{
			this.xmlWriter.WriteStartElement(tagName);
			return this;
		}

        public HtmlWriter StartTag(string tagName, string ns)
        {
            this.xmlWriter.WriteStartElement(tagName, ns);
            return this;
        }

		/// <summary>
		/// WriteEndElement writes an element that has no content in self-closed form, such as
		/// "&lt;br /&gt;".
		/// </summary>
		public HtmlWriter EndTag()
		{
			this.xmlWriter.WriteEndElement();
            this.xmlWriter.Flush();
            return this;
		}
        
        /// <summary>
        /// WriteFullEndElement always writes a separate closing tag, even with no content, e.g.
        /// "&lt;td&gt;&lt;/td&gt;", for elements that must not self-close.
        /// </summary>
        public HtmlWriter EndTagNoSelfClose()
        {
            this.xmlWriter.WriteFullEndElement();
            this.xmlWriter.Flush();
            return this;
        }

		/// <summary>
		/// The text is written as it stands, so the caller must supply well-formed markup.
		/// </summary>
		public HtmlWriter WriteRawValue(String text)
		{
			this.xmlWriter.WriteRaw(text);
			return this;
		}

		public HtmlWriter WriteValue(String text)
		{
            this.xmlWriter.WriteRaw(HtmlHelper.HtmlEncode(text));
			return this;
		}

		public HtmlWriter WriteComment(String comment)
		{
            this.xmlWriter.WriteComment(comment);
			return this;
		}

		public HtmlWriter WriteSpanValue(String text)
		{
			String encodedText = HtmlHelper.HtmlEncode(text);

			// Runs after encoding, because encoding first would turn the ampersand of each
			// inserted "&nbsp;" into "&amp;".
			encodedText = ReplaceWhiteSpacesWithNBSpaces(encodedText);

            this.xmlWriter.WriteRaw(encodedText);
			return this;
		}

		private string ReplaceWhiteSpacesWithNBSpaces(string text)
		{
            // Each tab becomes two non-breaking spaces with normal spaces between, and each pair
            // of spaces keeps one breaking space, so a run of four spaces becomes two "&nbsp; "
            // pairs and still wraps.
            string result = text.Replace(Tab, NonBreakingTab).Replace(Space + Space, NonBreakingSpace + Space);
			// With three spaces, only the first pair is replaced, so "a   b" becomes "a&nbsp;  b".
			return result;
		}
	}
}
