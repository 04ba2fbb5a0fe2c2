/*
 * Reads a bibliography custom XML part into BibliographicSource objects and sets the document's
 * selected bibliographic style. Import scans for b:Sources elements. For each one, ImportSources
 * takes the style from the SelectedStyle attribute, then builds one source per b:Source through
 * ReadSource and adds each to the collection given to the constructor. ReadSource copies
 * text-valued child elements into properties and hands the b:Author wrapper to ReadAuthors.
 * ReadAuthors turns each role's b:NameList into one string through ReadNameList and ReadPerson.
 * The nested read methods stop on their element's end tag and leave the reader there, so the
 * calling loop continues from that point.
 */
using System;
using System.Linq;
using System.Text;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.Model.BibliographicReferences;
using Telerik.WinForms.Documents.Utils;
namespace Telerik.WinForms.Documents.FormatProviders.OpenXml.Docx.Import
{
	internal class BibliographicSourcesImporter : DocxPartImporterBase
	{
		/// <summary>
		/// The caller owns this collection. Sources are only appended to it, so entries it already
		/// holds stay in place.
		/// </summary>
		readonly NotifiableCollection<BibliographicSource> sources;
		/// <summary>
		/// Package path of the custom XML item this importer reads, returned through PartPath.
		/// </summary>
		readonly string partPath;

		public override string PartPath
		{
			get { return partPath; }
		}

