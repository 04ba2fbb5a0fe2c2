/*
 * Keeps a sorted, observable list of StyleData items for a styles dialog, and renders a preview
 * image of each style in a separate snapshot editor. The list holds the document's style
 * repository plus any built-in styles that the repository lacks. ObservableStyleCollection fills
 * the list in its constructor, then follows repository add and remove events and, in primary-only
 * mode, IsPrimaryChanged events; both paths go through AddRange and RemoveRange, which filter,
 * hook handlers and re-sort. Each StyleData wraps the real definition and asks for a new snapshot
 * whenever the style, its display name or the editor's load or visibility state changes. All items
 * share one snapshot editor, and DetachEvents must be called to release the handlers and the
 * synchronizer.
 */
namespace Telerik.WinForms.RichTextEditor.RichTextBoxUI.Dialogs.Styles {
    using Telerik.WinForms.Documents.Model.Styles;
    using Telerik.WinForms.Documents.Model;
    using Telerik.Windows.Media.Imaging;
    using System.Collections.Generic;
    using System.Collections;
    using System.Drawing;
    using System.Linq;
    using System;
    using System.Collections.Specialized;
    using System.ComponentModel;
    using Telerik.WinForms.Documents.Utils;
    using Telerik.WinControls.UI;
    using Telerik.WinForms.Documents;
    using Telerik.WinControls.RichTextEditor.UI;
    using Telerik.WinForms.Documents.Layout;
    using Telerik.WinForms.Documents.Lists;
    
    
    /// <summary>
    /// Sorted, filtered view of a document's styles, one StyleData per style, all drawing their
    /// previews through the same snapshot editor.
    /// </summary>
    public class ObservableStyleCollection : System.Collections.ObjectModel.ObservableCollection<StyleData> {
        
        /// <summary>
        /// The source document's StyleRepository; its CollectionChanged event drives later
        /// additions and removals.
        /// </summary>
        private readonly StyleCollection styles;
        
        /// <summary>
        /// Editor whose document is restyled and drawn for every preview, so items must not expect
        /// its styles to stay as they left them.
        /// </summary>
        private readonly RadRichTextEditor snapshotRichtextBox;
        
        /// <summary>
        /// When true, only primary character and paragraph styles are listed, and IsPrimaryChanged
        /// on each repository style adds or removes it.
        /// </summary>
        private readonly bool onlyPrimary;
        
        private readonly RadDocument document;
        
        /// <summary>
        /// Not readonly so DetachEvents can dispose it and set it to null, which makes a second
        /// DetachEvents call harmless.
        /// </summary>
        private Telerik.WinForms.Documents.Model.Styles.DocumentStyleRepositorySynchronizer synchronizer;
        
        /// <summary>
        /// Upper bounds in pixels for each preview image, handed to every StyleData that is
        /// created.
        /// </summary>
        public int snapshotWidth;
        
        public int snapshotHeight;
        
