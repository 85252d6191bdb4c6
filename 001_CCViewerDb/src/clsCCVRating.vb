''' <summary>
''' Resolves a rating's description, minimum age and variant by looking up the current Locality,
''' RatingSystem and Rating strings in the shared mLocalitiesXML document. It also lists the rating
''' systems and ratings available for a locality. Every lookup walks Localities/Locality nodes
''' matched on their Description attribute, then their Ratings children matched on Description, then
''' Rating children matched on Name. The properties hold no XML themselves, so results change as
''' soon as any key is set. The two-argument constructor fixes locality and system so GetRatings can
''' be filled before a rating is chosen.
''' </summary>
Public Class clsCCVRating

  Private mRating As String = ""
  Private mRatingDetails As String = ""
  Private mRatingSystem As String = ""
  Private mLocality As String = ""

  Public Property Rating() As String
    Get
      Return mRating
    End Get
    Set(ByVal value As String)
      mRating = value
    End Set
  End Property

  ''' <summary>
  ''' Returns the Description attribute of the first Rating node reached by the three-level match,
  ''' so later duplicates are never consulted; "" comes back when any level fails to match.
  ''' </summary>
  Public ReadOnly Property RatingDescription() As String
    Get
      Dim objLocality As Xml.XmlNode
      Dim objRatingSystem As Xml.XmlNode
      Dim objRating As Xml.XmlNode

      For Each objLocality In mLocalitiesXML.SelectSingleNode("Localities").SelectNodes("Locality")
        If Me.Locality = GetAttributValue(objLocality, "Description", "") Then
          For Each objRatingSystem In objLocality.SelectNodes("Ratings")
            If Me.RatingSystem = GetAttributValue(objRatingSystem, "Description", "") Then
              For Each objRating In objRatingSystem.SelectNodes("Rating")
                If Me.Rating = GetAttributValue(objRating, "Name", "") Then
                  Return GetAttributValue(objRating, "Description", "")
                End If
              Next
            End If
          Next
        End If
      Next

      Return ""

    End Get
  End Property

  Public ReadOnly Property RatingAge() As Integer
    Get
      Dim objLocality As Xml.XmlNode
      Dim objRatingSystem As Xml.XmlNode
      Dim objRating As Xml.XmlNode

      For Each objLocality In mLocalitiesXML.SelectSingleNode("Localities").SelectNodes("Locality")
        If Me.Locality = GetAttributValue(objLocality, "Description", "") Then
          For Each objRatingSystem In objLocality.SelectNodes("Ratings")
            If Me.RatingSystem = GetAttributValue(objRatingSystem, "Description", "") Then
              For Each objRating In objRatingSystem.SelectNodes("Rating")
                If Me.Rating = GetAttributValue(objRating, "Name", "") Then
                  ' Integer.Parse throws on an Age attribute that is not an integer, so a bad
                  ' entry surfaces here rather than as 0.
                  Return Integer.Parse(GetAttributValue(objRating, "Age", "0"))
                End If
              Next
            End If
          Next
        End If
      Next

      ' Zero is also the result for an unknown locality, system or rating, so a caller cannot tell
      ' "no match" from an age of 0.
      Return 0

    End Get
  End Property

  Public Property RatingDetails() As String
    Get
      Return mRatingDetails
    End Get
    Set(ByVal value As String)
      mRatingDetails = value
    End Set
  End Property

  Public Property RatingSystem() As String
    Get
      Return mRatingSystem
    End Get
    Set(ByVal value As String)
      mRatingSystem = value
    End Set
  End Property

  Public ReadOnly Property RatingVariant() As Integer
    Get
      Dim objLocality As Xml.XmlNode
      Dim objRatingSystem As Xml.XmlNode
      Dim objRating As Xml.XmlNode

      For Each objLocality In mLocalitiesXML.SelectSingleNode("Localities").SelectNodes("Locality")
        If Me.Locality = GetAttributValue(objLocality, "Description", "") Then
          For Each objRatingSystem In objLocality.SelectNodes("Ratings")
            If Me.RatingSystem = GetAttributValue(objRatingSystem, "Description", "") Then
              For Each objRating In objRatingSystem.SelectNodes("Rating")
                If Me.Rating = GetAttributValue(objRating, "Name", "") Then
                  ' Same walk as RatingAge but reads the Variant attribute; the same parse rule
                  ' and zero fallback apply.
                  Return Integer.Parse(GetAttributValue(objRating, "Variant", "0"))
                End If
              Next
            End If
          Next
        End If
      Next

      Return 0

    End Get
  End Property

  Public Property Locality() As String
    Get
      Return mLocality
    End Get
    Set(ByVal value As String)
      mLocality = value
    End Set
  End Property

  ''' <summary>
  ''' Collects the Description of every Ratings node under each Locality whose Description equals
  ''' Locality. RatingSystem is not consulted, duplicates are kept, and an unmatched locality yields
  ''' an empty list.
  ''' </summary>
  Public Function GetRatingSystems() As List(Of String)
    Dim lstRatingSystems As New List(Of String)
    Dim objLocality As Xml.XmlNode
    Dim objRatingSystem As Xml.XmlNode

    For Each objLocality In mLocalitiesXML.SelectSingleNode("Localities").SelectNodes("Locality")
      If Me.Locality = GetAttributValue(objLocality, "Description", "") Then
        For Each objRatingSystem In objLocality.SelectNodes("Ratings")
          lstRatingSystems.Add(GetAttributValue(objRatingSystem, "Description", ""))
        Next
      End If
    Next

    Return lstRatingSystems
  End Function

  ''' <summary>
  ''' Lists the Name of each Rating node under the matching locality and system, in document order,
  ''' regardless of the current Rating; the result is empty if either key does not match.
  ''' </summary>
  Public Function GetRatings() As List(Of String)
    Dim lstRatings As New List(Of String)
    Dim objLocality As Xml.XmlNode
    Dim objRatingSystem As Xml.XmlNode
    Dim objRating As Xml.XmlNode

    For Each objLocality In mLocalitiesXML.SelectSingleNode("Localities").SelectNodes("Locality")
      If Me.Locality = GetAttributValue(objLocality, "Description", "") Then
        For Each objRatingSystem In objLocality.SelectNodes("Ratings")
          If Me.RatingSystem = GetAttributValue(objRatingSystem, "Description", "") Then
            For Each objRating In objRatingSystem.SelectNodes("Rating")
              lstRatings.Add(GetAttributValue(objRating, "Name", ""))
            Next
          End If
        Next
      End If
    Next

    Return lstRatings
  End Function

  Public Sub New(ByVal strLocality As String, ByVal strRatingSystem As String)
    mLocality = strLocality
    mRatingSystem = strRatingSystem
  End Sub

  Public Sub New()
  End Sub

End Class
