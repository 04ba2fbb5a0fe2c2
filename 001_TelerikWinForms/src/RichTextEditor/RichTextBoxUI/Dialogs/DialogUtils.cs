using System;
using System.Linq;
using System.Windows.Forms;

namespace Telerik.WinForms.RichTextEditor.RichTextBoxUI.Dialogs
{
    /// <summary>Helpers for the editor's dialogs.</summary>
    public static class DialogUtils
    {
        /// <summary>
        /// Mirrors the controls of a container for right-to-left: each control's left edge becomes
        /// its distance from the container's right edge (anchors to the left become anchors to the
        /// right), optionally through nested containers. Controls of the excluded types (and their
        /// children) are left as they are.
        /// </summary>
        public static void RightToLeftTranslateControls(Control container, bool recursive, Type[] excludedTypes)
        {
            if (container == null)
            {
                return;
            }

            int width = container.ClientSize.Width;
            foreach (Control control in container.Controls)
            {
                Type type = control.GetType();
                if (excludedTypes != null && excludedTypes.Any(t => t.IsAssignableFrom(type)))
                {
                    continue;
                }

                if (control.Dock == DockStyle.None)
                {
                    control.Left = width - control.Right;
                    AnchorStyles anchor = control.Anchor;
                    bool left = (anchor & AnchorStyles.Left) != 0;
                    bool right = (anchor & AnchorStyles.Right) != 0;
                    if (left != right)
                    {
                        control.Anchor = (anchor & ~(AnchorStyles.Left | AnchorStyles.Right)) | (left ? AnchorStyles.Right : AnchorStyles.Left);
                    }
                }
                else if (control.Dock == DockStyle.Left)
                {
                    control.Dock = DockStyle.Right;
                }
                else if (control.Dock == DockStyle.Right)
                {
                    control.Dock = DockStyle.Left;
                }

                if (recursive && control.HasChildren)
                {
                    RightToLeftTranslateControls(control, true, excludedTypes);
                }
            }
        }
    }
}
