// Stand-in for Microsoft.Office.Interop.Outlook (Outlook's COM object model). Outlook cannot run here, so this is a
// plain Outlook that keeps the items it is given: Application.CreateItem makes a mail, appointment or task item;
// Display(), Save() and Send() keep the item, as one XML file per item in the item store folder
// (OUTLOOK_STANDIN_STORE, else <LocalApplicationData>/WeldaVan/Outlook stand-in), with the folder it went to
// (Drafts when displayed or saved, Outbox when sent). Application.GetStoredItems() reads them back.
// It also has Outlook's windows for add-ins: explorers (a folder and the items selected in it) and inspectors (one open
// item), each with its command bars (office.dll stand-in); opening, activating and closing one raises the events Outlook
// raises. A mail has attachments and recipients (made from its To/CC/BCC lines), is copied, moved, deleted, and written
// to a file by SaveAs (the item's XML, as kept in the store: this Outlook writes no .msg). Sending raises the mail's Send
// event first; the host that plays Outlook sets what a delivered mail carries (sender, Sent, SentOn).
// Only the members the suite's callers use are here.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Xml.Linq;
using Microsoft.Office.Core;

namespace Microsoft.Office.Interop.Outlook
{
    public enum OlItemType { olMailItem = 0, olAppointmentItem = 1, olContactItem = 2, olTaskItem = 3, olJournalItem = 4, olNoteItem = 5, olPostItem = 6, olDistributionListItem = 7 }

    public enum OlUserPropertyType { olOutlookInternal = 0, olText = 1, olNumber = 3, olDateTime = 5, olYesNo = 6, olDuration = 7, olKeywords = 11, olPercent = 12, olCurrency = 14, olFormula = 18, olCombination = 19, olInteger = 20 }

    public enum OlDefaultFolders { olFolderDeletedItems = 3, olFolderOutbox = 4, olFolderSentMail = 5, olFolderInbox = 6, olFolderCalendar = 9, olFolderContacts = 10, olFolderJournal = 11, olFolderNotes = 12, olFolderTasks = 13, olFolderDrafts = 16 }

    public enum OlBodyFormat { olFormatUnspecified = 0, olFormatPlain = 1, olFormatHTML = 2, olFormatRichText = 3 }

    public enum OlAttachmentType { olByValue = 1, olByReference = 4, olEmbeddeditem = 5, olOLE = 6 }

    public enum OlMailRecipientType { olOriginator = 0, olTo = 1, olCC = 2, olBCC = 3 }

    public enum OlFlagStatus { olNoFlag = 0, olFlagComplete = 1, olFlagMarked = 2 }

    public enum OlFlagIcon { olNoFlagIcon = 0, olPurpleFlagIcon = 1, olOrangeFlagIcon = 2, olGreenFlagIcon = 3, olYellowFlagIcon = 4, olBlueFlagIcon = 5, olRedFlagIcon = 6 }

    public enum OlInspectorClose { olSave = 0, olDiscard = 1, olPromptForSave = 2 }

    public delegate void ItemEvents_10_SendEventHandler(ref bool Cancel);
    public delegate void ExplorerEvents_10_ActivateEventHandler();
    public delegate void ExplorerEvents_10_CloseEventHandler();
    public delegate void InspectorEvents_10_ActivateEventHandler();
    public delegate void InspectorEvents_10_CloseEventHandler();
    public delegate void ExplorersEvents_NewExplorerEventHandler(Explorer Explorer);
    public delegate void InspectorsEvents_NewInspectorEventHandler(Inspector Inspector);

    /// <summary>Reads the MAPI properties an object has, by their schema name; a missing one throws, as in Outlook.</summary>
    public class PropertyAccessor
    {
        private readonly Dictionary<string, object> properties;
        internal PropertyAccessor(Dictionary<string, object> properties) { this.properties = properties; }

        public object GetProperty(string SchemaName)
        {
            object value;
            if (properties.TryGetValue(SchemaName, out value) && value != null) return value;
            throw new System.Runtime.InteropServices.COMException("The property \"" + SchemaName + "\" is unknown or cannot be found.");
        }
    }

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

        /// <summary>The folder the item is kept in.</summary>
        public object Parent { get { return Folder == null ? null : new Folder(new Application(), Folder); } }