        /// <summary>
        /// The order matters: IsPrimaryChanged handlers are hooked and the snapshot document is
        /// cleared of old styles before the synchronizer and layout are set up. The initial list is
        /// built next, and only then is the repository's CollectionChanged subscribed.
        /// </summary>
        public ObservableStyleCollection(RadDocument document, RadRichTextEditor snapshotRichtextBox, int snapshotWidth, int snapshotHeight, bool addClearAllStyle = false, bool onlyPrimary = false) {
            this.document = document;
            this.snapshotRichtextBox = snapshotRichtextBox;
            styles = document.StyleRepository;
            this.snapshotWidth = snapshotWidth;
            this.snapshotHeight = snapshotHeight;
            this.onlyPrimary = onlyPrimary;
            // The optional clear-all entry is added before any real style; CompareTo always ranks
            // it first, so sorting keeps it at index 0.
            if (addClearAllStyle) {
                var clearAllStyle = new Telerik.WinForms.Documents.Model.Styles.StyleDefinition();
                clearAllStyle.DisplayName = LocalizationManager.GetString("Documents_ManageStylesDialog_ClearAll");
                // A null Name makes this entry's ModifyStyleVisibility "Collapsed", and CompareTo
                // uses it to spot the clear-all entry.
                clearAllStyle.Name = null;
                this.Add(new StyleData(clearAllStyle, this.styles, this.snapshotRichtextBox, this.snapshotWidth, this.snapshotHeight));
            }
            AttachToIsPrimaryEventOnStyleDefinitions(this.styles);
            // Strips styles from the snapshot document's paragraphs and spans, so every preview
            // starts from unstyled content.
            ClearOldAppliedStylesToDocumentElements();
            synchronizer = new DocumentStyleRepositorySynchronizer(this.styles.Document, this.snapshotRichtextBox.Document);
            this.snapshotRichtextBox.UpdateEditorLayout();
            // Repository styles come first, followed by built-in styles that are missing by name;
            // AddRange then filters the result and sorts it.
            var intersection = this.IntersectBuiltInStylesAndStyleRepositoryStyles(this.styles, this.onlyPrimary);
            this.AddRange(intersection);
            this.styles.CollectionChanged += this.Styles_CollectionChanged;
            // The snapshot document's list state is emptied, including its id generator, and then
            // refilled with an exact copy of the source document's lists.
            this.snapshotRichtextBox.Document.ListStylesInUse.Clear();
            this.snapshotRichtextBox.Document.DocumentLists.Clear();
            this.snapshotRichtextBox.Document.ListManager.ListIdGenerator.Clear();
            DocumentList.CopyExactLists(this.document, this.snapshotRichtextBox.Document);
        }
        
        /// <summary>
        /// Only paragraphs and the spans inside them are reset; both Style and StyleName are
        /// cleared on each.
        /// </summary>
        private void ClearOldAppliedStylesToDocumentElements() {
            foreach (Paragraph paragraph in snapshotRichtextBox.Document.EnumerateChildrenOfType<Paragraph>()) {
                paragraph.Style = null;
                paragraph.StyleName = null;
                foreach (Span span in paragraph.EnumerateChildrenOfType<Span>()) {
                    span.Style = null;
                    span.StyleName = null;
                }
            }
        }
        
        private void Sort() {
            this.Sort(Comparer<StyleData>.Default);
        }
        
        /// <summary>
        /// In-place insertion sort that sets items through the indexer rather than moving them. An
        /// item moves left only while Compare returns exactly 1, so equal items keep their order.
        /// Example: priorities [5, 1]: at i = 1, Compare(5, 1) is 1, so 5 shifts to index 1 and 1
        /// lands at index 0.
        /// </summary>
        private void Sort(Comparer<StyleData> comparer) {
            for (int i = 1; i < this.Count; i++) {
                StyleData styleData = this[i];
                int j;
                for (j = i; j > 0 && comparer.Compare(this[j - 1], styleData) == 1; j--) {
                    this[j] = this[j - 1];
                }
                this[j] = styleData;
            }
        }
        
        /// <summary>
        /// Returns a linked list that starts with inputStyles in their order and adds each built-in
        /// style whose Name is not yet present. For example, repository {A, B} and built-ins {A, C}
        /// give {A, B, C}. Each check scans the growing list, so a built-in name is added at most
        /// once.
        /// </summary>
        private IEnumerable<Telerik.WinForms.Documents.Model.Styles.StyleDefinition> IntersectBuiltInStylesAndStyleRepositoryStyles(IEnumerable<Telerik.WinForms.Documents.Model.Styles.StyleDefinition> inputStyles, bool onlyPrimary) {
            IEnumerable<Telerik.WinForms.Documents.Model.Styles.StyleDefinition> builtInStyles = null;
            if (onlyPrimary) {
                builtInStyles = Telerik.WinForms.Documents.Model.Styles.BuiltInStyles.GetAllPrimaryStyles();
            }
            else {
                builtInStyles = Telerik.WinForms.Documents.Model.Styles.BuiltInStyles.GetAllStyles();
            }
            LinkedList<Telerik.WinForms.Documents.Model.Styles.StyleDefinition> resultStyleCollection = new LinkedList<Telerik.WinForms.Documents.Model.Styles.StyleDefinition>(inputStyles);
            foreach (Telerik.WinForms.Documents.Model.Styles.StyleDefinition builtInStyle in builtInStyles) {
                var builtInStyle0 = builtInStyle;
                if (resultStyleCollection.Where(s => s.Name == builtInStyle0.Name).FirstOrDefault() == null) {
                    resultStyleCollection.AddLast(builtInStyle0);
                }
            }
            return resultStyleCollection;
        }

