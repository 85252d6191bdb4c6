' Holds one profile's purchase details (price, currency, date, retailer and gift giver) and writes
' them in the layout each export type expects. Price conversion is delegated to
' mDB.ConvertCurrency using the purchase date. When PurchasePlace or Currency is unset, its getter
' asks mDB to add a default entry and caches what mDB returns. Reading either property, including
' during export, can therefore add records through mDB.
Imports System.Xml

Public Class clsCCVPurchaseInfo

	Private mPrice As Double
	Private mDate As DateTime = #12/30/1899#
	Private mPurchasePlace As clsCCVRetailer
	Private mCurrency As clsCCVCurrency

	Private mIsGift As Boolean
	Private mReceivedFrom As clsCCVUser

	Public Property Price As Double
		Get
			Return mPrice
		End Get
		Set(value As Double)
			mPrice = value
		End Set
	End Property

	''' <summary>
	''' TargetCurrency is a currency ID; reading Currency here can create the USD default first.
	''' </summary>
	Public Function ConvertedPrice(TargetCurrency As String) As Double
		Return (mDB.ConvertCurrency(Me.Currency.ID, TargetCurrency, Price, PurchaseDate))
	End Function

	Public Property PurchaseDate As DateTime
		Get
			Return mDate
		End Get
		Set(value As DateTime)
			mDate = value
		End Set
	End Property
	''' <summary>
	''' Adds a retailer with empty name, type and website, then caches the entry fetched by the
	''' empty key, so later reads return the same object.
	''' </summary>
	Public Property PurchasePlace As clsCCVRetailer
		Get
			If (mPurchasePlace Is Nothing) Then
				mDB.AddRetailer("", "", "")
				mPurchasePlace = mDB.Retailers("")
			End If
			Return mPurchasePlace
		End Get
		Set(value As clsCCVRetailer)
			mPurchasePlace = value
		End Set
	End Property
	''' <summary>
	''' Falls back to a USD currency added through mDB; once it is cached, later reads skip the add.
	''' </summary>
	Public Property Currency As clsCCVCurrency
		Get
			If (mCurrency Is Nothing) Then
				mDB.AddCurrency("USD", "United States (Dollar)", "$")
				mCurrency = mDB.Currencies("USD")
			End If
			Return mCurrency
		End Get
		Set(value As clsCCVCurrency)
			mCurrency = value
		End Set
	End Property

	Public Property IsGift As Boolean
		Get
			Return mIsGift
		End Get
		Set(Value As Boolean)
			mIsGift = Value
		End Set
	End Property

	Public Property ReceivedFrom As clsCCVUser
		Get
			Return mReceivedFrom
		End Get
		Set(value As clsCCVUser)
			mReceivedFrom = value
		End Set
	End Property

	Public Sub WriteXML(XMLWriter As XmlWriter, ExportType As clsCCVDB.CCVExportType)

		If (ExportType = clsCCVDB.CCVExportType.Profiler3) Then
			XMLWriter.WriteStartElement("PurchaseInfo")
			' The Currency getter fills in a default when unset, so this check passes whenever mDB
			' returns a currency.
			If (Currency IsNot Nothing) Then
				' price and currency export
				XMLWriter.WriteStartElement("PurchasePrice")
				XMLWriter.WriteAttributeString("DenominationType", Currency.ID)
				XMLWriter.WriteAttributeString("DenominationDesc", Currency.Name)
				' FormattedValue joins the symbol with two decimals: symbol $ and Price 12.5 give
				' $12.50, with the decimal separator taken from the current culture.
				XMLWriter.WriteAttributeString("FormattedValue", Currency.Symbol & Format(Price, "#0.00"))
				XMLWriter.WriteValue(Price)
				XMLWriter.WriteEndElement() ' PurchasePrice
				XMLWriter.WriteElementString("PurchasePlace", PurchasePlace.Name)
				XMLWriter.WriteElementString("PurchasePlaceType", PurchasePlace.Type)
				XMLWriter.WriteElementString("PurchasePlaceWebsite", PurchasePlace.Website)
				XMLWriter.WriteElementString("PurchaseDate", PurchaseDate.ToString("yyyy-MM-dd"))
				XMLWriter.WriteElementString("ReceivedAsGift", ConvertBooleanToString(IsGift).ToLower)
				' Non-gifts still get a GiftFrom element, with empty name attributes and no phone
				' or email.
				If (IsGift) Then
					XMLWriter.WriteStartElement("GiftFrom")
					XMLWriter.WriteAttributeString("FirstName", ReceivedFrom.FirstName)
					XMLWriter.WriteAttributeString("LastName", ReceivedFrom.LastName)
					If (ReceivedFrom.PhoneNumber <> "") Then XMLWriter.WriteAttributeString("PhoneNumber", ReceivedFrom.PhoneNumber)
					If (ReceivedFrom.EmailAddress <> "") Then XMLWriter.WriteAttributeString("EmailAddress", ReceivedFrom.EmailAddress)
					XMLWriter.WriteEndElement() ' GiftFrom
				Else
					XMLWriter.WriteStartElement("GiftFrom")
					XMLWriter.WriteAttributeString("FirstName", "")
					XMLWriter.WriteAttributeString("LastName", "")
					XMLWriter.WriteEndElement() ' GiftFrom
				End If
			End If
			XMLWriter.WriteEndElement()
		ElseIf (ExportType = clsCCVDB.CCVExportType.Profiler2) Then
			XMLWriter.WriteStartElement("PurchaseInfo")
			If (Currency IsNot Nothing) Then
				' price and currency export
				XMLWriter.WriteStartElement("PurchasePriceInfo")
				XMLWriter.WriteStartElement("PurchasePrice")
				' Symbol and number are written back to back as the element text, so $ and 12.5
				' produce $12.5.
				XMLWriter.WriteValue(Currency.Symbol)
				XMLWriter.WriteValue(Price)
				XMLWriter.WriteEndElement() ' PurchasePrice
				XMLWriter.WriteElementString("PurchasePriceCurrencyID", Currency.ID)
				XMLWriter.WriteElementString("PurchasePriceCurrencyName", Currency.Name)
				XMLWriter.WriteEndElement() ' PurchasePriceInfo
				XMLWriter.WriteElementString("PurchaseDate", PurchaseDate.ToString("yyyy-MM-dd"))
				XMLWriter.WriteElementString("PurchasePlace", PurchasePlace.Name)
				XMLWriter.WriteElementString("PurchPlaceType", PurchasePlace.Type)
				XMLWriter.WriteElementString("PurchPlaceWebsite", PurchasePlace.Website)
			Else
				XMLWriter.WriteElementString("PurchasePriceInfo", "")
			End If
			XMLWriter.WriteEndElement()
		ElseIf (ExportType = clsCCVDB.CCVExportType.Viewer Or ExportType = clsCCVDB.CCVExportType.Android) Then
			XMLWriter.WriteStartElement("PurchaseInfo")
			XMLWriter.WriteStartElement("Price")
			XMLWriter.WriteValue(Price)
			XMLWriter.WriteEndElement()
			XMLWriter.WriteElementString("CurrencyID", Currency.ID)
			XMLWriter.WriteElementString("CurrencySymbol", Currency.Symbol)
			XMLWriter.WriteElementString("CurrencyName", Currency.Name)
			WriteXMLElement(XMLWriter, "PurchaseDate", PurchaseDate.ToString("yyyy-MM-dd"), True)
			XMLWriter.WriteStartElement("PurchasePlace")
			If (PurchasePlace.Name <> "") Then
				XMLWriter.WriteStartElement("RetailerName")
				XMLWriter.WriteAttributeString("IsActive", ConvertBooleanToString(PurchasePlace.IsActive))
				XMLWriter.WriteValue(PurchasePlace.Name)
				XMLWriter.WriteEndElement()
				WriteXMLElement(XMLWriter, "RetailerType", PurchasePlace.Type, True)
				WriteXMLElement(XMLWriter, "RetailerWebsite", PurchasePlace.Website, True)
			End If
			XMLWriter.WriteEndElement()
			XMLWriter.WriteElementString("IsGift", ConvertBooleanToString(IsGift))
			If (IsGift) Then
				' Only the giver's Name is written here, while the Profiler3 layout splits it into
				' first and last name attributes.
				XMLWriter.WriteElementString("ReceivedFrom", ReceivedFrom.Name)
			End If
			XMLWriter.WriteEndElement()
		End If

	End Sub

End Class