        /// <summary>Moves the item to Deleted Items; deleting it there removes it from the store.</summary>
        public void Delete()
        {
            if (Folder != "Deleted Items") { Keep("Deleted Items"); return; }
            File.Delete(Path.Combine(Application.StoreFolder, EntryID + ".xml"));
            Folder = null;
        }

        /// <summary>Writes the item to a file, as the store keeps it.</summary>
        public void SaveAs(string Path, object Type = null)
        {
            if (EntryID == null) Save();
            // The Type argument is ignored and the file holds the item's XML, unlike Outlook,
            // which writes the format Type names and a .msg file when Type is omitted.
            ToXml().Save(Path);
        }

        internal abstract OlItemType ItemType { get; }

        /// <summary>
        /// Display opens no window here: it only marks the item and keeps it in Drafts, unlike
        /// Outlook, which shows the item in an inspector without saving it.
        /// </summary>
        public void Display(object Modal = null) { Displayed = true; Keep("Drafts"); }

        /// <summary>
        /// A new item of any kind goes to Drafts in this stub, unlike Outlook, which saves a new
        /// appointment in the Calendar and a new task in Tasks.
        /// </summary>
        public void Save() { Keep(Folder ?? "Drafts"); }

        /// <summary>
        /// This stub's Close does nothing and ignores SaveMode, unlike Outlook, which closes the
        /// item's window and saves or discards its changes as SaveMode says.
        /// </summary>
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

    public interface _MailItem { void Send(); }
    public interface _AppointmentItem { string Subject { get; set; } byte[] RTFBody { get; set; } void Display(object Modal = null); }
    public interface _TaskItem { string Subject { get; set; } byte[] RTFBody { get; set; } void Display(object Modal = null); }

    public class MailItem : OutlookItem, _MailItem
    {
        public string To { get; set; }
        public string CC { get; set; }
        public string BCC { get; set; }
        public string HTMLBody { get; set; }
        public OlBodyFormat BodyFormat { get; set; }
        public string SenderName { get; set; }
        public string SenderEmailAddress { get; set; }
        /// <summary>"SMTP" for an Internet sender, "EX" for an Exchange one.</summary>
        public string SenderEmailType { get; set; } = "SMTP";
        public bool Sent { get; set; }
        public DateTime SentOn { get; set; } = new DateTime(4501, 1, 1);
        public string Categories { get; set; }
        public OlFlagStatus FlagStatus { get; set; }
        public OlFlagIcon FlagIcon { get; set; }
        public Attachments Attachments { get; } = new Attachments();
        internal override OlItemType ItemType { get { return OlItemType.olMailItem; } }

        /// <summary>The recipients, as the To, CC and BCC lines name them ("a@x.com; Name &lt;b@y.com&gt;").</summary>
        public Recipients Recipients
        {
            get
            {
                var list = new List<Recipient>();
                foreach (var line in new[] { Tuple.Create(To, OlMailRecipientType.olTo), Tuple.Create(CC, OlMailRecipientType.olCC), Tuple.Create(BCC, OlMailRecipientType.olBCC) })
                    foreach (var entry in (line.Item1 ?? "").Split(';').Select(e => e.Trim()).Where(e => e != ""))
                        list.Add(new Recipient(entry, line.Item2));
                return new Recipients(list);
            }
        }

        /// <summary>The size of the item in bytes: its texts and its attachments.</summary>
        public int Size
        {
            // Only the UTF-8 bytes of subject, body and HTML body plus the attachments' content
            // are counted, unlike Outlook, which reports the size of the whole stored item with
            // all its properties.
            get { return System.Text.Encoding.UTF8.GetByteCount((Subject ?? "") + (Body ?? "") + (HTMLBody ?? "")) + Attachments.Sum(a => a.Size); }
        }

        /// <summary>Raised before the mail is sent; a handler that sets Cancel stops the send.</summary>
        public event ItemEvents_10_SendEventHandler Send;

        /// <summary>Sends the mail: it is kept in the Outbox (this Outlook has no mail server).</summary>
        void _MailItem.Send()
        {
            var cancel = false;
            Send?.Invoke(ref cancel);
            // If no handler cancels, the mail only stays in the Outbox with Sent still false,
            // unlike Outlook, which delivers it and by default files it in Sent Items.
            if (!cancel) Keep("Outbox");
        }

