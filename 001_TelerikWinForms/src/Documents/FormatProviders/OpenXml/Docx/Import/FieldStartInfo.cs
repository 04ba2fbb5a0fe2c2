/*
 * Holds one field's start marker and two fragments. Content collects in the instruction fragment
 * first, and in the result fragment once IsInInstruction is cleared. CurrentFragment picks
 * whichever is active.
 */
using Telerik.WinForms.Documents.Model;

namespace Telerik.WinForms.Documents.FormatProviders.OpenXml.Docx.Import
{
    internal class FieldStartInfo
    {
        public FieldStartInfo()
        {
            this.InstructionFragment = new DocumentFragment();
            this.ResultFragment = new DocumentFragment();
            // A new field starts in its instruction part, so CurrentFragment returns
            // InstructionFragment until a caller sets this to false.
            this.IsInInstruction = true;
        }

        public AnnotationRangeStart FieldStart { get; set; }

        public DocumentFragment InstructionFragment { get; private set; }

        public DocumentFragment ResultFragment { get; private set; }

        public DocumentFragment CurrentFragment
        {
            get
            {
                if (this.IsInInstruction)
                {
                    return this.InstructionFragment;
                }

                return this.ResultFragment;
            }
        }

        public bool IsInInstruction { get; set; }
    }
}
