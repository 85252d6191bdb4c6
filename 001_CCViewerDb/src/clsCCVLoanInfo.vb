''' <summary>
''' Holds who borrowed an item and when it is due, and writes that as a LoanInfo element shaped for
''' each export type. A due date left at #12/30/1899# means no loan, so User is read only when the
''' date differs from it. Profiler3 and Profiler2 always write LoanInfo. Viewer and Android write it
''' only for a real loan, and other types write nothing.
''' </summary>
Public Class clsCCVLoanInfo
    Private mUser As clsCCVUser
    ''' <summary>
    ''' Starts at the no-loan sentinel, so a new instance counts as not loaned until LoanDue is set.
    ''' </summary>
    Private mLoanDue As Date = #12/30/1899#

    Public Property User() As clsCCVUser
        Get
            Return mUser
        End Get
        Set(ByVal Value As clsCCVUser)
            mUser = Value
        End Set
    End Property

    Public Property LoanDue() As Date
        Get
            Return mLoanDue
        End Get
        Set(ByVal Value As Date)
            mLoanDue = Value
        End Set
    End Property
    Public Sub WriteXML(ByVal XMLWriter As System.Xml.XmlWriter, ByVal ExportType As clsCCVDB.CCVExportType, ByVal ProfileID As String)
        If ExportType = clsCCVDB.CCVExportType.Profiler3 Then

            XMLWriter.WriteStartElement("LoanInfo")
            If LoanDue <> #12/30/1899# Then
                ' When ProfileDue returns False, Profiler3 reports Loaned false even though a due
                ' date is stored.
                If ProfileDue(LoanDue, User.Name, ProfileID) = True Then
                    XMLWriter.WriteElementString("Loaned", "true")
                    XMLWriter.WriteElementString("Due", LoanDue.ToString("yyyy-MM-dd"))
                    User.WriteXML(XMLWriter, ExportType, False)
                Else
                    XMLWriter.WriteElementString("Loaned", "false")
                End If
            Else
                XMLWriter.WriteElementString("Loaned", "false")
            End If
            XMLWriter.WriteEndElement()

        ElseIf ExportType = clsCCVDB.CCVExportType.Profiler2 Then

            XMLWriter.WriteStartElement("LoanInfo")
            If LoanDue <> #12/30/1899# Then
                ' ProfileDue only picks LoanedTo or LoanedToLast here; LoanedDue is written either
                ' way.
                If ProfileDue(LoanDue, User.Name, ProfileID) = True Then
                    XMLWriter.WriteElementString("LoanedTo", User.Name)
                Else
                    XMLWriter.WriteElementString("LoanedToLast", User.Name)
                End If
                XMLWriter.WriteElementString("LoanedDue", LoanDue.ToString("yyyy-MM-dd"))
            End If
            XMLWriter.WriteEndElement()

        ElseIf ExportType = clsCCVDB.CCVExportType.Viewer Or ExportType = clsCCVDB.CCVExportType.Android Then
            ' Unlike the Profiler branches, no empty LoanInfo element is written when there is no
            ' loan.
            If LoanDue <> #12/30/1899# Then
                XMLWriter.WriteStartElement("LoanInfo")
                XMLWriter.WriteElementString("User", User.Name)
                XMLWriter.WriteElementString("LoanedDue", LoanDue.ToString("yyyy-MM-dd"))
                XMLWriter.WriteEndElement()
            End If

        End If
    End Sub

End Class