        /// <summary>A kept copy of the mail in its folder.</summary>
        public object Copy()
        {
            var copy = new MailItem();
            copy.Load(ToXml());
            copy.EntryID = null;
            copy.Keep(Folder ?? "Drafts");
            return copy;
        }

        public object Move(MAPIFolder DestFldr)
        {
            Keep(DestFldr.Name);
            return this;
        }

        protected override IEnumerable<XElement> Extra()
        {
            yield return new XElement("to", To ?? "");
            yield return new XElement("cc", CC ?? "");
            yield return new XElement("bcc", BCC ?? "");
            yield return new XElement("htmlBody", HTMLBody ?? "");
            yield return new XElement("sender", new XAttribute("name", SenderName ?? ""), new XAttribute("type", SenderEmailType ?? ""), SenderEmailAddress ?? "");
            yield return new XElement("sent", new XAttribute("on", SentOn.ToString("o")), Sent);
            yield return new XElement("categories", Categories ?? "");
            yield return new XElement("flag", new XAttribute("icon", FlagIcon.ToString()), FlagStatus.ToString());
            yield return new XElement("attachments", Attachments.Select(a => a.ToXml()));
        }

        internal override void Load(XElement x)
        {
            base.Load(x);
            To = (string)x.Element("to"); CC = (string)x.Element("cc"); BCC = (string)x.Element("bcc"); HTMLBody = (string)x.Element("htmlBody");
            var sender = x.Element("sender");
            if (sender == null) return;
            SenderName = (string)sender.Attribute("name"); SenderEmailType = (string)sender.Attribute("type"); SenderEmailAddress = sender.Value;
            Sent = (bool)x.Element("sent"); SentOn = DateTime.Parse((string)x.Element("sent").Attribute("on"), null, System.Globalization.DateTimeStyles.RoundtripKind);
            Categories = (string)x.Element("categories");
            FlagStatus = (OlFlagStatus)Enum.Parse(typeof(OlFlagStatus), x.Element("flag").Value);
            FlagIcon = (OlFlagIcon)Enum.Parse(typeof(OlFlagIcon), (string)x.Element("flag").Attribute("icon"));
            foreach (var a in x.Element("attachments").Elements()) Attachments.Add(Attachment.FromXml(a));
        }
    }

    public class Attachment
    {
        internal const string ContentIdProperty = "urn:schemas:mailheader:content-id";
        internal byte[] Content = new byte[0];

        public string FileName { get; internal set; }
        public OlAttachmentType Type { get; internal set; }
        /// <summary>The Content-ID header of an attachment the mail's HTML shows inline ("" for none).</summary>
        public string ContentId { get; set; } = "";
        public int Size { get { return Content.Length; } }
        /// <summary>
        /// An attachment with no Content-ID gives "" here rather than throwing, unlike Outlook,
        /// where reading a property the attachment lacks raises an error.
        /// </summary>
        public PropertyAccessor PropertyAccessor { get { return new PropertyAccessor(new Dictionary<string, object> { { ContentIdProperty, ContentId } }); } }

        public void SaveAsFile(string Path) { File.WriteAllBytes(Path, Content); }

        internal XElement ToXml()
        {
            return new XElement("attachment", new XAttribute("fileName", FileName ?? ""), new XAttribute("type", Type.ToString()), new XAttribute("contentId", ContentId ?? ""), Convert.ToBase64String(Content));
        }

        internal static Attachment FromXml(XElement x)
        {
            return new Attachment { FileName = (string)x.Attribute("fileName"), Type = (OlAttachmentType)Enum.Parse(typeof(OlAttachmentType), (string)x.Attribute("type")), ContentId = (string)x.Attribute("contentId"), Content = Convert.FromBase64String(x.Value) };
        }
    }

    /// <summary>A mail's attachments, 1-based as in Outlook.</summary>
    public class Attachments : IEnumerable<Attachment>
    {
        private readonly List<Attachment> items = new List<Attachment>();

        public int Count { get { return items.Count; } }

        public Attachment this[object Index] { get { return items[Convert.ToInt32(Index) - 1]; } }

