' Copies one file from a source protocol to a destination protocol as an asynchronous item, and
' can keep per-transfer settings in an integration item's settings profile. Start runs Transfer,
' which pulls the source stream through ProtocolGet and hands it to ProtocolSet; IsFileNewer
' compares their timestamps. Settings are read and written only once SaveDetails is true and
' SetIntegrationItem has supplied the item and its number.
Namespace File
Public Class FileTransfer
    Inherits WeldaVan.Integration.ASyncItem


    Private io_integrationItem As Integration.BatchIntegrationItem
    Private ib_saveDetails As Boolean = False
    Private ii_uniqueNumber As Integer

    Private io_getProtocol As FileTransferProtocol
    Private io_setProtocol As FileTransferProtocol
    Private io_transferTime As TimeSpan

    Public Sub New()
    End Sub

    Public Sub New(ByVal ao_getProtocol As FileTransferProtocol, ByVal ao_setProtocol As FileTransferProtocol)
        Me.io_getProtocol = ao_getProtocol
        Me.io_setProtocol = ao_setProtocol
    End Sub

    Public Property ProtocolGet As FileTransferProtocol
        Get
            Return Me.io_getProtocol
        End Get
        Set(value As FileTransferProtocol)
            Me.io_getProtocol = value
        End Set
    End Property

    Public Property ProtocolSet As FileTransferProtocol
        Get
            Return Me.io_setProtocol
        End Get
        Set(value As FileTransferProtocol)
            Me.io_setProtocol = value
        End Set
    End Property

    Public Overridable Sub Transfer()
        ' Both protocols must be set first. The source stream is saved to the destination, then
        ' Flush closes and forgets it, so the next transfer opens a fresh stream.
        Me.ProtocolSet.SaveFile(Me.ProtocolGet.GetFile())
        Me.ProtocolGet.Flush()
    End Sub

    ''' <summary>
    ''' Returns true when the destination is missing or the source timestamp is strictly later;
    ''' equal timestamps count as not newer.
    ''' </summary>
    Public Overridable Function IsFileNewer() As Boolean
        If Me.ProtocolSet.DoesFileExist() Then
            If Me.ProtocolGet.GetFileTimestamp() <= Me.ProtocolSet.GetFileTimestamp() Then
                Return False
            Else
                Return True
            End If
        Else
            Return True
        End If
    End Function

    Protected Overridable Sub SetTransferTime(ao_transferTime As TimeSpan)
        Me.io_transferTime = ao_transferTime
    End Sub

    ''' <summary>
    ''' Only SetTransferTime assigns this; until it is called the value is TimeSpan.Zero.
    ''' </summary>
    Public ReadOnly Property TransferTime As TimeSpan
        Get
            Return Me.io_transferTime
        End Get
    End Property

    Public Overrides Sub Start()
        Me.Transfer()
    End Sub

    ''' <summary>
    ''' The unique number keeps the settings of several transfers under one integration item apart.
    ''' </summary>
    Public Sub SetIntegrationItem(ao_integrationItem As Integration.BatchIntegrationItem, ai_uniqueNumber As Integer)
        Me.io_integrationItem = ao_integrationItem
        Me.ii_uniqueNumber = ai_uniqueNumber
    End Sub

    Public Function GetIntegrationItem() As Integration.BatchIntegrationItem
        Return Me.io_integrationItem
    End Function

    Public Property SaveDetails As Boolean
        Get
            Return Me.ib_saveDetails
        End Get
        Set(value As Boolean)
            Me.ib_saveDetails = value
        End Set
    End Property

    Public ReadOnly Property UniqueNumber As Integer
        Get
            Return Me.ii_uniqueNumber
        End Get
    End Property

    ''' <summary>
    ''' Guards the overridable hook with the same SaveDetails and integration-item check that
    ''' StoreSetting and LoadSetting use.
    ''' </summary>
    Private Sub _LoadSettings()
        If Me.SaveDetails AndAlso Me.io_integrationItem IsNot Nothing Then
            Me.LoadSettings()
        End If
    End Sub

    ''' <summary>
    ''' Please derive function to load settings for integration
    ''' </summary>
    Protected Overridable Sub LoadSettings()

    End Sub

    Private Sub _SaveSettings()
        If Me.SaveDetails AndAlso Me.io_integrationItem IsNot Nothing Then
            Me.SaveSettings()
        End If
    End Sub

    ''' <summary>
    ''' Please derive function to save settings for integration
    ''' </summary>
    Protected Overridable Sub SaveSettings()

    End Sub

    Public Overridable Sub StoreSetting(ByVal as_settingName As String, ByVal as_value As String)
        If Me.SaveDetails AndAlso Me.io_integrationItem IsNot Nothing Then
            ' Keys take the form FileTransfer:number:name, so UniqueNumber 3 and LastFile give
            ' FileTransfer:3:LastFile. Nothing is stored while the guard fails.
            Me.GetIntegrationItem.GetIntegrationItemSettings().GetSettingsProfile.Setting("FileTransfer:" & Me.UniqueNumber & ":" & as_settingName) = as_value
        End If
    End Sub

    ''' <summary>
    ''' Returns as_default when the stored value is empty, but returns an empty string, not the
    ''' default, when the guard fails.
    ''' </summary>
    Public Overridable Function LoadSetting(ByVal as_settingName As String, ByVal as_default As String) As String
        If Me.SaveDetails AndAlso Me.io_integrationItem IsNot Nothing Then
            Dim ls_value As String = Me.GetIntegrationItem.GetIntegrationItemSettings().GetSettingsProfile.Setting("FileTransfer:" & Me.UniqueNumber & ":" & as_settingName)
            If ls_value <> "" Then
                Return ls_value
            Else
                Return as_default
            End If
        End If

        Return ""
    End Function
End Class
End Namespace