		public NotifiableCollection<BibliographicSource> Sources
		{
			get { return sources; }
		}
		public BibliographicSourcesImporter(DocxImporter reader, NotifiableCollection<BibliographicSource> sources, string partPath)
			: base(reader)
		{
			this.partPath = partPath;
			this.sources = sources;
		}
		/// <summary>
		/// A self-closing root is skipped. Otherwise every remaining node is walked and each
		/// b:Sources element is imported. The walk goes on after ImportSources returns, so a second
		/// b:Sources element would add its sources as well.
		/// </summary>
		public override void Import()
		{
			if (!Reader.IsEmptyElement())
			{
				while (Reader.Read())
				{
					if (Reader.IsElementWithName("b:Sources"))
					{
						this.ImportSources();
					}
				}
			}
		}
		private void ImportSources()
		{
			Reader.EnsureStartElementWithName("b:Sources");
			// The style must be read here, while the reader is still on the b:Sources start tag
			// that carries the SelectedStyle attribute; the first Read below moves off that tag.
			this.ImportBibliographicStyle();
			// A self-closing b:Sources still sets the style but adds no sources.
			if (Reader.IsEmptyElement())
			{
				return;
			}
			while (Reader.Read())
			{
				if (Reader.IsEndElementWithName("b:Sources"))
				{
					return;
				}
				if (!Reader.IsElementWithName("b:Source"))
				{
					continue;
				}
				// The source is added only after ReadSource returns, so a read that throws adds
				// nothing to the collection.
				BibliographicSource bibliographicSource = new BibliographicSource();
				this.ReadSource(bibliographicSource);
				sources.Add(bibliographicSource);
			}
		}
		/// <summary>
		/// Selects the document style whose Key equals the SelectedStyle value. If no entry of
		/// BibliographicStyles has that Key, a new APAFifthEditionStyle is selected instead.
		/// </summary>
		private void ImportBibliographicStyle()
		{
			RadDocument doc = Reader.MainDocumentImporter.Document;
			string selectedStyleKey = Reader.GetStringAttribute(@"SelectedStyle");
			BibliographicReferenceStyleBase selectedStyle = doc.BibliographicStyles.Values.Where(style => style.Key == selectedStyleKey).FirstOrDefault();
			if (selectedStyle != null)
			{
				doc.SelectedBibliographicStyle = selectedStyle;
			}
			else
			{
				doc.SelectedBibliographicStyle = new APAFifthEditionStyle();
			}
		}
		private void ReadSource(BibliographicSource source)
		{
			Reader.EnsureStartElementWithName("b:Source");
			if (Reader.IsEmptyElement())
			{
				return;
			}
			// While this flag is true, the loop reads the next node before testing it. After
			// GetStringContent the flag turns false, so the next pass tests the node the reader
			// was left on instead of reading past it. That node can be the next field or the
			// closing b:Source.
			bool skipReadMethod = true;
			while (true)
			{
				// This test runs before any Read, so it also catches a closing b:Source that the
				// previous field left as the current node.
				if (Reader.IsEndElementWithName("b:Source"))
				{
					return;
				}
				if (skipReadMethod)
				{
					Reader.Read();
				}
				skipReadMethod = true;
				// The b:Author wrapper leaves skipReadMethod true, so the next pass reads past the
				// wrapper's end tag, where ReadAuthors stopped.
				if (Reader.IsElementWithName("b:Author"))
				{
					this.ReadAuthors(source);
				}
				else if (Reader.IsElementWithName("b:Title"))
				{
					// For every text field, a repeated element overwrites the earlier value. Some
					// XML names map to differently named properties; for example, b:NumberVolumes
					// fills NumberOfVolumes and b:ThesisType fills ReportType.
					source.Title = Reader.GetStringContent();
					skipReadMethod = false;
				}
				else if (Reader.IsElementWithName("b:Year"))
				{
					source.Year = Reader.GetStringContent();
					skipReadMethod = false;
				}
				else if (Reader.IsElementWithName("b:City"))
				{
					source.City = Reader.GetStringContent();
					skipReadMethod = false;
				}
				else if (Reader.IsElementWithName("b:StateProvince"))
				{
					source.StateProvince = Reader.GetStringContent();
					skipReadMethod = false;
				}
				else if (Reader.IsElementWithName("b:CountryRegion"))
				{
					source.CountryRegion = Reader.GetStringContent();
					skipReadMethod = false;
				}
				else if (Reader.IsElementWithName("b:Publisher"))
				{
					source.Publisher = Reader.GetStringContent();
					skipReadMethod = false;
				}
				else if (Reader.IsElementWithName("b:Volume"))
				{
					source.Volume = Reader.GetStringContent();
					skipReadMethod = false;
				}
				else if (Reader.IsElementWithName("b:NumberVolumes"))
				{
					source.NumberOfVolumes = Reader.GetStringContent();
					skipReadMethod = false;
				}
				else if (Reader.IsElementWithName("b:ShortTitle"))
				{
					source.ShortTitle = Reader.GetStringContent();
					skipReadMethod = false;
				}
				else if (Reader.IsElementWithName("b:StandardNumber"))
				{
					source.StandardNumber = Reader.GetStringContent();
					skipReadMethod = false;
				}
				else if (Reader.IsElementWithName("b:Pages"))
				{
					source.Pages = Reader.GetStringContent();
					skipReadMethod = false;
				}
				else if (Reader.IsElementWithName("b:Edition"))
				{
					source.Edition = Reader.GetStringContent();
					skipReadMethod = false;
				}
				else if (Reader.IsElementWithName("b:Comments"))
				{
					source.Comments = Reader.GetStringContent();
					skipReadMethod = false;
				}
				else if (Reader.IsElementWithName("b:Medium"))
				{
					source.Medium = Reader.GetStringContent();
					skipReadMethod = false;
				}
				else if (Reader.IsElementWithName("b:YearAccessed"))
				{
					source.YearAccessed = Reader.GetStringContent();
					skipReadMethod = false;
				}
				else if (Reader.IsElementWithName("b:MonthAccessed"))
				{
					source.MonthAccessed = Reader.GetStringContent();
					skipReadMethod = false;
				}
				else if (Reader.IsElementWithName("b:DayAccessed"))
				{
					source.DayAccessed = Reader.GetStringContent();
					skipReadMethod = false;
				}
				else if (Reader.IsElementWithName("b:URL"))
				{
					source.URL = Reader.GetStringContent();
					skipReadMethod = false;
				}
				else if (Reader.IsElementWithName("b:DOI"))
				{
					source.DOI = Reader.GetStringContent();
					skipReadMethod = false;
				}
				else if (Reader.IsElementWithName("b:BookTitle"))
				{
					source.BookTitle = Reader.GetStringContent();
					skipReadMethod = false;
				}
				else if (Reader.IsElementWithName("b:ChapterNumber"))
				{
					source.ChapterNumber = Reader.GetStringContent();
					skipReadMethod = false;
				}
				else if (Reader.IsElementWithName("b:JournalName"))
				{
					source.JournalName = Reader.GetStringContent();
					skipReadMethod = false;
				}
				else if (Reader.IsElementWithName("b:Month"))
				{
					source.Month = Reader.GetStringContent();
					skipReadMethod = false;
				}
				else if (Reader.IsElementWithName("b:Day"))
				{
					source.Day = Reader.GetStringContent();
					skipReadMethod = false;
				}
				else if (Reader.IsElementWithName("b:Issue"))
				{
					source.Issue = Reader.GetStringContent();
					skipReadMethod = false;
				}
				else if (Reader.IsElementWithName("b:PeriodicalTitle"))
				{
					source.PeriodicalTitle = Reader.GetStringContent();
					skipReadMethod = false;
				}
				else if (Reader.IsElementWithName("b:ConferenceName"))
				{
					// b:ConferenceName is stored as ConferencePublicationName.
					source.ConferencePublicationName = Reader.GetStringContent();
					skipReadMethod = false;
				}
				else if (Reader.IsElementWithName("b:Department"))
				{
					source.Department = Reader.GetStringContent();
					skipReadMethod = false;
				}
				else if (Reader.IsElementWithName("b:Institution"))
				{
					source.Institution = Reader.GetStringContent();
					skipReadMethod = false;
				}
				else if (Reader.IsElementWithName("b:ThesisType"))
				{
					source.ReportType = Reader.GetStringContent();
					skipReadMethod = false;
				}
				else if (Reader.IsElementWithName("b:InternetSiteTitle"))
				{
					// b:InternetSiteTitle is stored as NameOfWebSite.
					source.NameOfWebSite = Reader.GetStringContent();
					skipReadMethod = false;
				}
				else if (Reader.IsElementWithName("b:ProductionCompany"))
				{
					source.ProductionCompany = Reader.GetStringContent();
					skipReadMethod = false;
				}
				else if (Reader.IsElementWithName("b:Version"))
				{
					source.Version = Reader.GetStringContent();
					skipReadMethod = false;
				}
				else if (Reader.IsElementWithName("b:PublicationTitle"))
				{
					source.PublicationTitle = Reader.GetStringContent();
					skipReadMethod = false;
				}
				else if (Reader.IsElementWithName("b:AlbumTitle"))
				{
					source.AlbumTitle = Reader.GetStringContent();
					skipReadMethod = false;
				}
				else if (Reader.IsElementWithName("b:RecordingNumber"))
				{
					source.RecordingNumber = Reader.GetStringContent();
					skipReadMethod = false;
				}
				else if (Reader.IsElementWithName("b:Theater"))
				{
					source.Theater = Reader.GetStringContent();
					skipReadMethod = false;
				}
				else if (Reader.IsElementWithName("b:Distributor"))
				{
					source.Distributor = Reader.GetStringContent();
					skipReadMethod = false;
				}
				else if (Reader.IsElementWithName("b:BroadcastTitle"))
				{
					source.BroadcastTitle = Reader.GetStringContent();
					skipReadMethod = false;
				}
				else if (Reader.IsElementWithName("b:Broadcaster"))
				{
					source.Broadcaster = Reader.GetStringContent();
					skipReadMethod = false;
				}
				else if (Reader.IsElementWithName("b:Station"))
				{
					source.Station = Reader.GetStringContent();
					skipReadMethod = false;
				}
				else if (Reader.IsElementWithName("b:Type"))
				{
					source.Type = Reader.GetStringContent();
					skipReadMethod = false;
				}
				else if (Reader.IsElementWithName("b:PatentNumber"))
				{
					source.PatentNumber = Reader.GetStringContent();
					skipReadMethod = false;
				}
				else if (Reader.IsElementWithName("b:CaseNumber"))
				{
					source.CaseNumber = Reader.GetStringContent();
					skipReadMethod = false;
				}
				else if (Reader.IsElementWithName("b:Reporter"))
				{
					source.Reporter = Reader.GetStringContent();
					skipReadMethod = false;
				}
				else if (Reader.IsElementWithName("b:Court"))
				{
					source.Court = Reader.GetStringContent();
					skipReadMethod = false;
				}
				else if (Reader.IsElementWithName("b:AbbreviatedCaseNumber"))
				{
					source.AbbreviatedCaseNumber = Reader.GetStringContent();
					skipReadMethod = false;
				}
				else if (Reader.IsElementWithName("b:SourceType"))
				{
					string sourceTypeName = Reader.GetStringContent();
					// With ignoreCase set to true, Enum.Parse matches member names in any case, so
					// "book" and "BOOK" give the same member. Text that is neither a member name
					// nor a number makes Enum.Parse throw ArgumentException, which propagates out
					// of this method.
					source.SourceType = (BibliographicSourceType)Enum.Parse(typeof(BibliographicSourceType), sourceTypeName, true);
					skipReadMethod = false;
				}
				else if (Reader.IsElementWithName("b:Tag"))
				{
					source.TagName = Reader.GetStringContent();
					skipReadMethod = false;
				}
			}
		}
		/// <summary>
		/// Reads the outer b:Author wrapper, whose children are role elements: b:Author again,
		/// b:Editor, b:Translator and so on. Each recognized role's name list becomes one string
		/// stored in that role's property. Unknown roles are walked over node by node.
		/// </summary>
		private void ReadAuthors(BibliographicSource source)
		{
			Reader.EnsureStartElementWithName("b:Author");
			if (Reader.IsEmptyElement())
			{
				return;
			}
			while (Reader.Read())
			{
				// The inner b:Author's end tag is consumed inside its own branch below, so the
				// first closing b:Author that reaches this test belongs to the wrapper.
				if (Reader.IsEndElementWithName("b:Author"))
				{
					return;
				}
				if (Reader.IsElementWithName("b:Author"))
				{
					// ReadNameList stops on the closing b:NameList. One more Read must then land
					// on the role's closing tag, which EnsureEndElementWithName checks. A repeated
					// role overwrites the earlier list.
					source.Author = ReadNameList();
					Reader.Read();
					Reader.EnsureEndElementWithName("b:Author");
				}
				else if (Reader.IsElementWithName("b:Editor"))
				{
					source.Editor = ReadNameList();
					Reader.Read();
					Reader.EnsureEndElementWithName("b:Editor");
				}
				else if (Reader.IsElementWithName("b:Translator"))
				{
					source.Translator = ReadNameList();
					Reader.Read();
					Reader.EnsureEndElementWithName("b:Translator");
				}
				else if (Reader.IsElementWithName("b:Compiler"))
				{
					source.Compiler = ReadNameList();
					Reader.Read();
					Reader.EnsureEndElementWithName("b:Compiler");
				}
				else if (Reader.IsElementWithName("b:BookAuthor"))
				{
					source.BookAuthor = ReadNameList();
					Reader.Read();
					Reader.EnsureEndElementWithName("b:BookAuthor");
				}
				else if (Reader.IsElementWithName("b:Artist"))
				{
					source.Artist = ReadNameList();
					Reader.Read();
					Reader.EnsureEndElementWithName("b:Artist");
				}
				else if (Reader.IsElementWithName("b:Composer"))
				{
					source.Composer = ReadNameList();
					Reader.Read();
					Reader.EnsureEndElementWithName("b:Composer");
				}
				else if (Reader.IsElementWithName("b:Conductor"))
				{
					source.Conductor = ReadNameList();
					Reader.Read();
					Reader.EnsureEndElementWithName("b:Conductor");
				}
				else if (Reader.IsElementWithName("b:Performer"))
				{
					source.Performer = ReadNameList();
					Reader.Read();
					Reader.EnsureEndElementWithName("b:Performer");
				}
				else if (Reader.IsElementWithName("b:Writer"))
				{
					source.Writer = ReadNameList();
					Reader.Read();
					Reader.EnsureEndElementWithName("b:Writer");
				}
				else if (Reader.IsElementWithName("b:Director"))
				{
					source.Director = ReadNameList();
					Reader.Read();
					Reader.EnsureEndElementWithName("b:Director");
				}
				else if (Reader.IsElementWithName("b:Interviewee"))
				{
					source.Interviewee = ReadNameList();
					Reader.Read();
					Reader.EnsureEndElementWithName("b:Interviewee");
				}
				else if (Reader.IsElementWithName("b:Interviewer"))
				{
					source.Interviewer = ReadNameList();
					Reader.Read();
					Reader.EnsureEndElementWithName("b:Interviewer");
				}
				else if (Reader.IsElementWithName("b:ProducerName"))
				{
					source.ProducerName = ReadNameList();
					Reader.Read();
					Reader.EnsureEndElementWithName("b:ProducerName");
				}
				else if (Reader.IsElementWithName("b:Counsel"))
				{
					source.Counsel = ReadNameList();
					Reader.Read();
					Reader.EnsureEndElementWithName("b:Counsel");
				}
				else if (Reader.IsElementWithName("b:Inventor"))
				{
					source.Inventor = ReadNameList();
					Reader.Read();
					Reader.EnsureEndElementWithName("b:Inventor");
				}
			}
		}
		/// <summary>
		/// Called while the reader is on a role's start tag. Moves to the b:NameList child and
		/// joins every b:Person, as formatted by ReadPerson, with "; ". For example, persons giving
		/// "Smith, John" and "Doe, Jane" produce "Smith, John; Doe, Jane", and a list with no
		/// persons gives an empty string. Returns with the reader on the closing b:NameList.
		/// </summary>
		private string ReadNameList()
		{
			StringBuilder nameListInfo = new StringBuilder();
			Reader.Read();
			Reader.EnsureStartElementWithName("b:NameList");
			while (Reader.Read())
			{
				if (Reader.IsEndElementWithName("b:NameList"))
				{
					break;
				}
				if (!Reader.IsElementWithName("b:Person"))
				{
					continue;
				}
				// The separator goes only between entries, never before the first one.
				if (nameListInfo.Length > 0)
				{
					nameListInfo.Append("; ");
				}
				nameListInfo.Append(this.ReadPerson());
			}
			return nameListInfo.ToString();
		}
		/// <summary>
		/// Collects b:First, b:Middle and b:Last and formats them as "Last, First Middle". Missing
		/// parts drop out. Last "Smith", First "John" and Middle "Q" give "Smith, John Q"; "Smith"
		/// alone gives "Smith"; "John" alone gives ", John", because the comma depends only on the
		/// first name; "Q" alone gives "Q".
		/// </summary>
		private string ReadPerson()
		{
			string firstName = string.Empty;
			string middleName = string.Empty;
			string lastName = string.Empty;
			Reader.EnsureStartElementWithName("b:Person");
			// Uses the same look-ahead as ReadSource: after GetStringContent, the next pass tests
			// the current node without reading.
			bool skipRead = true;
			while (!Reader.IsEndElementWithName("b:Person"))
			{
				if (skipRead)
				{
					Reader.Read();
				}
				skipRead = true;
				if (Reader.IsElementWithName("b:First"))
				{
					firstName = Reader.GetStringContent();
					skipRead = false;
				}
				else if (Reader.IsElementWithName("b:Middle"))
				{
					middleName = Reader.GetStringContent();
					skipRead = false;
				}
				else if (Reader.IsElementWithName("b:Last"))
				{
					lastName = Reader.GetStringContent();
					skipRead = false;
				}
			}
			StringBuilder sb = new StringBuilder();
			sb.Append(lastName);
			if (!string.IsNullOrEmpty(firstName))
			{
				sb.Append(", ").Append(firstName);
			}
			// The space separates the middle name from whatever comes before it and is left out
			// when nothing comes before it.
			if (!string.IsNullOrEmpty(middleName) && sb.Length > 0)
			{
				sb.Append(" ");
			}
			sb.Append(middleName);
			return sb.ToString();
		}
	}
}
