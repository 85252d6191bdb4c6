''' <summary>
''' New retailers start active. Name, Type and Website start as "" rather than Nothing.
''' </summary>
Public Class clsCCVRetailer
  Private mName As String = ""
  Private mType As String = ""
  Private mWebsite As String = ""
  Private mIsActive As Boolean = True

  Public Property Name() As String
    Get
      Return mName
    End Get
    Set(ByVal value As String)
      ' The value is stored unchecked, so assigning Nothing replaces the "" default and Name then
      ' returns Nothing.
      mName = value
    End Set
  End Property

  Public Property Type() As String
    Get
      Return mType
    End Get
    Set(ByVal value As String)
      mType = value
    End Set
  End Property

  ''' <summary>
  ''' Like Name, Type and Website accept any string, including Nothing, with no validation.
  ''' </summary>
  Public Property Website() As String
    Get
      Return mWebsite
    End Get
    Set(ByVal value As String)
      mWebsite = value
    End Set
  End Property

  Public Property IsActive() As Boolean
    Get
      Return mIsActive
    End Get
    Set(ByVal value As Boolean)
      ' Setting this changes only the flag.
      mIsActive = value
    End Set
  End Property

End Class
