' Keeps named SQL statements in an ordered collection, each carrying a Boolean filter flag, and
' finds them by name.
Imports System.Data.SQLite

Public Class clsCCVSQLQueries
  Inherits System.Collections.CollectionBase

  Default Public ReadOnly Property Item(ByVal index As Integer) As clsCCVSQLQuery
    Get
      Return CType(List(index), clsCCVSQLQuery)
    End Get
  End Property

  ''' <summary>
  ''' A linear search returns the first query whose Name equals SQLName, or Nothing when none does,
  ''' so callers must check for Nothing.
  ''' </summary>
  Public Function GetItemByName(ByVal SQLName As String) As clsCCVSQLQuery
    For Each objQuery As clsCCVSQLQuery In List
      If objQuery.Name = SQLName Then
        Return objQuery
      End If
    Next
    Return Nothing
  End Function

  ''' <summary>
  ''' Returns the same instance it was given so the call can be used inline. No name check is made,
  ''' so GetItemByName finds only the earlier of two queries sharing a name.
  ''' </summary>
  Public Function AddSQLQuery(ByVal value As clsCCVSQLQuery) As clsCCVSQLQuery
    List.Add(value)
    Return value
  End Function

  Public Function Add() As clsCCVSQLQuery
    ' List.Add returns the new item's index, which the default Item property turns back into the
    ' freshly created query.
    Return Me(List.Add(New clsCCVSQLQuery))
  End Function

  Public Function Contains(ByVal value As clsCCVSQLQuery) As Boolean
    Return List.Contains(value)
  End Function

  Public Function IndexOf(ByVal value As clsCCVSQLQuery) As Integer
    Return List.IndexOf(value)
  End Function

  Public Overloads Sub Insert(ByVal index As Integer, ByVal value As clsCCVSQLQuery)
    List.Insert(index, value)
  End Sub

  Public Overloads Sub Remove(ByVal value As clsCCVSQLQuery)
    List.Remove(value)
  End Sub

End Class

Public Class clsCCVSQLQuery
  Private mName As String
  Private mStatement As String
  Private mIsFilter As Boolean = False

  Public Property Name() As String
    Get
      Return mName
    End Get
    Set(ByVal value As String)
      mName = value
    End Set
  End Property

  Public Property Statement() As String
    Get
      Return mStatement
    End Get
    Set(ByVal value As String)
      mStatement = value
    End Set
  End Property

  Public Property IsFilter() As Boolean
    Get
      Return mIsFilter
    End Get
    Set(ByVal value As Boolean)
      mIsFilter = value
    End Set
  End Property

End Class
