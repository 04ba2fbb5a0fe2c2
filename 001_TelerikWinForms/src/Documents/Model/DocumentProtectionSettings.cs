using System.ComponentModel;
using Telerik.WinForms.Documents.Utils;

namespace Telerik.WinForms.Documents.Model
{
    /// <summary>
    /// Whether a document is protected, how (read only, comments only ...) and the salted hash of the password that
    /// lifts the protection.
    /// </summary>
    public class DocumentProtectionSettings : INotifyPropertyChanged
    {
        private bool enableDocumentProtection;
        private bool enforce;
        private DocumentProtectionMode protectionMode = DocumentProtectionMode.ReadOnly;

        public DocumentProtectionSettings()
        {
            this.HashingAlgorithm = HashingAlgorithm.SHA1;
            this.HashingSpinCount = DocumentDefaultSettings.PROTECTION_HASH_SPIN_COUNT;
        }

        public DocumentProtectionSettings(DocumentProtectionSettings other)
        {
            this.enableDocumentProtection = other.enableDocumentProtection;
            this.enforce = other.enforce;
            this.protectionMode = other.protectionMode;
            this.HashingAlgorithm = other.HashingAlgorithm;
            this.HashingSpinCount = other.HashingSpinCount;
            this.PasswordHash = other.PasswordHash;
            this.Salt = other.Salt;
        }

        public event PropertyChangedEventHandler PropertyChanged;

        public bool EnableDocumentProtection
        {
            get { return this.enableDocumentProtection; }
            set { this.enableDocumentProtection = value; this.OnPropertyChanged("EnableDocumentProtection"); }
        }

        public bool Enforce
        {
            get { return this.enforce; }
            set { this.enforce = value; this.OnPropertyChanged("Enforce"); }
        }

        public DocumentProtectionMode ProtectionMode
        {
            get { return this.protectionMode; }
            set { this.protectionMode = value; this.OnPropertyChanged("ProtectionMode"); }
        }

        public HashingAlgorithm HashingAlgorithm { get; set; }

        public int HashingSpinCount { get; set; }

        public string PasswordHash { get; set; }

        public string Salt { get; set; }

        public bool HasPassword
        {
            get { return !string.IsNullOrEmpty(this.PasswordHash); }
        }

        public bool IsHashingAlgorithmSupported
        {
            get { return ProtectionHelper.IsSupported(this.HashingAlgorithm); }
        }

        protected virtual void OnPropertyChanged(string name)
        {
            if (this.PropertyChanged != null)
            {
                this.PropertyChanged(this, new PropertyChangedEventArgs(name));
            }
        }
    }
}