        /// <summary>
        /// Does nothing unless onlyPrimary is set, so in that mode only IsPrimary flips change
        /// membership.
        /// </summary>
        private void AttachToIsPrimaryEventOnStyleDefinitions(IEnumerable<Telerik.WinForms.Documents.Model.Styles.StyleDefinition> stylesColection) {
            if (this.onlyPrimary) {
                foreach (Telerik.WinForms.Documents.Model.Styles.StyleDefinition styleDefinition in stylesColection) {
                    styleDefinition.IsPrimaryChanged += this.RealStyleDefinition_IsPrimaryChanged;
                }
            }
        }

        /// <summary>
        /// Mirror of the attach method; the onlyPrimary check keeps it from unsubscribing handlers
        /// that were never added.
        /// </summary>
        private void DetachToIsPrimaryEventOnStyleDefinitions(IEnumerable<Telerik.WinForms.Documents.Model.Styles.StyleDefinition> stylesColection) {
            if (this.onlyPrimary) {
                foreach (Telerik.WinForms.Documents.Model.Styles.StyleDefinition styleDefinition in stylesColection) {
                    styleDefinition.IsPrimaryChanged -= this.RealStyleDefinition_IsPrimaryChanged;
                }
            }
        }

        /// <summary>
        /// Only Add and Remove are handled; Replace, Move and Reset actions leave the list
        /// unchanged.
        /// </summary>
        private void Styles_CollectionChanged(object sender, NotifyCollectionChangedEventArgs e) {
            switch (e.Action) {
                case NotifyCollectionChangedAction.Add:
                    // The source lists are copied into the snapshot document again before the new
                    // styles get their StyleData items.
                    DocumentList.CopyExactLists(this.document, this.snapshotRichtextBox.Document);
                    // ToArray is used before attaching, so the handlers are hooked to the same
                    // materialized items that AddRange then receives.
                    var newItems = e.NewItems.Cast<Telerik.WinForms.Documents.Model.Styles.StyleDefinition>();
                    this.AttachToIsPrimaryEventOnStyleDefinitions(newItems.ToArray());
                    this.AddRange(newItems);
                    break;
                case NotifyCollectionChangedAction.Remove:
                    var items = e.OldItems.Cast<Telerik.WinForms.Documents.Model.Styles.StyleDefinition>();
                    this.DetachToIsPrimaryEventOnStyleDefinitions(items.ToArray());
                    this.RemoveRange(items);
                    break;
            }
        }

        /// <summary>
        /// Senders that are not StyleDefinition are ignored. A style that becomes primary still
        /// passes through AddRange's filters, so only a character or paragraph style is actually
        /// listed.
        /// </summary>
        private void RealStyleDefinition_IsPrimaryChanged(object sender, EventArgs e) {
            Telerik.WinForms.Documents.Model.Styles.StyleDefinition styleDefinition = sender as Telerik.WinForms.Documents.Model.Styles.StyleDefinition;
            if (styleDefinition != null) {
                if (styleDefinition.IsPrimary) {
                    this.AddRange(new Telerik.WinForms.Documents.Model.Styles.StyleDefinition[] { styleDefinition });
                }
                else {
                    this.RemoveRange(new Telerik.WinForms.Documents.Model.Styles.StyleDefinition[] { styleDefinition });
                }
            }
        }

