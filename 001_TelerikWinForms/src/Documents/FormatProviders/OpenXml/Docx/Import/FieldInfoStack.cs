/*
 * Stack of fields still open during import, with the innermost on top. It reports whether every
 * open field has passed its instruction part, and it returns the field's parent.
 */
using System.Collections.Generic;
using System.Linq;
using Telerik.WinForms.Documents.FormatProviders.OpenXml.Docx.Parsing;
using Telerik.WinForms.Documents.Model;

namespace Telerik.WinForms.Documents.FormatProviders.OpenXml.Docx.Import
{
    internal class FieldInfoStack : Stack<FieldStartInfo>
    {
        /// <summary>
        /// Returns true for an empty stack, because All over no items yields true.
        /// </summary>
        internal bool AreAllFieldsInResult
        {
            get
            {
                return this.All(f => !f.IsInInstruction);
            }
        }

        /// <summary>
        /// Returns the entry below the top and leaves the stack as it was. With fewer than two
        /// entries, Pop or Peek throws InvalidOperationException.
        /// </summary>
        internal FieldStartInfo DoublePeekFieldsStack()
        {
            FieldStartInfo current = this.Pop();
            FieldStartInfo parent = this.Peek();
            this.Push(current);

            return parent;
        }
    }
}
