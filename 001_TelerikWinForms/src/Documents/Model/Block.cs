/*
 * Abstract base for block-level elements: both margins default to 0 for subclasses to override,
 * and CleanEmptyFormattingSpan forwards the call to every Paragraph that EnumerateChildrenOfType
 * yields.
 */
using System.Runtime.CompilerServices;
using System.Windows.Markup;

namespace Telerik.WinForms.Documents.Model
{
[ContentProperty("Inlines")]
public abstract class Block : DocumentElement
{
  protected Block()
  {
  }

  internal virtual float LeftMargin {
    get { return 0; }
  }

  internal virtual float RightMargin {
    get { return 0; }
  }

  internal virtual void CleanEmptyFormattingSpan()
  {
    using (System.Collections.Generic.IEnumerator<Paragraph> enumerator = this.EnumerateChildrenOfType<Paragraph>().GetEnumerator()) {
      while (enumerator.MoveNext()) {
        Paragraph paragraph = enumerator.Current;
        paragraph.CleanEmptyFormattingSpan();
      }
    }
  }
}
}