        private void AddRange(IEnumerable<Telerik.WinForms.Documents.Model.Styles.StyleDefinition> stylesColection) {
            // Skips character styles linked to another style, the default document style,
            // numbering styles, and table styles other than the code block style.
            var stylesToAdd = from sd in stylesColection where (sd.Type != StyleType.Character || string.IsNullOrEmpty(sd.LinkedStyleName)) && sd.Name != RadDocumentDefaultStyles.DefaultDocumentStyleName && sd.Type != StyleType.Numbering && (sd.Name == RadDocumentDefaultStyles.CodeBlockStyleName || sd.Type != StyleType.Table) select sd;
            if (this.onlyPrimary) {
                // Primary-only mode further keeps just primary character and paragraph styles.
                stylesToAdd = from sd in stylesToAdd where sd.IsPrimary && (sd.Type == StyleType.Character || sd.Type == StyleType.Paragraph) select sd;
            }
            foreach (Telerik.WinForms.Documents.Model.Styles.StyleDefinition style in stylesToAdd) {
                // A built-in style that is not in the repository shows up as an item whose real
                // definition has a null Document. When a style with the same built-in name
                // arrives, that placeholder is removed first, so the new style replaces it.
                if (Telerik.WinForms.Documents.Model.Styles.BuiltInStyles.IsBuiltInStyle(style.Name)) {
                    StyleData repositoryStyle = null;
                    foreach (var item in this) {
                        if (item.RealStyleDefinition.Name == style.Name && item.RealStyleDefinition.Document == null) {
                            repositoryStyle = item;
                            break;
                        }
                    }
                    if (repositoryStyle != null) {
                        this.RemoveRange(new Telerik.WinForms.Documents.Model.Styles.StyleDefinition[] { repositoryStyle.RealStyleDefinition });
                    }
                }
                this.Add(new StyleData(style, this.styles, this.snapshotRichtextBox, this.snapshotWidth, this.snapshotHeight));
                // Hooked so that a later UIPriority change re-sorts the list; RemoveRange and
                // DetachEvents unhook it.
                style.PropertyChanged += this.Style_PropertyChanged;
            }
            // Sorts once after the whole batch rather than after each insert.
            this.Sort();
        }

        private void Style_PropertyChanged(object sender, PropertyChangedEventArgs e) {
            // Only UIPriority changes trigger a re-sort here; other property changes leave the
            // order alone.
            if (e.PropertyName == "UIPriority") {
                this.Sort();
            }
        }

        /// <summary>
        /// Matches by Name and removes only the first matching item for each style. The item's own
        /// handlers are detached before it leaves the list.
        /// </summary>
        private void RemoveRange(IEnumerable<Telerik.WinForms.Documents.Model.Styles.StyleDefinition> styles) {
            foreach (Telerik.WinForms.Documents.Model.Styles.StyleDefinition style in styles) {
                var repositoryStyle = this.Where(st => st.RealStyleDefinition.Name == style.Name).FirstOrDefault();
                if (repositoryStyle != null) {
                    repositoryStyle.DetachEvents();
                    this.Remove(repositoryStyle);
                    style.PropertyChanged -= this.Style_PropertyChanged;
                }
            }
        }
        
        /// <summary>
        /// Undoes every subscription made by the constructor, AddRange and AttachEvents, then
        /// disposes the synchronizer once.
        /// </summary>
        public void DetachEvents() {
            this.styles.CollectionChanged -= this.Styles_CollectionChanged;
            this.DetachToIsPrimaryEventOnStyleDefinitions(this.styles);
            foreach (StyleData item in this) {
                item.DetachEvents();
                item.RealStyleDefinition.PropertyChanged -= this.Style_PropertyChanged;
            }
            if (this.synchronizer != null) {
                this.synchronizer.Dispose();
                this.synchronizer = null;
            }
        }
    }
    
    /// <summary>
    /// One dialog row: it holds the real style definition plus a copy of it, and keeps Image up to
    /// date with a rendered preview from the shared snapshot editor.
    /// </summary>
    public class StyleData : INotifyPropertyChanged, System.IComparable {
        
        private readonly RadRichTextEditor snapshotRichTextBox;
        
        private readonly StyleCollection styleCollection;
        
        // To track real style and changes of real style, as the style in the managestyle dialog are a copy.
        private readonly Telerik.WinForms.Documents.Model.Styles.StyleDefinition styleDefinition;
        
        /// <summary>
        /// The live repository style; sorting, removal by name and the preview all read from this,
        /// not from the copy.
        /// </summary>
        private readonly Telerik.WinForms.Documents.Model.Styles.StyleDefinition realStyleDefinition;
        
