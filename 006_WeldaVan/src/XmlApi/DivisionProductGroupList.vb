Imports PB = Sybase.PowerBuilder

Namespace XmlApi
    ''' <summary>
    ''' The type of list which contains a list of product grouping from division.
    ''' </summary>
    Public Class DivisionProductGroupList
        Inherits ListObject
        ''' <summary>
        ''' Initializes a new instance of the <see cref="DivisionProductGroupList"/> class.
        ''' </summary>
        Public Sub New()
            ' The parameterless constructor is the one COM clients use, and it binds the list to
            ' App.SharedInstance.
            MyClass.New(App.SharedInstance)
        End Sub

        ''' <summary>
        ''' Initializes a new instance of the <see cref="DivisionProductGroupList"/> class.
        ''' </summary>
        Public Sub New(appObject as App)
            ' AppObject set here is what GetNewInternalObject uses to reach the object factory.
            MyBase.New(appObject)

        End Sub

        ''' <summary>
        ''' Clear all data in list.
        ''' </summary>
        ''' <returns>Returns 1 if successful.</returns>
        Public Overrides Function ClearData() as Integer
            ' The overrides from here to SetSqlSelect add no behaviour. Each delegates unchanged
            ' to ListObject.
            Return MyBase.ClearData()

        End Function

        ''' <summary>
        ''' Returns the string value of a column value. User may specify either Column name or number.
        ''' </summary>
        ''' <param name="row">1 based row index to get value from.</param>
        ''' <param name="column">Name of column to retrieve item from.</param>
        ''' <returns></returns>
        Public Overrides Function GetItem(byval row as Integer, byval column as String) as String
            ' Row is 1 based. Out of range rows are left to the base to handle.
            Return MyBase.GetItem(row, column)

        End Function

        ''' <summary>
        ''' Returns the DateTime value of a column value. User may specify either Column name or number.
        ''' </summary>
        ''' <param name="row">1 based row index to get value from.</param>
        ''' <param name="column">Name of column to retrieve item from.</param>
        ''' <returns></returns>
        Public Overrides Function GetItemDateTime(byval row as Integer, byval column as String) as DateTime
            Return MyBase.GetItemDateTime(row, column)

        End Function

        ''' <summary>
        ''' Returns the Client Formatted string value of a column value. User may specify either Column name or number.
        ''' </summary>
        ''' <param name="row">1 based row index to get value from.</param>
        ''' <param name="column">Name of column to retrieve item from.</param>
        ''' <returns></returns>
        Public Overrides Function GetItemFormatted(byval row as Integer, byval column as String) as String
            Return MyBase.GetItemFormatted(row, column)

        End Function

        ''' <summary>
        ''' Returns the Double value of a column value. User may specify either Column name or number.
        ''' </summary>
        ''' <param name="row">1 based row index to get value from.</param>
        ''' <param name="column">Name of column to retrieve item from.</param>
        ''' <returns></returns>
        Public Overrides Function GetItemNumber(byval row as Integer, byval column as String) as Double
            Return MyBase.GetItemNumber(row, column)

        End Function

        ''' <summary>
        ''' Returns the string value of a column value. User may specify either Column name or number.
        ''' Alternate colon, semicolon, carriage return and linefeed are the ALT+ 58, 59, 13 and 10.
        ''' </summary>
        ''' <param name="row">1 based row index to get value from.</param>
        ''' <param name="column">Name of column to retrieve item from.</param>
        ''' <returns></returns>
        Public Overrides Function GetItemUrlEnc(byval row as Integer, byval column as String) as String
            Return MyBase.GetItemUrlEnc(row, column)

        End Function

        ''' <summary>
        ''' Serialize list data to xml.
        ''' </summary>
        ''' <returns></returns>
        Public Overrides Function GetXml() as String
            Return MyBase.GetXml()

        End Function

        ''' <summary>
        ''' Read only access to the objects XML schema (DTD).
        ''' </summary>
        ''' <returns>The XML schema.</returns>
        Public Overrides Function GetXmlDtd() as String
            Return MyBase.GetXmlDtd()

        End Function

        ''' <summary>
        ''' Returns the number of rows in the list.
        ''' </summary>
        ''' <returns></returns>
        Public Overrides Function RowCount() as Integer
            Return MyBase.RowCount()

        End Function

        ''' <summary>
        ''' Sets list data from given xml.
        ''' </summary>
        ''' <param name="xml">Xml to deserialize into list.</param>
        Public Overrides Function SetSourceXml(byval xml as String) as Integer
            Return MyBase.SetSourceXml(xml)

        End Function

        ''' <summary>
        ''' Saves DataWindow data to a file.
        ''' </summary>
        ''' <param name="filename">File to save to.</param>
        ''' <param name="savetype">Style of data to save. 0 = DataWindow native, 1 = CommaSeparatedValues, 2 = Xml, 
        ''' 3 = FilteredXml (Retrieve results), 4 = FilteredXml (Update results).</param>
        ''' <param name="includecolumnheaders">Whether to include column headers in file.</param>
        ''' <returns>Returns 1 if successful.</returns>
        Public Overrides Function SaveAs(byval filename as String, byval savetype as Integer, byval includecolumnheaders as Boolean) as Integer
            Return MyBase.SaveAs(filename, savetype, includecolumnheaders)

        End Function

        ''' <summary>
        ''' Frees memory used by list.
        ''' </summary>
        Public Shadows Sub Dispose()
            ' This is Shadows, not Overrides, so a call made through a ListObject reference
            ' reaches the base Dispose directly. Cleanup added here would be skipped in that case.
            MyBase.Dispose()

        End Sub

        ''' <summary>
        ''' Add column specific select criteria.
        ''' </summary>
        ''' <param name="field">Column name to add to select criteria.</param>
        ''' <param name="value">Value to assign to field criteria.</param>
        ''' <param name="matchtype">0 = Match exact, 1 = Match Beginning, 2 = Match containing</param>
        ''' <returns></returns>
        Public Overrides Function AddSelectCriteria(byval field as String, byval value as String, byval matchtype as Integer) as Integer
            ' Criteria accumulate across calls until ClearSelectCriteria restores the default sql.
            Return MyBase.AddSelectCriteria(field, value, matchtype)

        End Function

        ''' <summary>
        ''' Add select criteria to default sql select statement.
        ''' </summary>
        ''' <param name="sql">Sql to append to select statement.</param>
        ''' <returns></returns>
        Public Overrides Function AddSelectCriteriaSql(byval sql as String) as Integer
            ' The text is appended to the select as given, so it must be valid sql for that
            ' statement.
            Return MyBase.AddSelectCriteriaSql(sql)

        End Function

        ''' <summary>
        ''' Clears select criteria list and restores default sql to data source.
        ''' </summary>
        ''' <returns></returns>
        Public Overrides Function ClearSelectCriteria() as Integer
            Return MyBase.ClearSelectCriteria()

        End Function

        ''' <summary>
        ''' Returns the SqlSelect for the data source and the criteria set with by AddSelectCriteriaSql.
        ''' </summary>
        ''' <returns>Sql select as string.</returns>
        Public Overrides Function GetSqlSelect() as String
            Return MyBase.GetSqlSelect

        End Function

        ''' <summary>
        ''' Fills list object with data from db.
        ''' </summary>
        ''' <returns>Number of rows retrieved.</returns>
        Public Overrides Function Retrieve() as Integer
            Return MyBase.Retrieve()

        End Function

        ''' <summary>
        ''' Returns the active filter.
        ''' </summary>
        ''' <returns>Active filter as string.</returns>
        Public Overrides Function GetFilter() as String
            Return MyBase.GetFilter()

        End Function

        ''' <summary>
        ''' Sets a filter on the list.
        ''' </summary>
        ''' <param name="filter">The filter expression to apply.</param>
        ''' <returns></returns>
        Public Overrides Function SetFilter(byval filter as String) as Integer
            Return MyBase.SetFilter(filter)

        End Function

        ''' <summary>
        '''  Changes default sql to data source.
        ''' </summary>
        ''' <param name="sql">Select sql to use for data source.</param>
        ''' <returns></returns>
        Public Overrides Function SetSqlSelect(byval sql as String) as Integer
            Return MyBase.SetSqlSelect(sql)

        End Function

        Protected Overrides Function GetNewInternalObject() as Object
            ' The backing object comes from AppObject.ObjectFactory. This single call is what
            ' makes this a group list rather than a grouping list.
            Return AppObject.ObjectFactory.getdivproditemgrouplist()

        End Function

        ''' <summary>
        ''' Saves all updates to this list to db.
        ''' </summary>
        ''' <param name="autoCommit">Whether to automatically commit transaction.</param>
        ''' <returns>1 if successful.</returns>
        Public Function Save(byval autoCommit as Boolean) as Integer
            ' When autoCommit is False, committing is left to the caller. The result of the
            ' internal Save is returned unchanged.
            Return GetInternalObject().Save(autoCommit)

        End Function

    End Class

End namespace
