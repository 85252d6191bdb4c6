''' <summary>
''' Holds a studio name and an optional type, both defaulting to "", with constructors for neither,
''' name only, or name plus type; the last chains to the name-only one.
''' </summary>
Public Class clsCCVStudio
  Private mName As String = ""
  Private mType As String = ""

  Public Property Name() As String
    Get
      Return mName
    End Get
    Set(ByVal value As String)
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

  Public Sub New()
    ' Do nothing
  End Sub

  Public Sub New(ByVal StudioName As String)
    mName = StudioName
  End Sub

  Public Sub New(ByVal StudioName As String, ByVal StudioType As String)
    Me.New(StudioName)
    mType = StudioType
  End Sub
End Class
