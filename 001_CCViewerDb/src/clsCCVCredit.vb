' Holds one cast or crew credit: a person's name, role, birth year and role flags. It writes that
' credit as XML in the form each export type expects. The Role setter removes markers such as
' "(voice)" or "(uncredited)" from the incoming text and turns them into flags. The name parts are
' worked out from FullName by SplitUpCreditName only when first needed, and they stay cached in
' mListNames until FullName is set again. Lookups of the common name, aliases, headshot path and
' crew type maps go through mDB, and each WriteXML call emits whole elements inside a parent
' element the caller has already opened.
Imports System.Xml

Public Class clsCCVCredit
    ''' <summary>
    ''' Cache of exactly three entries (first, middle and last name) filled on first use by
    ''' SplitUpCreditName; an empty list means the current FullName has not been split yet.
    ''' </summary>
    Private mListNames As New List(Of String)
    Private mFullName As String = ""
    Private mRole As String = ""
    Private mBirthYear As Integer = 0
    Private mIsVoice As Boolean = False
    Private mIsUncredited As Boolean = False
    Private mIsCreditOnly As Boolean = False
    Private mIsRegular As Boolean = False
    Private mIsPuppeteer As Boolean = False
    Private mDubbingArtist As String = ""

    Public Sub New()

    End Sub

    ''' <summary>
    ''' Stores the name and role exactly as given, so markers in strRole are not turned into flags
    ''' here as they are by the Role setter.
    ''' </summary>
    Public Sub New(ByVal strName As String, ByVal strRole As String)
        mFullName = strName
        mRole = strRole
    End Sub

    Public Property FullName As String
        Get
            Return mFullName
        End Get
        Set(ByVal value As String)
            ' Nothing becomes an empty string, so FullName is never Nothing; clearing mListNames
            ' makes the next FirstName, MiddleName or LastName read split the new name.
            If value Is Nothing Then
                value = ""
            End If
            mFullName = value
            mListNames.Clear()
        End Set
    End Property

    Public Property Role As String
        Get
            Return mRole
        End Get
        Set(ByVal value As String)
            Dim strRef As String = value

            If strRef Is Nothing Then
                strRef = ""
            End If

            ' Markers are found without regard to case, then removed by their fixed spellings; for
            ' example "Himself (voice) (uncredited)" sets IsVoice and IsUncredited and leaves
            ' "Himself". Flags are only ever set to True here, never reset.
            If InStr(1, LCase(strRef), "(voice)") Then
                IsVoice = True
                strRef = Replace(strRef, " (Voice)", "")
                strRef = Replace(strRef, " (voice)", "")
                strRef = Replace(strRef, "(voice)", "")
            End If
            ' The prefix "(uncr" catches both the spelled-out and the abbreviated forms that are
            ' removed below.
            If InStr(1, LCase(strRef), "(uncr") Then
                IsUncredited = True
                strRef = Replace(strRef, " (uncredited)", "")
                strRef = Replace(strRef, " (Uncredited)", "")
                strRef = Replace(strRef, " (uncr)", "")
                strRef = Replace(strRef, " (uncr.)", "")
                strRef = Replace(strRef, " (uncred.)", "")
                strRef = Replace(strRef, "(uncredited)", "")
            End If

            ' Unlike the markers above, this match is case-sensitive, and the remaining text is
            ' trimmed.
            If InStr(1, strRef, "(credit only)") Then
                IsCreditOnly = True
                strRef = Trim(Replace(strRef, "(credit only)", ""))
            End If

            ' The puppeteer marker only sets the flag; the text stays in the stored role.
            If InStr(1, strRef, "(Puppeteer)") Then
                IsPuppeteer = True
            End If

            If strRef Is Nothing Then
                strRef = ""
            End If
            mRole = strRef
        End Set
    End Property

    Public Property BirthYear As Integer
        Get
            Return mBirthYear
        End Get
        Set(ByVal value As Integer)
            mBirthYear = value
        End Set
    End Property

    Public Property IsVoice As Boolean
        Get
            Return mIsVoice
        End Get
        Set(ByVal value As Boolean)
            mIsVoice = value
        End Set
    End Property

    Public Property IsUncredited As Boolean
        Get
            Return mIsUncredited
        End Get
        Set(ByVal value As Boolean)
            mIsUncredited = value
        End Set
    End Property

    Public Property IsCreditOnly As Boolean
        Get
            Return mIsCreditOnly
        End Get
        Set(ByVal value As Boolean)
            mIsCreditOnly = value
        End Set
    End Property

    Public Property IsRegular As Boolean
        Get
            Return mIsRegular
        End Get
        Set(ByVal value As Boolean)
            mIsRegular = value
        End Set
    End Property

    Public Property IsPuppeteer() As Boolean
        Get
            Return mIsPuppeteer
        End Get
        Set(ByVal value As Boolean)
            mIsPuppeteer = value
        End Set
    End Property

    Public ReadOnly Property FirstName As String
        Get
            ' Each name part property runs the split, which does real work once per FullName and
            ' always leaves three entries, so indexes 0 to 2 exist.
            SplitUpCreditName()
            Return mListNames(0)
        End Get
    End Property

    Public ReadOnly Property MiddleName As String
        Get
            SplitUpCreditName()
            Return mListNames(1)
        End Get
    End Property

    Public ReadOnly Property LastName As String
        Get
            SplitUpCreditName()
            Return mListNames(2)
        End Get
    End Property

    Public ReadOnly Property CommonName As String
        Get
            ' Without mDB, the credited name serves as the common name.
            If mDB Is Nothing Then
                Return FullName
            Else
                Return mDB.GetCommonName(FullName, BirthYear)
            End If
        End Get
    End Property

    Public Function GetAliasNames() As List(Of String)
        ' Looks up the aliases stored under this person's common name and birth year, sorted by
        ' alias name; the common name goes through ReplaceApos before it is placed inside the
        ' quoted SQL literal.
        Dim tblData As DataTable = mDB.OpenRecordSet("SELECT AliasName FROM Alias WHERE CommonName = '" _
            & ReplaceApos(CommonName) & "' AND BirthYear = " & BirthYear & " ORDER BY 1")
        Dim listRet As New List(Of String)

        For Each rowTmp As DataRow In tblData.Rows
            listRet.Add(rowTmp("AliasName").ToString)
        Next

        Return listRet
    End Function

    Public Sub SetNewName(ByVal FirstName As String, ByVal MiddleName As String, ByVal LastName As String)
        ' Joins the non-empty parts with single spaces, so ("Jean", "", "Reno") gives "Jean Reno",
        ' and assigns through FullName so the cached split is dropped.
        Dim strNewName As String = FirstName
        If MiddleName <> "" Then
            If strNewName <> "" Then strNewName = strNewName & " "
            strNewName = strNewName & MiddleName
        End If
        If LastName <> "" Then
            If strNewName <> "" Then strNewName = strNewName & " "
            strNewName = strNewName & LastName
        End If
        FullName = strNewName
    End Sub

    Private Sub SplitUpCreditName()
        'Try to guess firstname, middlename, lastname and put those values in the list
        'Only do this if we have not done this yet
        Dim strarrNames() As String
        Dim strFirst As String
        Dim strMid As String = ""
        Dim strLast As String = ""
        Dim lngIndex As Integer
        Dim lngStart As Integer
        Dim lngEnd As Integer
        Dim strCommon As String
        Dim strNext As String
        Dim bNextIsMiddleName As Boolean

        ' The name has already been split for the current FullName.
        If mListNames.Count <> 0 Then
            Exit Sub
        End If

        'Special case - complete first name
        If InStr(1, LCase(mFullName), " the ") _
        Or InStr(1, LCase(mFullName), "==") _
        Or Left$(mFullName, 4) = "The " Then
            ' Names containing " the " or "==", or starting with "The ", are kept whole as the
            ' first name, with empty middle and last names.
            mListNames.Add(mFullName)
            mListNames.Add("")
            mListNames.Add("")
            Exit Sub
        End If

        ' Splitting on single spaces turns an empty name into one empty word, which case 0 stores
        ' as an empty first name.
        strarrNames = Split(mFullName, " ")

        strFirst = ""
        strMid = ""
        strLast = ""

        ' UBound is the word count minus one: one word is a first name only, two are first and
        ' last, and three or more go through the title, suffix and particle handling below.
        Select Case UBound(strarrNames)
            Case 0
                strFirst = strarrNames(0)
            Case 1
                strFirst = strarrNames(0)
                strLast = strarrNames(1)
            Case Is >= 2

                strFirst = strarrNames(0)
                strCommon = LCase(strFirst)

                'Title name, add first name
                lngStart = 0
                lngEnd = UBound(strarrNames)

                ' A leading title pulls the next word into the first name: "Sir Alec Guinness"
                ' gives first "Sir Alec", lngStart 1 and then 2, last "Guinness", and no words are
                ' left for the middle.
                Select Case strCommon
                    Case "sir", "lady", "madame", "de", "capt.", "lt.", "captain", _
                    "mr.", "miss", "mrs.", "ms.", "dr.", _
                    "ssgt.", "dr", "corporal", "constable", "sergeant", "reverend", "professor", _
                    "prof.", "dame", "inspector", "senator", "sen.", "queen", "king", "prince", "princess"
                        strFirst = strFirst & " " & strarrNames(1)
                        lngStart = 1
                End Select

                ' lngStart becomes the index of the first word that can still be part of the
                ' middle or last name.
                lngStart = lngStart + 1

                'Need at least one name
                strLast = strarrNames(lngEnd)
                strNext = LCase(strLast)

                ' A trailing suffix or a word with a parenthesis is joined to the word before it:
                ' "Sammy Davis Jr." gives last "Davis Jr." and first "Sammy", with nothing in
                ' between.
                If strNext = "sr." Or strNext = "jr." _
                Or strNext = "sr" Or strNext = "jr" _
                Or strNext = "junior" Or strNext = "senior" _
                Or strNext = "ii" Or strNext = "iii" _
                Or InStr(1, strNext, "(") Then
                    lngEnd = lngEnd - 1
                    strLast = strarrNames(lngEnd) & " " & strLast
                    ' A title took that word into the first name: there it is left out again.
                    If lngEnd < lngStart Then strFirst = strarrNames(0)
                End If

                ' lngEnd now points at the rightmost word not yet used in the last name; if it
                ' falls below lngStart, there are no middle words.
                lngEnd = lngEnd - 1

                If lngStart <= lngEnd Then
                    bNextIsMiddleName = False

                    ' Words are walked right to left, so particles next to the last name join it.
                    ' Once a word goes to the middle name, bNextIsMiddleName sends every word to its
                    ' left there too.
                    For lngIndex = lngEnd To lngStart Step -1
                        ' A word goes to the middle name in three cases: it does not end with a
                        ' comma and is not a short particle (two or three letters starting with d,
                        ' v, lo, mc, n, l or s, or "el", but not "lee"); it contains a period and
                        ' is not "St." or "v."; or a word to its right already went there.
                        ' "Michael J. Fox" puts "J." in the middle, while "Ludwig van Beethoven"
                        ' gives last name "van Beethoven".
                        If (Not (Right$(strarrNames(lngIndex), 1) = ",") _
                        And Not ((Len(strarrNames(lngIndex)) = 2 Or Len(strarrNames(lngIndex)) = 3) _
                        And (Left$(LCase(strarrNames(lngIndex)), 1) = "d" _
                            Or Left$(LCase(strarrNames(lngIndex)), 1) = "v" _
                            Or Left$(LCase(strarrNames(lngIndex)), 2) = "lo" _
                            Or Left$(LCase(strarrNames(lngIndex)), 2) = "mc" _
                            Or Left$(LCase(strarrNames(lngIndex)), 1) = "n" _
                            Or Left$(LCase(strarrNames(lngIndex)), 1) = "l" _
                            Or Left$(LCase(strarrNames(lngIndex)), 1) = "s" _
                            Or LCase(strarrNames(lngIndex)) = "el") _
                        And Not LCase(strarrNames(lngIndex)) = "lee")) _
                        Or (InStr(1, strarrNames(lngIndex), ".") And _
                        Not (LCase(strarrNames(lngIndex)) = "st." Or strarrNames(lngIndex) = "v.")) _
                        Or bNextIsMiddleName Then
                            strMid = strarrNames(lngIndex) & " " & strMid

                            bNextIsMiddleName = True
                        Else

                            strLast = strarrNames(lngIndex) & " " & strLast

                        End If
                    Next

                    If strMid <> "" Then
                        ' Drops the trailing space left because each middle word is prepended with
                        ' a space after it.
                        strMid = Left$(strMid, Len(strMid) - 1)
                    End If
                End If
        End Select

        ' Always adds three entries, which the name part properties index directly.
        mListNames.Add(strFirst)
        mListNames.Add(strMid)
        mListNames.Add(strLast)
    End Sub

    Public Function GetHeadshotFilePath() As String
        ' The path comes from mDB; HasHeadShot only tests whether a file exists at that path.
        Return mDB.GetHeadshotFilePath(FullName, BirthYear)
    End Function

    Public Function HasHeadShot() As Boolean
        Return System.IO.File.Exists(GetHeadshotFilePath)
    End Function

    Public Property DubbingArtist As String
        Get
            Return mDubbingArtist
        End Get
        Set(value As String)
            ' Nothing is stored as an empty string, which the Android export treats as having no
            ' dubbing artist.
            If value Is Nothing Then
                value = ""
            End If
            mDubbingArtist = value
        End Set
    End Property

    Public Overloads Sub WriteXML(ByRef XMLWriter As XmlWriter, ByVal ExportType As clsCCVDB.CCVExportType, ByVal IsCast As Boolean, ByVal OnlyAsCredited As Boolean)
        ' Each branch writes the element or elements for the export format chosen by ExportType;
        ' an ExportType that matches no branch writes nothing.
        If ExportType = clsCCVDB.CCVExportType.Profiler3 Then
            Dim strAppendRole As String = Role
            'Assumes element already added
            If strAppendRole.StartsWith("[Div") Then
                'Divider
                XMLWriter.WriteStartElement("Divider")
                XMLWriter.WriteAttributeString("Caption", FullName)
                ' Only these four divider tags get a Type attribute; any other role starting with
                ' "[Div", such as "[Divider]", writes the caption alone.
                Select Case strAppendRole
                    Case "[DivEpisode]"
                        XMLWriter.WriteAttributeString("Type", "Episode")
                    Case "[DivGroup]"
                        XMLWriter.WriteAttributeString("Type", "Group")
                    Case "[DivEnd]"
                        XMLWriter.WriteAttributeString("Type", "EndDiv")
                    Case "[DivTeam]"
                        XMLWriter.WriteAttributeString("Type", "Team")
                End Select
                XMLWriter.WriteEndElement()
            Else
                Dim strCommon As String
                Dim strCreditedName As String
                ' A scratch credit used only to split the chosen name into parts, without touching
                ' this credit's own cache.
                Dim oTempCredit As New clsCCVCredit
                strCreditedName = ""
                ' The name parts come from the common name only when it differs from FullName and
                ' OnlyAsCredited is not set, and FullName then goes to CreditedAs; in every other
                ' case CreditedAs is written empty.
                strCommon = mDB.GetCommonName(FullName, BirthYear.ToString)

                'Also write commonname if different
                If Not (strCommon = FullName Or OnlyAsCredited) Then
                    'Credited name differs from commonname -> add as CreditedAs
                    strCreditedName = FullName
                    oTempCredit.FullName = strCommon
                Else
                    'Copy values so that we do not need to differentiate between the two for the rest of the code
                    oTempCredit.FullName = FullName
                End If

                If IsCast Then
                    XMLWriter.WriteStartElement("Actor")
                Else
                    XMLWriter.WriteStartElement("Credit")
                End If

                XMLWriter.WriteAttributeString("FirstName", oTempCredit.FirstName)
                XMLWriter.WriteAttributeString("MiddleName", oTempCredit.MiddleName)
                XMLWriter.WriteAttributeString("LastName", oTempCredit.LastName)
                XMLWriter.WriteAttributeString("BirthYear", BirthYear.ToString)

                ' Cast roles carry no voice or uncredited text here because those go out as
                ' separate attributes below; only the credit-only marker is added back to the
                ' role.
                If IsCreditOnly Then strAppendRole = strAppendRole & " (credit only)"

                If IsCast Then
                    XMLWriter.WriteAttributeString("Role", strAppendRole)
                Else
                    ' A role known in GetDPCrewTypes is written with its mapped type and the role
                    ' as subtype; otherwise CrewMapping or "Other" gives the type, and the subtype
                    ' is "Custom".
                    If mDB.GetDPCrewTypes.ContainsKey(Role) Then
                        XMLWriter.WriteAttributeString("CreditType", mDB.GetDPCrewTypes.Item(Role))
                        XMLWriter.WriteAttributeString("CreditSubtype", Role)
                    Else
                        If mDB.CrewMapping.ContainsKey(Role) Then
                            XMLWriter.WriteAttributeString("CreditType", mDB.CrewMapping.Item(Role))
                        Else
                            XMLWriter.WriteAttributeString("CreditType", "Other")
                        End If
                        XMLWriter.WriteAttributeString("CreditSubtype", "Custom")
                    End If
                End If

                XMLWriter.WriteAttributeString("CreditedAs", strCreditedName)

                If IsCast Then
                    XMLWriter.WriteAttributeString("Voice", ConvertBooleanToString(IsVoice).ToLower)
                    XMLWriter.WriteAttributeString("Uncredited", ConvertBooleanToString(IsUncredited).ToLower)
                    XMLWriter.WriteAttributeString("Puppeteer", ConvertBooleanToString(IsPuppeteer).ToLower)
                Else
                    ' CustomRole is written for every role not in GetDPCrewTypes, and for DP roles
                    ' only when the credit is uncredited, so the uncredited marker still reaches
                    ' the output.
                    If mDB.GetDPCrewTypes.ContainsKey(Role) Then
                        If IsUncredited Then
                            XMLWriter.WriteAttributeString("CustomRole", Role & " (uncredited)")
                        End If
                    Else
                        Dim strCustomRole As String = Role
                        If IsUncredited Then
                            strCustomRole &= " (uncredited)"
                        End If
                        XMLWriter.WriteAttributeString("CustomRole", strCustomRole)
                    End If
                End If

                XMLWriter.WriteEndElement()
            End If
        ElseIf ExportType = clsCCVDB.CCVExportType.Profiler2 Then
            If IsCast Then
                XMLWriter.WriteStartElement("Actor")
                ' Profiler2 writes the name parts and the role as child elements, with the
                ' uncredited and voice markers appended to the role text, for example "Narrator
                ' (voice)".
                XMLWriter.WriteElementString("FirstName", FirstName)

                WriteXMLElement(XMLWriter, "MiddleName", MiddleName, True)
                WriteXMLElement(XMLWriter, "LastName", LastName, True)

                Dim strAppendRole As String = Role
                If IsUncredited Then strAppendRole = strAppendRole & " (uncredited)"
                If IsVoice Then strAppendRole = strAppendRole & " (voice)"
                strAppendRole = strAppendRole.Trim

                XMLWriter.WriteElementString("Role", strAppendRole)
                XMLWriter.WriteEndElement()
            Else
                XMLWriter.WriteStartElement("Credit")
                XMLWriter.WriteElementString("FirstName", FirstName)

                WriteXMLElement(XMLWriter, "MiddleName", MiddleName, True)
                WriteXMLElement(XMLWriter, "LastName", LastName, True)

                ' There is no key check here; for Profiler2, clsCCVCredits.WriteXML passes only
                ' crew whose role is in GetDPCrewTypes.
                XMLWriter.WriteElementString("CreditType", mDB.GetDPCrewTypes.Item(Role))
                XMLWriter.WriteElementString("CreditSubtype", Role)
                XMLWriter.WriteEndElement()
            End If

        ElseIf ExportType = clsCCVDB.CCVExportType.Viewer Or ExportType = clsCCVDB.CCVExportType.TV Then
            If IsCast Then
                XMLWriter.WriteStartElement("CastMember")
            Else
                XMLWriter.WriteStartElement("CrewMember")
            End If
            ' Viewer and TV write every field as a child element, defaults included, and add
            ' DubbingArtist only for cast.
            WriteXMLElement(XMLWriter, "Name", FullName, True)
            WriteXMLElement(XMLWriter, "Role", Role, True)
            WriteXMLElement(XMLWriter, "BirthYear", BirthYear.ToString, True)
            WriteXMLElement(XMLWriter, "IsUncredited", ConvertBooleanToString(IsUncredited), True)
            WriteXMLElement(XMLWriter, "IsVoice", ConvertBooleanToString(IsVoice), True)
            WriteXMLElement(XMLWriter, "IsCreditOnly", ConvertBooleanToString(IsCreditOnly), True)
            WriteXMLElement(XMLWriter, "IsRegular", ConvertBooleanToString(IsRegular), True)
            If IsCast Then
                WriteXMLElement(XMLWriter, "DubbingArtist", DubbingArtist, True)
            End If
            XMLWriter.WriteEndElement()

        ElseIf ExportType = clsCCVDB.CCVExportType.Android Then
            If IsCast Then
                XMLWriter.WriteStartElement("CastMember")
            Else
                XMLWriter.WriteStartElement("CrewMember")
            End If
            ' Android writes attributes and leaves out defaults: a BirthYear of 0, false flags and
            ' an empty DubbingArtist are omitted.
            XMLWriter.WriteAttributeString("Name", FullName)
            XMLWriter.WriteAttributeString("Role", Role)
            If BirthYear <> 0 Then XMLWriter.WriteAttributeString("BirthYear", BirthYear.ToString)
            If IsUncredited Then XMLWriter.WriteAttributeString("IsUncredited", ConvertBooleanToString(IsUncredited))
            If IsVoice Then XMLWriter.WriteAttributeString("IsVoice", ConvertBooleanToString(IsVoice))
            If IsCreditOnly Then XMLWriter.WriteAttributeString("IsCreditOnly", ConvertBooleanToString(IsCreditOnly))
            If IsRegular Then XMLWriter.WriteAttributeString("IsRegular", ConvertBooleanToString(IsRegular))
            If IsCast AndAlso Not DubbingArtist = "" Then XMLWriter.WriteAttributeString("DubbingArtist", DubbingArtist)
            XMLWriter.WriteEndElement()
        End If
    End Sub
End Class
