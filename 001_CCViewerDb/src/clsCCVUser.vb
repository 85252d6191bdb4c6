''' <summary>
''' Holds a user's name and contact details and writes them to XML. First and last names are not
''' stored; both are rebuilt from the single full Name on every read.
''' </summary>
Public Class clsCCVUser
    'Define members of class
    Private mName As String = ""
    Private mPhoneNumber As String = ""
    Private mEmailAddress As String = ""
    Private mIsActive As Boolean = True
    'Define properties
    Public Property Name As String
        Get
            Return mName
        End Get
        Set(ByVal value As String)
            mName = value
        End Set
    End Property

    Public Property PhoneNumber As String
        Get
            Return mPhoneNumber
        End Get
        Set(ByVal value As String)
            mPhoneNumber = value
        End Set
    End Property

    Public Property EmailAddress As String
        Get
            Return mEmailAddress
        End Get
        Set(ByVal value As String)
            mEmailAddress = value
        End Set
    End Property

    Public Property IsActive As Boolean
        Get
            Return mIsActive
        End Get
        Set(ByVal value As Boolean)
            mIsActive = value
        End Set
    End Property

    'Helper properties
    Public ReadOnly Property FirstName As String
        Get
            Return Split(SplitUpUserName(mName), "|")(0)
        End Get
    End Property

    Public ReadOnly Property LastName As String
        Get
            ' SplitUpUserName always puts one "|" between the two parts, so index 1 exists even
            ' for a one-word name.
            Return Split(SplitUpUserName(mName), "|")(1)
        End Get
    End Property

    ''' <summary>
    ''' The last space-separated word becomes the last name and all earlier words the first name:
    ''' "Mary Ann Smith" gives UBound 2 and returns "Mary Ann|Smith", while "Mary" returns "Mary|".
    ''' Consecutive spaces make empty words, so "Ann  Lee" returns "Ann |Lee".
    ''' </summary>
    Private Function SplitUpUserName(ByVal UserName As String) As String
        'split the full name in firstname and lastname
        Dim names() As String
        names = Split(UserName, " ")
        Dim strFirstName As String, strLastName As String
        strFirstName = "" : strLastName = ""
        Select Case UBound(names)
            Case 0
                strFirstName = names(0)
            Case 1
                strFirstName = names(0)
                strLastName = names(1)
            Case Is >= 2
                strFirstName = names(0)
                strLastName = names(UBound(names))
                For iCount As Integer = 1 To UBound(names) - 1
                    strFirstName = strFirstName & " " & names(iCount)
                Next iCount
        End Select
        Return strFirstName & "|" & strLastName
    End Function

    ''' <summary>
    ''' Profiler3 and Android write the names as attributes and add e-mail and phone only when
    ''' IncludeAdditionalInfo is set. Profiler2 and Viewer write child elements and always include
    ''' phone and e-mail. Any other export type produces an empty User element.
    ''' </summary>
    Public Sub WriteXML(ByVal XMLWriter As System.Xml.XmlWriter, ByVal ExportType As clsCCVDB.CCVExportType, ByVal IncludeAdditionalInfo As Boolean)
        'Write starting element
        XMLWriter.WriteStartElement("User")
        'Write elements
        If ExportType = clsCCVDB.CCVExportType.Profiler3 Or ExportType = clsCCVDB.CCVExportType.Android Then
            XMLWriter.WriteAttributeString("FirstName", FirstName)
            XMLWriter.WriteAttributeString("LastName", LastName)
            If (IncludeAdditionalInfo) Then
                XMLWriter.WriteAttributeString("EmailAddress", EmailAddress)
                XMLWriter.WriteAttributeString("PhoneNumber", PhoneNumber)
            End If
        ElseIf ExportType = clsCCVDB.CCVExportType.Profiler2 Or ExportType = clsCCVDB.CCVExportType.Viewer Then
            XMLWriter.WriteElementString("FirstName", FirstName)
            XMLWriter.WriteElementString("LastName", LastName)
            XMLWriter.WriteElementString("PhoneNumber", PhoneNumber)
            XMLWriter.WriteElementString("EmailAddress", EmailAddress)
        End If
        'Write end element
        XMLWriter.WriteEndElement()
    End Sub
End Class
