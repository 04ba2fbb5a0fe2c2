using Telerik.WinControls.RichTextEditor.UI;

namespace Telerik.WinForms.Documents.Model
{
    /// <summary>
    /// Who may edit a permission range: everyone, a group or a single user, and the colour the range is shown in.
    /// </summary>
    public class PermissionRangeInfo
    {
        public PermissionRangeInfo()
        {
            this.Color = Color.FromArgb(255, 255, 255, 160);
        }

        [XamlSerializable]
        public string Name { get; set; }

        [XamlSerializable]
        public PermissionType Type { get; set; }

        public Color Color { get; set; }

        public override bool Equals(object obj)
        {
            PermissionRangeInfo other = obj as PermissionRangeInfo;
            return other != null && other.Type == this.Type && string.Equals(other.Name, this.Name, System.StringComparison.OrdinalIgnoreCase);
        }

        public override int GetHashCode()
        {
            return this.Type.GetHashCode() ^ (this.Name ?? string.Empty).ToUpperInvariant().GetHashCode();
        }

        public override string ToString()
        {
            return this.Type == PermissionType.Everyone ? "Everyone" : this.Name;
        }
    }
}
