// Stand-in for Microsoft.Office.Interop.Outlook (Outlook's COM object model). Outlook cannot run here, so this is a
// plain Outlook that keeps the items it is given: Application.CreateItem makes a mail, appointment or task item;
// Display(), Save() and Send() keep the item, as one XML file per item in the item store folder
// (OUTLOOK_STANDIN_STORE, else <LocalApplicationData>/WeldaVan/Outlook stand-in), with the folder it went to
// (Drafts when displayed or saved, Outbox when sent). Application.GetStoredItems() reads them back.
// Only the members the suite's callers use are here.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Xml.Linq;

namespace Microsoft.Office.Interop.Outlook
{
    public enum OlItemType { olMailItem = 0, olAppointmentItem = 1, olContactItem = 2, olTaskItem = 3, olJournalItem = 4, olNoteItem = 5, olPostItem = 6, olDistributionListItem = 7 }

    public enum OlUserPropertyType { olOutlookInternal = 0, olText = 1, olNumber = 3, olDateTime = 5, olYesNo = 6, olDuration = 7, olKeywords = 11, olPercent = 12, olCurrency = 14, olFormula = 18, olCombination = 19, olInteger = 20 }

    public enum OlDefaultFolders { olFolderDeletedItems = 3, olFolderOutbox = 4, olFolderSentMail = 5, olFolderInbox = 6, olFolderCalendar = 9, olFolderContacts = 10, olFolderJournal = 11, olFolderNotes = 12, olFolderTasks = 13, olFolderDrafts = 16 }

    public enum OlBodyFormat { olFormatUnspecified = 0, olFormatPlain = 1, olFormatHTML = 2, olFormatRichText = 3 }

    public class UserProperty
    {
        public string Name { get; internal set; }
        public OlUserPropertyType Type { get; internal set; }
        public object Value { get; set; }
    }

    public class UserProperties : IEnumerable<UserProperty>
    {
        private readonly List<UserProperty> items = new List<UserProperty>();

        public int Count { get { return items.Count; } }

        /// <summary>Adds a property, or returns the one of that name that is already there.</summary>
        public UserProperty Add(string Name, OlUserPropertyType Type, object AddToFolderFields = null, object DisplayFormat = null)
        {
            var existing = Find(Name);
            if (existing != null) return existing;
            var property = new UserProperty { Name = Name, Type = Type };
            items.Add(property);
            return property;
        }

        public UserProperty Find(string Name, object Custom = null)
        {
            return items.FirstOrDefault(p => string.Equals(p.Name, Name, StringComparison.OrdinalIgnoreCase));
        }

        public IEnumerator<UserProperty> GetEnumerator() { return items.GetEnumerator(); }
        System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator() { return items.GetEnumerator(); }
    }

    /// <summary>What every kept item has: subject, bodies, user properties, and where it was kept.</summary>
    public abstract class OutlookItem
    {
        public string EntryID { get; internal set; }
        public string Subject { get; set; }
        public string Body { get; set; }
        public byte[] RTFBody { get; set; }
        public UserProperties UserProperties { get; } = new UserProperties();
        public string Folder { get; internal set; }
        public bool Displayed { get; internal set; }

        internal abstract OlItemType ItemType { get; }

        public void Display(object Modal = null) { Displayed = true; Keep("Drafts"); }

        public void Save() { Keep(Folder ?? "Drafts"); }

        public void Close(object SaveMode = null) { }

        protected void Keep(string folder)
        {
            Folder = folder;
            if (EntryID == null) EntryID = Guid.NewGuid().ToString("N");
            Directory.CreateDirectory(Application.StoreFolder);
            ToXml().Save(Path.Combine(Application.StoreFolder, EntryID + ".xml"));
        }

        internal virtual XElement ToXml()
        {
            return new XElement("item",
                new XAttribute("type", ItemType.ToString()),
                new XAttribute("entryId", EntryID),
                new XAttribute("folder", Folder ?? ""),
                new XAttribute("displayed", Displayed),
                new XElement("subject", Subject ?? ""),
                new XElement("body", Body ?? ""),
                new XElement("rtfBody", RTFBody == null ? "" : Convert.ToBase64String(RTFBody)),
                new XElement("userProperties", UserProperties.Select(p =>
                    new XElement("property", new XAttribute("name", p.Name), new XAttribute("type", p.Type.ToString()), Convert.ToString(p.Value)))),
                Extra());
        }

        protected virtual IEnumerable<XElement> Extra() { return Enumerable.Empty<XElement>(); }

