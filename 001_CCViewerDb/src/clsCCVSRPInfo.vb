' Writes a suggested retail price with its currency in four export layouts. Profiler3 always emits
' an SRP element and Profiler2 always emits an SRPInfo wrapper. Viewer and Android emit nothing
' unless Currency is set, and any other export type writes nothing.
Imports System.Xml

Public Class clsCCVSRPInfo

  Private mCurrency As clsCCVCurrency
  Private mSRPValue As Double = 0

  Public Property Currency() As clsCCVCurrency
    Get
      Return mCurrency
    End Get
    Set(ByVal value As clsCCVCurrency)
      mCurrency = value
    End Set
  End Property

  Public Property SRPValue() As Double
    Get
      Return mSRPValue
    End Get
    Set(ByVal value As Double)
      mSRPValue = value
    End Set
  End Property

  Public Sub WriteXML(ByVal XMLWriter As XmlWriter, ByVal ExportType As clsCCVDB.CCVExportType)
    If ExportType = clsCCVDB.CCVExportType.Profiler3 Then
      XMLWriter.WriteStartElement("SRP")
      ' Without a currency the element is still written, with empty attributes and a value of 0,
      ' so the Profiler3 layout always contains SRP.
      If Me.Currency Is Nothing Then
        XMLWriter.WriteAttributeString("DenominationType", "")
        XMLWriter.WriteAttributeString("DenominationDesc", "")
        XMLWriter.WriteAttributeString("FormattedValue", "")
        XMLWriter.WriteValue("0")
      Else
        XMLWriter.WriteAttributeString("DenominationType", Me.Currency.ID)
        XMLWriter.WriteAttributeString("DenominationDesc", Me.Currency.Name)
        ' The symbol is prefixed to the value formatted with two decimals; with a dot as decimal
        ' separator, symbol "$" and 5 give "$5.00", and 12.5 gives "$12.50".
        XMLWriter.WriteAttributeString("FormattedValue", Me.Currency.Symbol & Format(Me.SRPValue, "#0.00"))
        XMLWriter.WriteValue(Me.SRPValue)
      End If
      XMLWriter.WriteEndElement()
    ElseIf ExportType = clsCCVDB.CCVExportType.Profiler2 Then
      XMLWriter.WriteStartElement("SRPInfo")
      If Not Me.Currency Is Nothing Then
        XMLWriter.WriteStartElement("SRP")
        ' Two WriteValue calls write adjacent text, so symbol "$" and 19.99 become the single
        ' content "$19.99".
        XMLWriter.WriteValue(Me.Currency.Symbol)
        XMLWriter.WriteValue(Me.SRPValue)
        XMLWriter.WriteEndElement()
        XMLWriter.WriteElementString("SRPCurrencyID", Me.Currency.ID)
        XMLWriter.WriteElementString("SRPCurrencyName", Me.Currency.Name)
      End If
      XMLWriter.WriteEndElement()
    ElseIf ExportType = clsCCVDB.CCVExportType.Viewer Then
      If Not Me.Currency Is Nothing Then
        XMLWriter.WriteStartElement("SRPInfo")
        ' CStr converts with the current culture, whereas WriteValue in the other layouts writes
        ' the double in XML's invariant form.
        XMLWriter.WriteElementString("SRPValue", CStr(Me.SRPValue))
        XMLWriter.WriteElementString("CurrencyID", Me.Currency.ID)
        XMLWriter.WriteElementString("CurrencySymbol", Me.Currency.Symbol)
        XMLWriter.WriteElementString("CurrencyName", Me.Currency.Name)
        XMLWriter.WriteEndElement()
      End If
    ElseIf ExportType = clsCCVDB.CCVExportType.Android Then
      If Not Me.Currency Is Nothing Then
        XMLWriter.WriteStartElement("SRPInfo")
        XMLWriter.WriteAttributeString("SRPValue", CStr(Me.SRPValue))
        XMLWriter.WriteAttributeString("CurrencyID", Me.Currency.ID)
        XMLWriter.WriteAttributeString("CurrencySymbol", Me.Currency.Symbol)
        XMLWriter.WriteAttributeString("CurrencyName", Me.Currency.Name)
        XMLWriter.WriteEndElement()
      End If
    End If
  End Sub

End Class
