''' <summary>
''' One row of table Currencies.
''' </summary>
Public Class clsCCVCurrency

  Public Property ID As String = ""
  Public Property Name As String = ""
  Public Property Symbol As String = ""

End Class

''' <summary>
''' One row of table CurrencyRates: one unit of Currency_From is worth ConversionValue of Currency_To.
''' </summary>
Public Class ExchangeRate

  Public Property ExchangeDate As Date
  Public Property Currency_From As String = ""
  Public Property Currency_To As String = ""
  Public Property ConversionValue As Double

End Class
