''' <summary>
''' One row of table AudioFormats.
''' </summary>
Public Class clsCCVAudioTrack

  Public Property Language As String = ""
  Public Property Compression As String = ""
  Public Property Channels As String = ""

End Class
