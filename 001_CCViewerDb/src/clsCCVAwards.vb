Imports System.Xml

''' <summary>
''' Holds awards in the order they are added and writes each one as nested Award, Category and Movie
''' elements, with the Movie text taken from GetNomineeString.
''' </summary>
Public Class clsCCVAwards
  Inherits System.Collections.CollectionBase

  Public Sub AddAward(ByVal value As clsCCVAward)
    List.Add(value)
  End Sub

  ''' <summary>
  ''' Writes the awards in the layout of the award export: Award, Category and Movie elements.
  ''' </summary>
  Public Sub WriteXML(ByVal XMLWriter As XmlWriter)
    XMLWriter.WriteStartElement("Awards")
    For Each objAward As clsCCVAward In List
      XMLWriter.WriteStartElement("Award")
      XMLWriter.WriteAttributeString("Name", objAward.AwardName)
      XMLWriter.WriteAttributeString("Year", objAward.AwardYear.ToString)
      XMLWriter.WriteStartElement("Category")
      XMLWriter.WriteAttributeString("Name", objAward.Category)
      XMLWriter.WriteStartElement("Movie")
      XMLWriter.WriteAttributeString("Name", objAward.MovieTitle)
      ' The movie year is written only when it is set and differs from the award year, so a 2001
      ' award for a 2000 film gets Year="2000" while a 2001 film gets none.
      If objAward.MovieYear <> 0 And objAward.MovieYear <> objAward.AwardYear Then
        XMLWriter.WriteAttributeString("Year", objAward.MovieYear.ToString)
      End If
      ' Losers get no Won attribute rather than "False".
      If objAward.HasWon Then XMLWriter.WriteAttributeString("Won", "True")
      XMLWriter.WriteString(objAward.GetNomineeString)
      ' These three closes end Movie, Category and Award, in that order.
      XMLWriter.WriteEndElement()
      XMLWriter.WriteEndElement()
      XMLWriter.WriteEndElement()
    Next
    XMLWriter.WriteEndElement()
  End Sub

End Class