        /// <summary>Attaches a copy of a file.</summary>
        public Attachment Add(object Source, object Type = null, object Position = null, object DisplayName = null)
        {
            var path = Convert.ToString(Source);
            var attachment = new Attachment { FileName = Path.GetFileName(path), Type = Type == null ? OlAttachmentType.olByValue : (OlAttachmentType)Type, Content = File.ReadAllBytes(path) };
            items.Add(attachment);
            return attachment;
        }

        internal void Add(Attachment attachment) { items.Add(attachment); }

        public void Remove(int Index) { items.RemoveAt(Index - 1); }

        public IEnumerator<Attachment> GetEnumerator() { return items.GetEnumerator(); }
        System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator() { return items.GetEnumerator(); }
    }

    /// <summary>An Exchange user of the address book; this Outlook has no Exchange server, so there are none.</summary>
    public class ExchangeUser
    {
        public string PrimarySmtpAddress { get; internal set; }
    }

    public class AddressEntry
    {
        public string Address { get; internal set; }
        public ExchangeUser GetExchangeUser() { return null; }
    }

    public class Recipient
    {
        internal const string SmtpAddressProperty = "http://schemas.microsoft.com/mapi/proptag/0x39FE001E";

        internal Recipient(string entry, OlMailRecipientType type)
        {
            var open = entry.LastIndexOf('<');
            Address = open >= 0 && entry.EndsWith(">") ? entry.Substring(open + 1, entry.Length - open - 2).Trim() : entry;
            Name = open > 0 ? entry.Substring(0, open).Trim().Trim('"') : Address;
            Type = (int)type;
        }

        public string Name { get; private set; }
        public string Address { get; private set; }
        public int Type { get; set; }
        /// <summary>An address resolves when it is an Internet address.</summary>
        public bool Resolved { get { return Address.Contains("@"); } }
        public AddressEntry AddressEntry { get { return new AddressEntry { Address = Address }; } }

        /// <summary>
        /// Resolving here only checks the address for an @, unlike Outlook, which looks the name up
        /// in the address books and can also resolve a display name.
        /// </summary>
        public bool Resolve() { return Resolved; }

        public PropertyAccessor PropertyAccessor
        {
            get { return new PropertyAccessor(new Dictionary<string, object> { { SmtpAddressProperty, Resolved ? Address : null } }); }
        }
    }

    /// <summary>Recipients, 1-based as in Outlook.</summary>
    public class Recipients : IEnumerable<Recipient>
    {
        private readonly List<Recipient> items;
        internal Recipients(List<Recipient> items) { this.items = items; }

        public int Count { get { return items.Count; } }

        public Recipient this[object Index] { get { return items[Convert.ToInt32(Index) - 1]; } }

        public bool ResolveAll() { return items.All(r => r.Resolve()); }

        public IEnumerator<Recipient> GetEnumerator() { return items.GetEnumerator(); }
        System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator() { return items.GetEnumerator(); }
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

    // The other kinds of Outlook item (this Outlook keeps none of them).
    public class ContactItem { }
    public class DocumentItem { }
    public class JournalItem { }
    public class MeetingItem { }
    public class NoteItem { }
    public class PostItem { }
    public class RemoteItem { }
    public class ReportItem { }

    /// <summary>A folder of the store: the kept items whose folder has this name.</summary>
    public class MAPIFolder
    {
        private readonly Application application;
        internal MAPIFolder(Application application, string name) { this.application = application; Name = name; }
        public string Name { get; private set; }
        /// <summary>
        /// This gives a fresh 0-based list read from the store on each call, unlike Outlook's Items
        /// collection, which is indexed from 1.
        /// </summary>
        public IList<OutlookItem> Items { get { return application.GetStoredItems().Where(i => i.Folder == Name).ToList(); } }
    }

    public class Folder : MAPIFolder
    {
        internal Folder(Application application, string name) : base(application, name) { }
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
            return new Folder(application, name);
        }

        public Recipient CreateRecipient(string RecipientName) { return new Recipient(RecipientName, OlMailRecipientType.olTo); }

        /// <summary>The kept item with this id.</summary>
        public object GetItemFromID(string EntryIDItem, object EntryIDStore = null)
        {
            var item = application.GetStoredItems().FirstOrDefault(i => i.EntryID == EntryIDItem);
            if (item == null) throw new System.Runtime.InteropServices.COMException("The item could not be found.");
            return item;
        }
    }

