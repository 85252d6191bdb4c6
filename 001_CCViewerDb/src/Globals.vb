' Shared state and helpers for a database-backed viewer. The module holds the database object,
' lookup tables for localities and crew roles, a temp folder path and a version label, plus small
' helpers for strings, XML and hashing. mDB must be assigned before FillCrewType, ProfileDue or
' LoadReadBoolDatabaseSetting run. mLocalitiesXML must be loaded before FillLocalities runs.
' FillCrewType seeds a default crew mapping string into the database when none is stored, then
' passes the stored or default string to the database object. The XML helpers take a document and
' a node and read or create elements and attributes.
Imports System.Security.Cryptography


Module Globals

  Friend mDB As clsCCVDB
  Friend Localities As New Dictionary(Of Integer, String)
  ''' <summary>
  ''' Ends in a backslash so a file name can be appended directly.
  ''' </summary>
  Friend TempFolder As String = IO.Path.GetTempPath() & "CCViewer3\"
  ''' <summary>
  ''' The format puts the product name first, then Major.Minor.Revision, with Build last after the
  ''' word "Build".
  ''' </summary>
  Friend VersionString As String = String.Format("{4} {0}.{1}.{2} Build {3}",
                                  My.Application.Info.Version.Major,
                                  My.Application.Info.Version.Minor,
                                  My.Application.Info.Version.Revision,
                                  My.Application.Info.Version.Build,
                                  My.Application.Info.ProductName)

  Friend CrewType As New Dictionary(Of String, String)
  Friend mLocalitiesXML As New Xml.XmlDocument()

  ''' <summary>
  ''' Doubles single quotes so the text can sit inside a SQL string literal built by concatenation,
  ''' as ProfileDue does; for example O'Brien becomes O''Brien. Nothing becomes an empty string.
  ''' </summary>
  Friend Function ReplaceApos(ByVal str As String) As String
    If str Is Nothing Then
      Return ""
    Else
      Return str.Replace("'", "''")
    End If
  End Function

  ''' <summary>
  ''' Hashes the UTF-8 bytes of the string. BitConverter yields uppercase pairs joined by dashes
  ''' ("AB-CD-..."), so removing the dashes and lowercasing gives 32 lowercase hex characters.
  ''' </summary>
  Friend Function ComputeMD5(ByVal str As String) As String
    Dim s As Byte()
    Dim x As Byte()
    Dim md5 As New System.Security.Cryptography.MD5CryptoServiceProvider
    s = System.Text.Encoding.UTF8.GetBytes(str)
    x = md5.ComputeHash(s)
    Return BitConverter.ToString(x).Replace("-", "").ToLower
  End Function

  ''' <summary>
  ''' For input containing "T", the T becomes a space and only the first 19 characters ("yyyy-MM-dd
  ''' HH:mm:ss") are kept, which drops any fractional seconds or zone suffix. Such input must be at
  ''' least 19 characters long. Input without a T passes through unchanged, except that empty and
  ''' all-zero dates become the fixed fallback value.
  ''' </summary>
  Friend Function CorrectTimeStamp(ByVal TimeStamp As String) As String
    Dim TimeStamp2 As String
    If TimeStamp.Contains("T") = False Then
      TimeStamp2 = TimeStamp
    Else
      TimeStamp2 = TimeStamp.Replace("T", " ")
      TimeStamp2 = TimeStamp2.Substring(0, 19)
    End If
    If TimeStamp2 = "" Then TimeStamp2 = "1899-12-30"
    If TimeStamp2 = "0000-00-00" Then TimeStamp2 = "1899-12-30"
    Return TimeStamp2
  End Function

  ''' <summary>
  ''' NodeName is an XPath relative to ParentNode. A missing node and a node with empty text both
  ''' return DefaultValue.
  ''' </summary>
  Friend Function GetNodeValue(ByRef ParentNode As Xml.XmlNode, ByVal NodeName As String, Optional ByVal DefaultValue As String = "") As String
    Dim temp As Xml.XmlNode = ParentNode.SelectSingleNode(NodeName)
    If Not IsNothing(temp) Then
      If temp.InnerText = "" Then Return DefaultValue
      Return temp.InnerText
    Else
      Return DefaultValue
    End If

  End Function

  ''' <summary>
  ''' Scans the attributes for an exact, case-sensitive name match. A Nothing node or no match
  ''' returns DefaultValue.
  ''' </summary>
  Friend Function GetAttributValue(ByRef XMLNode As Xml.XmlNode, ByVal AttributName As String, Optional ByVal DefaultValue As String = "") As String

    If XMLNode Is Nothing Then Return DefaultValue
    Dim retValue As String = DefaultValue

    For Each Attribut As Xml.XmlAttribute In XMLNode.Attributes
      If Attribut.Name = AttributName Then
        retValue = Attribut.Value
        Return retValue
      End If
    Next

    Return DefaultValue
  End Function

  Friend Sub SetAttribute(ByRef XMLDoc As Xml.XmlDocument, ByRef XMLNode As Xml.XmlNode,
                         ByVal AttributeName As String, ByVal AttributeValue As String)
    Dim Attribut = XMLDoc.CreateAttribute(AttributeName)
    Attribut.Value = AttributeValue
    ' SetNamedItem replaces any existing attribute of the same name, so calling this again
    ' overwrites the value.
    XMLNode.Attributes.SetNamedItem(Attribut)
  End Sub

  Friend Function AppendNode(ByRef XMLDoc As Xml.XmlDocument, ByRef ParentNode As Xml.XmlNode,
                             ByVal NodeName As String, ByVal NodeValue As String) As Xml.XmlNode
    'erstellt einen neuen Node und h‰ngt ihn unten an den ParentNode an

    Dim elem As Xml.XmlNode = XMLDoc.CreateElement(NodeName)
    ' With an empty value the element is left with no text child at all.
    If NodeValue <> "" Then elem.InnerText = NodeValue

    ParentNode.AppendChild(elem)
    Return elem

  End Function

  ''' <summary>
  ''' Delegates with an empty value, so the new element gets no text.
  ''' </summary>
  Friend Function AppendNode(ByRef XMLDoc As Xml.XmlDocument, ByRef ParentNode As Xml.XmlNode,
                             ByVal NodeName As String)
    'erstellt einen neuen Node und h‰ngt ihn unten an den ParentNode an

    Return AppendNode(XMLDoc, ParentNode, NodeName, "")


  End Function

  ''' <summary>
  ''' Fixed literals, so the output does not depend on culture settings.
  ''' </summary>
  Friend Function ConvertBooleanToString(ByVal bool As Boolean) As String
    If bool = True Then Return "True"
    Return "False"
  End Function

  ''' <summary>
  ''' Invalid characters are removed rather than replaced, so an input made only of such characters
  ''' comes back empty.
  ''' </summary>
  Public Function ReplaceInvalidFileCharacters(InputString As String) As String
    Dim InvalidChars() As Char = IO.Path.GetInvalidFileNameChars()
    For Each sign In InvalidChars
      InputString = InputString.Replace(CStr(sign), "")
    Next
    Return InputString
  End Function


  ''' <summary>
  ''' Expects Locality elements under a Localities root, each with an ID and a Description
  ''' attribute. A missing ID makes Integer.Parse("") throw, and a duplicate ID makes Add throw.
  ''' Clearing first lets repeated calls rebuild the table.
  ''' </summary>
  Friend Sub FillLocalities()

    Localities.Clear()
    For Each LocalityNode As Xml.XmlNode In
     mLocalitiesXML.SelectSingleNode("Localities").SelectNodes("Locality")
      Localities.Add(Integer.Parse(GetAttributValue(LocalityNode, "ID", "")),
      GetAttributValue(LocalityNode, "Description", ""))
    Next
  End Sub

  Friend Sub FillCrewType()
    'Neu: füllt das Crewmapping in der DB falls nicht vorhanden


    CrewType.Clear()
    ' The database object gets a fresh dictionary; it is filled from the mapping string by
    ' UpdateCrewMap at the end.
    mDB.CrewMapping = New Dictionary(Of String, String)
    mDB.CrewMapping.Clear()

    CrewType.Add("Director", "Direction")
    CrewType.Add("Original Material By", "Writing")
    CrewType.Add("Screenwriter", "Writing")
    CrewType.Add("Writer", "Writing")
    CrewType.Add("Original Characters By", "Writing")
    CrewType.Add("Created By", "Writing")
    CrewType.Add("Story By", "Writing")
    CrewType.Add("Producer", "Production")
    CrewType.Add("Executive Producer", "Production")
    CrewType.Add("Director of Photography", "Cinematography")
    CrewType.Add("Cinematographer", "Cinematography")
    CrewType.Add("Film Editor", "Film Editing")
    CrewType.Add("Composer", "Music")
    CrewType.Add("Song Writer", "Music")
    CrewType.Add("Theme By", "Music")
    CrewType.Add("Sound", "Sound")
    CrewType.Add("Sound Designer", "Sound")
    CrewType.Add("Supervising Sound Editor", "Sound")
    CrewType.Add("Sound Editor", "Sound")
    CrewType.Add("Sound Re-Recording Mixer", "Sound")
    CrewType.Add("Production Sound Mixer", "Sound")
    CrewType.Add("Production Designer", "Art")
    CrewType.Add("Art Director", "Art")
    CrewType.Add("Costume Designer", "Art")
    CrewType.Add("Make-up Artist", "Art")
    CrewType.Add("Visual Effects", "Art")
    CrewType.Add("Make-up Effects", "Art")
    CrewType.Add("Creature Design", "Art")


    ' The stored value is "Role=Department" pairs separated by "|". The default is written only
    ' when nothing is stored, so a mapping already in the database is kept. The default string
    ' covers more roles than the in-memory CrewType table.
    Dim CrewMapStr As String = mDB.ReadDbInfo("CrewMapping", "")
    If CrewMapStr = "" Then
      'Noch keine Mapping in der DB, also schreib sie
      CrewMapStr = "Director=Direction|" &
    "Original Material By=Writing|" &
    "Screenwriter=Writing|" &
    "Writer=Writing|" &
    "Original Characters By=Writing|" &
    "Created By=Writing|" &
    "Story By=Writing|" &
    "Executive Story Editor=Writing|" &
    "Story Editor=Writing|" &
    "Producer=Production|" &
    "Executive Producer=Production|" &
    "Line Producer=Production|" &
    "Co-Producer=Production|" &
    "Director of Photography=Cinematography|" &
    "Cinematographer=Cinematography|" &
    "Supervising Film Editor=Film Editing|" &
    "Film Editor=Film Editing|" &
    "Composer=Music|" &
    "Song Writer=Music|" &
    "Theme By=Music|" &
    "Supervising Music Editor=Music|" &
    "Music Editor=Music|" &
    "Sound=Sound|" &
    "Sound Director=Sound|" &
    "Sound Supervisor=Sound|" &
    "Supervising Sound Editor=Sound|" &
    "Sound Editor=Sound|" &
    "Dubbing Editor=Sound|" &
    "Supervising Dialogue Editor=Sound|" &
    "Dialogue Editor=Sound|" &
    "Supervising ADR Editor=Sound|" &
    "ADR Editor=Sound|" &
    "Supervising Foley Editor=Sound|" &
    "Foley Editor=Sound|" &
    "Footsteps Editor=Sound|" &
    "Supervising Sound Effects Editor=Sound|" &
    "Sound Effects Editor=Sound|" &
    "Sound Design=Sound|" &
    "Sound Designer=Sound|" &
    "Sound Re-Recording Mixer=Sound|" &
    "Sound Mixer=Sound|" &
    "Dubbing Mixer=Sound|" &
    "Production Sound Mixer=Sound|" &
    "Location Sound=Sound|" &
    "Sound Recordist=Sound|" &
    "Production Designer=Art|" &
    "Supervising Art Director=Art|" &
    "Art Director=Art|" &
    "Set Decorator=Art|" &
    "Costume Designer=Art|" &
    "Make-up Artist=Art|" &
    "Make-up Effects=Art|" &
    "Creature Design=Art|" &
    "Visual Effects Supervisor=Art|" &
    "Visual Effects=Art|" &
    "Choreographer=Art"

      mDB.WriteDbInfo("CrewMapping", CrewMapStr, "Crew role mapping table for crew tree")
    End If

    mDB.UpdateCrewMap(CrewMapStr)
  End Sub

  ''' <summary>
  ''' Returns True once the due date is reached and no 'Returned' event exists for this user and
  ''' profile on or after that date. For example, due yesterday gives dayDiff 1 and the query runs;
  ''' if it finds no rows, the result is True. Due tomorrow gives -1, and False is returned without
  ''' querying.
  ''' </summary>
  Friend Function ProfileDue(ByVal LoanedDue As DateTime, ByVal UserID As String, ByVal ProfileID As String) As Boolean
    ProfileDue = False
    Dim dayDiff As Long = DateDiff("d", LoanedDue, Now)
    If dayDiff >= 0 Then
      ' EventTimeStamp is compared as text against 'yyyy-MM-dd', so the comparison depends on
      ' timestamps being stored in that sortable form.
      Dim dt As DataTable = mDB.OpenRecordSet("SELECT * FROM Events WHERE UserID = '" & ReplaceApos(UserID) & "' AND EventTimeStamp >= '" & LoanedDue.ToString("yyyy-MM-dd") & "' AND EventType = 'Returned' AND ProfileID = '" & ReplaceApos(ProfileID) & "'")
      If dt.Rows.Count = 0 Then
        ProfileDue = True
      End If
    End If
  End Function

  ''' <summary>
  ''' Empty or non-numeric values return DefaultValue. "0" gives False, and any other number, such
  ''' as "1" or "-1", gives True.
  ''' </summary>
  Public Function LoadReadBoolDatabaseSetting(ByVal InfoName As String, ByVal DefaultValue As Boolean) As Boolean
    Dim tempString As String = mDB.ReadDbInfo(InfoName, "")
    If tempString = "" Then Return DefaultValue

    If IsNumeric(tempString) Then
      If tempString = "0" Then Return False Else Return True
    Else
      Return DefaultValue
    End If
  End Function

End Module