        private readonly int snapshotWidth;
        
        private readonly int snapshotHeight;
        
        /// <summary>
        /// Created in the constructor with UpdateSnapshotImage as its action; every refresh request
        /// goes through its Execute.
        /// </summary>
        private DelayedExecution snapshotExecution;

        private WriteableBitmap writeableBitmap;
        
        public event PropertyChangedEventHandler PropertyChanged;
        
        /// <summary>
        /// The setter raises PropertyChanged so that bound views pick up each new preview.
        /// </summary>
        public WriteableBitmap Image {
            get {
                return this.writeableBitmap;
            }
            set {
                this.writeableBitmap = value;
                this.OnPropertyChanged("Image");
            }
        }
        
        public Telerik.WinForms.Documents.Model.Styles.StyleDefinition RealStyleDefinition {
            get {
                return this.realStyleDefinition;
            }
        }
        
        /// <summary>
        /// Capitalizes only the first character, e.g. "heading 1" becomes "Heading 1"; an empty
        /// name is returned unchanged.
        /// </summary>
        public string DisplayName {
            get {
                string result = this.RealStyleDefinition.DisplayName;
                if (result.Length > 0) {
                    result = char.ToUpper(result[0]) + result.Substring(1);
                }
                return result;
            }
        }
        
        /// <summary>
        /// A preview is drawn only while the editor is both visible and loaded. Otherwise the
        /// request is dropped, and the Loaded and VisibleChanged handlers request it again later.
        /// </summary>
        private bool IsSnapshotRichTextBoxReady {
            get {
                if (this.snapshotRichTextBox.Visible) {
                    return this.snapshotRichTextBox.IsLoaded;
                }
                return false;
            }
        }
        
        /// <summary>
        /// Set once in the constructor: "Collapsed" for the clear-all entry with a null Name,
        /// "Visible" for everything else.
        /// </summary>
        public string ModifyStyleVisibility {
            get;
            set;
        }
        
        public StyleData(Telerik.WinForms.Documents.Model.Styles.StyleDefinition styleDefinition, StyleCollection styleCollection, RadRichTextEditor snapShotRichTextBox, int snapshotWidth, int snapshotHeight) {
            this.snapshotRichTextBox = snapShotRichTextBox;
            this.styleCollection = styleCollection;
            this.snapshotWidth = snapshotWidth;
            this.snapshotHeight = snapshotHeight;
            this.realStyleDefinition = styleDefinition;
            this.styleDefinition = new Telerik.WinForms.Documents.Model.Styles.StyleDefinition(this.RealStyleDefinition);
            if (this.RealStyleDefinition.Name == null) {
                this.ModifyStyleVisibility = "Collapsed";
            }
            else {
                this.ModifyStyleVisibility = "Visible";
            }
            this.AttachEvents();
            this.snapshotExecution = new DelayedExecution(this.UpdateSnapshotImage, 5);
            // The first snapshot is queued through the editor's dispatcher instead of being drawn
            // during construction.
            this.snapshotRichTextBox.Dispatcher.BeginInvoke(new Action(() => {  this.UpdateSnapshotImageDelayed(); }));
        }

        private void snapshotRichTextBox_VisibleChanged(object sender, EventArgs e) {
            this.UpdateSnapshotImageDelayed();
        }

        private void snapshotRichTextBox_Loaded(object sender, EventArgs e) {
            this.UpdateSnapshotImageDelayed();
        }
        
        /// <summary>
        /// Subscribes to the real definition and the shared editor; DetachEvents must undo these,
        /// or the editor keeps this item reachable.
        /// </summary>
        public void AttachEvents() {
            this.RealStyleDefinition.StylePropertyChanged += this.StyleDefinition_StylePropertyChanged;
            this.RealStyleDefinition.DisplayNameChanged += this.RealStyleDefinition_DisplayNameChanged;
            this.snapshotRichTextBox.Loaded += this.snapshotRichTextBox_Loaded;
            this.snapshotRichTextBox.VisibleChanged += this.snapshotRichTextBox_VisibleChanged;
        }
        
