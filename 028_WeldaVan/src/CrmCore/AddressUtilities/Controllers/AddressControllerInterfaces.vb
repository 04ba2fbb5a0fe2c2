Namespace CrmCore.AddressUtilities.Controllers

  ''' <summary>
  ''' What the address change dialog asks of its controller (division or B2C): the country list,
  ''' saving the CRM and accounts addresses, and copying one address onto the other.
  ''' </summary>
  Public Interface IAddressChangeController
    Function GetCountryList(ByVal showCode As Boolean) As List(Of ComboBoxItem)
    Function SaveAddressDetails(ByVal divno As String, ByVal opco As String, ByRef p365Data As AddressDetails, ByRef acntData As AddressDetails) As String
    Sub TransferAddressDetails(ByRef fromData As AddressDetails, ByRef toData As AddressDetails)
  End Interface

  ''' <summary>
  ''' What the delivery address dialog asks of its controller.
  ''' </summary>
  Public Interface IDeliveryAddressController
    Sub PopulateContactAddress(ao_deliveryDetails As DeliveryDetails, Optional ai_contno As Integer = -1)
    Sub PopulateDivisionAddress(ao_deliveryDetails As DeliveryDetails, Optional ai_divno As Integer = -1)
    Sub PopulateLocationAddress(ao_deliveryDetails As DeliveryDetails, Optional ai_locationId As Integer = -1)
    Function SaveAddressDetails(ao_deliveryDetail As DeliveryDetails) As Boolean
    Function LoadAddressDetails(ai_quoteno As Integer) As DeliveryDetails
    Function LoadCountries() As List(Of String)
  End Interface

End Namespace