    public interface _Explorer { void Activate(); void Close(); }
    public interface _Inspector { void Activate(); void Close(OlInspectorClose SaveMode); }

    /// <summary>A window showing a folder and the items selected in it.</summary>
    public class Explorer : _Explorer
    {
        private readonly List<object> selection = new List<object>();

        internal Explorer(MAPIFolder folder) { CurrentFolder = folder; CommandBars = new CommandBars(this); }

        public MAPIFolder CurrentFolder { get; set; }
        public CommandBars CommandBars { get; private set; }
        public Selection Selection { get { return new Selection(selection.ToList()); } }

        public void AddToSelection(object Item) { selection.Add(Item); }
        public void ClearSelection() { selection.Clear(); }

        public event ExplorerEvents_10_ActivateEventHandler Activate;
        public event ExplorerEvents_10_CloseEventHandler Close;

        /// <summary>Brings the window to the front (raises Activate).</summary>
        void _Explorer.Activate() { Activate?.Invoke(); }
        /// <summary>
        /// Close raises the event but leaves the explorer in Application.Explorers, unlike Outlook,
        /// where a closed window drops out of that collection.
        /// </summary>
        void _Explorer.Close() { Close?.Invoke(); }
    }

    /// <summary>The items selected in an explorer, 1-based as in Outlook.</summary>
    public class Selection : IEnumerable<object>
    {
        private readonly List<object> items;
        internal Selection(List<object> items) { this.items = items; }

        public int Count { get { return items.Count; } }

        public object this[object Index] { get { return items[Convert.ToInt32(Index) - 1]; } }

        public IEnumerator<object> GetEnumerator() { return items.GetEnumerator(); }
        System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator() { return items.GetEnumerator(); }
    }

    /// <summary>A window showing one open item.</summary>
    public class Inspector : _Inspector
    {
        internal Inspector(object item) { CurrentItem = item; CommandBars = new CommandBars(this); }

        public object CurrentItem { get; private set; }
        public CommandBars CommandBars { get; private set; }

        public event InspectorEvents_10_ActivateEventHandler Activate;
        public event InspectorEvents_10_CloseEventHandler Close;

        void _Inspector.Activate() { Activate?.Invoke(); }

        void _Inspector.Close(OlInspectorClose SaveMode)
        {
            var item = CurrentItem as OutlookItem;
            if (SaveMode == OlInspectorClose.olSave && item != null) item.Save();
            // The inspector stays in Application.Inspectors after Close, unlike Outlook, where a
            // closed inspector leaves that collection.
            Close?.Invoke();
        }
    }

    public class Explorers : IEnumerable<Explorer>
    {
        private readonly List<Explorer> items = new List<Explorer>();
        public int Count { get { return items.Count; } }
        public event ExplorersEvents_NewExplorerEventHandler NewExplorer;

        /// <summary>Opens a new explorer on a folder.</summary>
        public Explorer Add(object Folder, object DisplayMode = null)
        {
            var explorer = new Explorer((MAPIFolder)Folder);
            items.Add(explorer);
            NewExplorer?.Invoke(explorer);
            return explorer;
        }

        public IEnumerator<Explorer> GetEnumerator() { return items.GetEnumerator(); }
        System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator() { return items.GetEnumerator(); }
    }

    public class Inspectors : IEnumerable<Inspector>
    {
        private readonly List<Inspector> items = new List<Inspector>();
        public int Count { get { return items.Count; } }
        public event InspectorsEvents_NewInspectorEventHandler NewInspector;

        /// <summary>Opens an item in a new inspector.</summary>
        public Inspector Add(object Item)
        {
            var inspector = new Inspector(Item);
            items.Add(inspector);
            NewInspector?.Invoke(inspector);
            return inspector;
        }

        public IEnumerator<Inspector> GetEnumerator() { return items.GetEnumerator(); }
        System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator() { return items.GetEnumerator(); }
    }

    public class Application
    {
        public Explorers Explorers { get; } = new Explorers();
        public Inspectors Inspectors { get; } = new Inspectors();

        public NameSpace Session { get { return new NameSpace(this); } }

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
                // Contact, journal, note, post and distribution list items throw here, unlike
                // Outlook, which creates an item of each of these types.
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