        internal virtual void Load(XElement x)
        {
            EntryID = (string)x.Attribute("entryId");
            Folder = (string)x.Attribute("folder");
            Displayed = (bool)x.Attribute("displayed");
            Subject = (string)x.Element("subject");
            Body = (string)x.Element("body");
            var rtf = (string)x.Element("rtfBody");
            RTFBody = string.IsNullOrEmpty(rtf) ? null : Convert.FromBase64String(rtf);
            foreach (var p in x.Element("userProperties").Elements())
                UserProperties.Add((string)p.Attribute("name"), (OlUserPropertyType)Enum.Parse(typeof(OlUserPropertyType), (string)p.Attribute("type"))).Value = p.Value;
        }
    }

    public interface _MailItem { }
    public interface _AppointmentItem { string Subject { get; set; } byte[] RTFBody { get; set; } void Display(object Modal = null); }
    public interface _TaskItem { string Subject { get; set; } byte[] RTFBody { get; set; } void Display(object Modal = null); }

    public class MailItem : OutlookItem, _MailItem
    {
        public string To { get; set; }
        public string CC { get; set; }
        public string BCC { get; set; }
        public string HTMLBody { get; set; }
        public OlBodyFormat BodyFormat { get; set; }
        internal override OlItemType ItemType { get { return OlItemType.olMailItem; } }

        /// <summary>Sends the mail: it is kept in the Outbox (this Outlook has no mail server).</summary>
        public void Send() { Keep("Outbox"); }

        protected override IEnumerable<XElement> Extra()
        {
            yield return new XElement("to", To ?? "");
            yield return new XElement("cc", CC ?? "");
            yield return new XElement("bcc", BCC ?? "");
            yield return new XElement("htmlBody", HTMLBody ?? "");
        }

        internal override void Load(XElement x)
        {
            base.Load(x);
            To = (string)x.Element("to"); CC = (string)x.Element("cc"); BCC = (string)x.Element("bcc"); HTMLBody = (string)x.Element("htmlBody");
        }
    }

    public class AppointmentItem : OutlookItem, _AppointmentItem
    {
        public DateTime Start { get; set; }
        public DateTime End { get; set; }
        internal override OlItemType ItemType { get { return OlItemType.olAppointmentItem; } }
    }

    public class TaskItem : OutlookItem, _TaskItem
    {
        public DateTime DueDate { get; set; }
        internal override OlItemType ItemType { get { return OlItemType.olTaskItem; } }
    }

    /// <summary>A folder of the store: the kept items whose folder has this name.</summary>
    public class MAPIFolder
    {
        private readonly Application application;
        internal MAPIFolder(Application application, string name) { this.application = application; Name = name; }
        public string Name { get; private set; }
        public IList<OutlookItem> Items { get { return application.GetStoredItems().Where(i => i.Folder == Name).ToList(); } }
    }

    public class NameSpace
    {
        private readonly Application application;
        internal NameSpace(Application application) { this.application = application; }

        public MAPIFolder GetDefaultFolder(OlDefaultFolders FolderType)
        {
            var name = FolderType.ToString().Substring("olFolder".Length);
            if (FolderType == OlDefaultFolders.olFolderSentMail) name = "Sent Items";
            if (FolderType == OlDefaultFolders.olFolderDeletedItems) name = "Deleted Items";
            return new MAPIFolder(application, name);
        }
    }

    public class Application
    {
        /// <summary>The one namespace this Outlook has ("MAPI").</summary>
        public NameSpace GetNamespace(string Type)
        {
            if (Type != "MAPI") throw new ArgumentException("Only the MAPI namespace exists.", "Type");
            return new NameSpace(this);
        }

        /// <summary>Where kept items are written.</summary>
        public static string StoreFolder
        {
            get
            {
                var configured = Environment.GetEnvironmentVariable("OUTLOOK_STANDIN_STORE");
                return string.IsNullOrEmpty(configured)
                    ? Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "WeldaVan", "Outlook stand-in")
                    : configured;
            }
        }

        public object CreateItem(OlItemType ItemType)
        {
            switch (ItemType)
            {
                case OlItemType.olMailItem: return new MailItem();
                case OlItemType.olAppointmentItem: return new AppointmentItem();
                case OlItemType.olTaskItem: return new TaskItem();
                default: throw new NotSupportedException("This Outlook keeps mail, appointment and task items only.");
            }
        }

        /// <summary>The items kept so far (all processes), oldest first.</summary>
        public IList<OutlookItem> GetStoredItems()
        {
            if (!Directory.Exists(StoreFolder)) return new List<OutlookItem>();
            return new DirectoryInfo(StoreFolder).GetFiles("*.xml").OrderBy(f => f.LastWriteTimeUtc).Select(f =>
            {
                var x = XElement.Load(f.FullName);
                var item = (OutlookItem)CreateItem((OlItemType)Enum.Parse(typeof(OlItemType), (string)x.Attribute("type")));
                item.Load(x);
                return item;
            }).ToList();
        }
    }
}
