Public Class SourceReader
#Region "Constant and Enums"
	''' <summary>
	''' Members after Company take consecutive values 1 to 8, so inserting one shifts every later
	''' value.
	''' </summary>
	Public Enum SourceType As Integer
		Company = 0
		Division
		Contact
		Lead
		Problem
		Quote
		QuoteLine
		Campaign
		CampaignActivity
	End Enum
#End Region

#Region "Methods"
	''' <summary>
	''' Retrives the primary key of the source from a DataWindow XML. 
	''' </summary>
	''' <param name="ao_sourceType"></param>
	''' <param name="as_xml"></param>
	''' <returns></returns>
	''' <remarks>
	''' Returns the primary key value if sucessfull. If not successfull returns an error code:
	''' 0 - nothing found
	''' -1 - invalid XML data
	''' -2 - invalid source type
	''' -3 - pkey not found in XML
	''' -4 - invalid int for pkey value
	''' </remarks>
	Public Shared Function GetPrimaryKey(ByVal ao_sourceType As SourceType, ByVal as_xml As String) As Integer
		Dim loXmlDataSource As System.Xml.XmlDocument = New System.Xml.XmlDocument()
		Dim lo_xml As System.Xml.XmlNodeList
		Dim li_pKey As Integer

		' Stops the loader from fetching external DTDs or entities referenced by the XML.
		loXmlDataSource.XmlResolver = Nothing

		If String.IsNullOrEmpty(as_xml) Then
			' False converts to 0 here, the "nothing found" code.
			Return False
		End If

		Try
			'Set the document's XML to ensure all nodes are found, including child nodes.
			loXmlDataSource.LoadXml(as_xml)

			Select Case ao_sourceType
				Case SourceType.Quote
					lo_xml = loXmlDataSource.GetElementsByTagName("quotehdr_quoteno")
				Case SourceType.QuoteLine
					lo_xml = loXmlDataSource.GetElementsByTagName("quotelne_lineid")
				Case SourceType.Company
					lo_xml = loXmlDataSource.GetElementsByTagName("company_compno")
				Case SourceType.Division
					lo_xml = loXmlDataSource.GetElementsByTagName("division_divno")
				Case SourceType.Contact
					lo_xml = loXmlDataSource.GetElementsByTagName("contact_contno")
				Case SourceType.Lead
					lo_xml = loXmlDataSource.GetElementsByTagName("lead_leadno")
				Case SourceType.Problem
					lo_xml = loXmlDataSource.GetElementsByTagName("problem_probno")
				Case SourceType.Campaign
					lo_xml = loXmlDataSource.GetElementsByTagName("campaign_campaignid")
				Case SourceType.CampaignActivity
					lo_xml = loXmlDataSource.GetElementsByTagName("campaignactivity_campaignactivityid")
				' Reached by integers cast to SourceType outside the defined members.
				Case Else
					Return -2
			End Select

			' Matches by exact, case-sensitive name anywhere in the document; only the first match
			' is read.
			If lo_xml.Count > 0 Then
				' Empty text, decimals or values beyond Int32 range give -4.
				If Integer.TryParse(lo_xml.Item(0).InnerText, li_pKey) = True Then
					Return li_pKey
				Else
					Return -4
				End If
			Else
				Return -3
			End If

		Catch errXmlDataSource As System.Xml.XmlException
			Return -1
		End Try
	End Function

	''' <summary>
	''' Retrives the text field within a XML by tagname provided.
	''' </summary>
	''' <param name="as_sourceTagName"></param>
	''' <param name="as_xml"></param>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Shared Function GetField(ByVal as_sourceTagName As String, ByVal as_xml As String) As String
		Dim loXmlDataSource As System.Xml.XmlDocument = New System.Xml.XmlDocument()
		Dim lo_xml As System.Xml.XmlNodeList

		loXmlDataSource.XmlResolver = Nothing

		If String.IsNullOrEmpty(as_xml) Then
			Return ""
		End If

		Try
			'Set the document's XML to ensure all nodes are found, including child nodes.
			loXmlDataSource.LoadXml(as_xml)

			lo_xml = loXmlDataSource.GetElementsByTagName(as_sourceTagName)

			' Absent tag, empty input and malformed XML all return "", like an empty element.
			If lo_xml.Count > 0 Then
				Return lo_xml.Item(0).InnerText
			Else
				Return ""
			End If

		Catch errXmlDataSource As System.Xml.XmlException
			Return ""
		End Try
	End Function
#End Region
End Class