        public void DetachEvents() {
            this.RealStyleDefinition.StylePropertyChanged -= this.StyleDefinition_StylePropertyChanged;
            this.RealStyleDefinition.DisplayNameChanged -= this.RealStyleDefinition_DisplayNameChanged;
            this.snapshotRichTextBox.Loaded -= this.snapshotRichTextBox_Loaded;
            this.snapshotRichTextBox.VisibleChanged -= this.snapshotRichTextBox_VisibleChanged;
        }

        private void RealStyleDefinition_DisplayNameChanged(object sender, NameChangingEventArgs e) {
            this.UpdateSnapshotImageDelayed();
            this.OnPropertyChanged("RealStyleDefinition");
        }

        private void StyleDefinition_StylePropertyChanged(object sender, StylePropertyChangeEventArgs args) {
            this.UpdateSnapshotImageDelayed();
        }
        
        private void UpdateSnapshotImageDelayed() {
            this.snapshotExecution.Execute();
        }
        
        /// <summary>
        /// Public entry that also serves as the delayed action; it does nothing while the editor is
        /// not ready.
        /// </summary>
        public void UpdateSnapshotImage() {
            if (this.IsSnapshotRichTextBoxReady) 
                this.Image = this.MakeSnapshot();
        }
        
        private WriteableBitmap MakeSnapshot() {
            // Works on the first span and first paragraph of the snapshot document, so that
            // document must contain at least one of each.
            Span spanInSnapshot = this.snapshotRichTextBox.Document.EnumerateChildrenOfType<Span>().First();
            Paragraph paragraphInSnapshot = this.snapshotRichTextBox.Document.EnumerateChildrenOfType<Paragraph>().First();
            // Both style names are reset to empty and the flow direction to left-to-right, and
            // styles are updated before the new style is applied, so no earlier preview's
            // formatting carries over.
            spanInSnapshot.StyleName = string.Empty;
            paragraphInSnapshot.StyleName = string.Empty;
            spanInSnapshot.FlowDirection = FlowDirection.LeftToRight;
            paragraphInSnapshot.FlowDirection = FlowDirection.LeftToRight;
            this.snapshotRichTextBox.Document.UpdateStyles();
            // A character style goes on the span. A paragraph style goes on the paragraph, with
            // its linked character style on the span. Any other type leaves both unstyled.
            if (this.RealStyleDefinition.Type == Telerik.WinForms.Documents.Model.Styles.StyleType.Character) {
                spanInSnapshot.StyleName = this.RealStyleDefinition.Name;
            }
            else if (this.RealStyleDefinition.Type == Telerik.WinForms.Documents.Model.Styles.StyleType.Paragraph) {
                paragraphInSnapshot.StyleName = this.RealStyleDefinition.Name;
                spanInSnapshot.StyleName = this.RealStyleDefinition.LinkedStyleName;
            }
            this.snapshotRichTextBox.Document.UpdateStyles();
            this.snapshotRichTextBox.UpdateEditorLayout();
            // The control is always drawn into a fixed 250 by 180 bitmap, and the result is then
            // trimmed to the document's size.
            Telerik.Windows.Media.Imaging.RadBitmap controlSnapshot = this.MakeInitialSnapshot(250, 180);
            int snapshotWidth = (int)Math.Ceiling(this.snapshotRichTextBox.Document.DesiredSize.Width);
            int snapshotHeight = (int)Math.Ceiling(this.snapshotRichTextBox.Document.DesiredSize.Height);
            // The target size is the document's desired size, capped by the configured bounds. For
            // example, a desired size of 400 by 25 with bounds of 120 by 30 gives 120 by 25.
            int width = snapshotWidth <= this.snapshotWidth ? snapshotWidth : this.snapshotWidth;
            int height = snapshotHeight <= this.snapshotHeight ? snapshotHeight : this.snapshotHeight;
            if (controlSnapshot.Width > width || controlSnapshot.Height > height) {
                SpanLayoutBox spanBox = (SpanLayoutBox)spanInSnapshot.FirstLayoutBox;
                // Picks the top of the crop so that its bottom falls just below the first span's
                // baseline. For example, top 20, baseline offset 12 and snapshotHeight 30 give y =
                // 20 + 12 + 10 - 30 = 12; a negative y is clamped to 0.
                int y = (int)(spanBox.ControlBoundingRectangle.Top + spanBox.BaselineOffset + 10 - this.snapshotHeight);
                y = Math.Max(y, 0);
                width = Math.Min(controlSnapshot.Width, width);
                // The height is limited to the rows left below y, so the crop stays inside the
                // 180-pixel bitmap.
                height = Math.Min(height, controlSnapshot.Height - y);
                controlSnapshot = controlSnapshot.Crop(0, y, width, height);
            }
            return controlSnapshot.Bitmap;
        }

        /// <summary>
        /// Draws the editor into a System.Drawing bitmap, turns white pixels transparent so the
        /// dialog background shows through, and wraps the result for cropping.
        /// </summary>
        private Telerik.Windows.Media.Imaging.RadBitmap MakeInitialSnapshot(int width, int height) {
            var bitmap = new System.Drawing.Bitmap(width, height);
            this.snapshotRichTextBox.DrawToBitmap(bitmap, new System.Drawing.Rectangle(0, 0, width, height));
            bitmap.MakeTransparent(System.Drawing.Color.White);
            WriteableBitmap imageSource = new WriteableBitmap(bitmap);
            var controlSnapshot = new Telerik.Windows.Media.Imaging.RadBitmap(imageSource);
            return controlSnapshot;
        }
        
        /// <summary>
        /// Recursively copies a style and its BasedOn chain from the source collection into the
        /// snapshot repository. It stops on an empty name, on a style already present in the
        /// snapshot repository, or on a name that is not found. The presence check also ends a
        /// circular BasedOn chain after each style has been copied once.
        /// </summary>
        private void AddBasedOnStylesToRepository(string styleName) {
            if (string.IsNullOrEmpty(styleName)) {
                return;
            }
            Telerik.WinForms.Documents.Model.Styles.StyleDefinition style = snapshotRichTextBox.Document.StyleRepository.Where(s => s.Name == styleName).FirstOrDefault();
            if (style != null) {
                return;
            }
            style = styleCollection.Where(s => s.Name == styleName).FirstOrDefault();
            if (style == null) {
                return;
            }
            // A copy is added, not the source definition itself.
            snapshotRichTextBox.Document.StyleRepository.Add(new Telerik.WinForms.Documents.Model.Styles.StyleDefinition(style));
            if (style.BasedOnName != null) {
                AddBasedOnStylesToRepository(style.BasedOnName);
            }
        }
        
        protected virtual void OnPropertyChanged(string propertyName) {
            if (PropertyChanged != null)
                PropertyChanged(this, new PropertyChangedEventArgs(propertyName));
        }
        
        /// <summary>
        /// The order is the clear-all entry first, then ascending UIPriority, then DisplayName.
        /// </summary>
        public int CompareTo(object obj) {
            // returns positive integer if the current instance comes after object in the sort order
            // returns negative integer if the current instance comes before object in the sort order
            // returns zero if the current instance occurs in the same position in the sort order as object
            // throws an exception if object is not instance of StyleData
            if (this.RealStyleDefinition.Name == null && this.RealStyleDefinition.DisplayName == LocalizationManager.GetString("Documents_ManageStylesDialog_ClearAll")) {
                return -1;
            }
            if (obj == null) {
                return 1;
            }
            StyleData instance = obj as StyleData;
            if (instance == null) {
                throw new ArgumentException("Object is not a StyleData");
            }
            // this is thrown when the argument object is not of type StyleData
            int thisUIPriority = this.RealStyleDefinition.UIPriority;
            // Lower UIPriority sorts earlier; for example, 1 against 5 gives a negative result, so
            // the priority-1 style comes first.
            int uIPriorityCompResult = thisUIPriority.CompareTo(instance.RealStyleDefinition.UIPriority);
            if (uIPriorityCompResult != 0)
                return uIPriorityCompResult;
            // Styles with equal priority are ordered by the string comparison of their display
            // names.
            return this.RealStyleDefinition.DisplayName.CompareTo(instance.RealStyleDefinition.DisplayName);
        }
    }
}
