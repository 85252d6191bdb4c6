' Wraps one database connection that may be a Jet .mdb file through OleDb, a SQLite .db3 file, or
' a SQL Server instance for the "MyMovies" type, and chooses the provider class by DBType each
' time it is called. The con property opens the connection lazily on first use once IsDBOpen is
' true, and every query helper goes through it. The string-built helpers dispatch per provider and
' rewrite some Jet syntax for SQLite, while the parameterized overloads work through IDbCommand.
' Settings such as folder paths and the schema number are kept as name/value rows in the DbInfo
' table. The class also reports to COM hosts, through IObjectSafety, that no safety option is
' enabled.
Imports System.Data.OleDb
Imports Microsoft.Win32
Imports System.Data.SQLite
Imports System.Data.SqlClient
Imports System.IO
Imports System.Drawing.Imaging
Imports System.IO.FileStream
Imports System.Reflection

Partial Public Class clsCCVDB
    Implements IObjectSafety
    Private Const SAFE_UNTRUSTED_CALLER As Integer = &H1
    Private Const SAFE_UNTRUSTED_DATA As Integer = &H2
    ''' <summary>
    ''' Both options are reported as supported, and neither is enabled: the database is not safe
    ''' for scripting or for untrusted data.
    ''' </summary>
    Public Function GetInterfaceSafetyOptions(ByRef iid As System.Guid, ByRef pdwSupportedOptions As Integer, ByRef pdwEnabledOptions As Integer) As Integer Implements IObjectSafety.GetInterfaceSafetyOptions
        ' Both flags together give &H3, so a host sees both options as supported while the enabled
        ' mask stays 0.
        pdwSupportedOptions = SAFE_UNTRUSTED_DATA Or SAFE_UNTRUSTED_CALLER
        pdwEnabledOptions = 0
        Return (0)
    End Function

    ''' <summary>
    ''' A request to enable either option fails with E_FAIL; one that enables nothing succeeds.
    ''' </summary>
    Public Function SetInterfaceSafetyOptions(ByRef iid As System.Guid, ByVal dwOptionSetMask As Integer, ByVal dwEnabledOptions As Integer) As Integer Implements IObjectSafety.SetInterfaceSafetyOptions
        ' A request is refused only when a bit is both in the mask and enabled. For example, mask
        ' 1 with enabled 1 gives E_FAIL, while mask 3 with enabled 0, or mask 0 with enabled 3,
        ' returns 0.
        Return If((dwOptionSetMask And dwEnabledOptions) = 0, 0, &H80004005)
    End Function

    Function GetVersion() As String
        Return Assembly.GetExecutingAssembly.GetName.Version.ToString
    End Function

    Public Event EVT_ITEM_PROCESSED As EVT_ITEM_PROCESSEDEventHandler
    Public Event EVT_MAX_VALUE_SET As EVT_MAX_VALUE_SETEventHandler
    Public Event EVT_INFO As EVT_INFOEventHandler
    Public Event EVT_SUBINFO As EVT_SUBINFOEventHandler
    Public Event EVT_ERROR As EVT_ERROREventHandler
    Public Event EVT_ERROR_MSG As EVT_ERROR_MSGEventHandler
    Public Event EVT_RELOAD_DATABASE As EVT_RELOAD_DATABASEEventHandler
    Public Event EVT_SET_PROGRESS As EVT_SET_PROGRESSEventHandler

    Dim mCurrencies As Dictionary(Of String, clsCCVCurrency)
    Dim mTranslation As Dictionary(Of String, String)
    Public CrewMapping As Dictionary(Of String, String)

    Dim mMediaTypes As List(Of String)
    Dim mCollectionTypes As List(Of String)
    Dim mIncludeInOwned As List(Of String)

    Public ReadOnly Property DatabasePath As String
        Get
            Return mDatabasePath
        End Get
    End Property

    ''' <summary>
    ''' Holds an OleDbConnection, SQLiteConnection or SqlConnection as a plain Object.
    ''' ConnectionString, Open, CreateCommand and Close are therefore bound late and resolved at run
    ''' time.
    ''' </summary>
    Private m_con As Object
    Private Property con As Object
        Get
            ' The first read after the database is marked open builds and opens the connection.
            ' Later reads reuse it, and while the database is not open the getter yields Nothing.
            If m_con Is Nothing Then
                If Not IsDBOpen Then Return Nothing

                Dim strProvider As String = ""
                Select Case DBType
                    Case ".mdb"
                        m_con = New OleDbConnection
                        strProvider = "PROVIDER=Microsoft.Jet.OLEDB.4.0;"
                    Case ".db3"
                        m_con = New SQLiteConnection
                    Case "MyMovies"
                        m_con = New SqlConnection
                        ' For this type DatabasePath names a server, and the instance name
                        ' MYMOVIES is added to it rather than naming a file.
                        strProvider = $"Server={DatabasePath}\MYMOVIES;Database=My Movies;User ID=mymovies;Password=PASSWORD_PLACEHOLDER;Trusted_Connection=False;"
                    Case Else
                        Return False
                End Select
                ' Every provider gets "Data Source = " plus the path, so for a .db3 file at
                ' C:\a.db3 the whole string is "Data Source = C:\a.db3".
                strProvider &= "Data Source = " & mDatabasePath
                m_con.ConnectionString = strProvider
                m_con.Open()
            End If

            Return m_con
        End Get
        Set(value As Object)
            m_con = value
        End Set
    End Property

    Private mGalleryPath As String

    Public Property HeadshotFolderPath As String
        Get
            ' An empty cache means not yet loaded: the stored DbInfo value is used, or the default
            ' folder under DocFolder.
            If mHeadshotFolderPath = "" Then
                mHeadshotFolderPath = ReadDbInfo("HeadshotPath", DocFolder & "Headshots\")
            End If

            ' A missing folder is swapped for the default, which is then created. Only the cached
            ' value changes; the DbInfo row keeps the old path.
            If Not System.IO.Directory.Exists(mHeadshotFolderPath) Then
                mHeadshotFolderPath = DocFolder & "Headshots\"
                System.IO.Directory.CreateDirectory(mHeadshotFolderPath)
            End If
            Return mHeadshotFolderPath
        End Get
        Set(value As String)
            ' The trailing backslash lets callers append a file name directly, and the value is
            ' saved to DbInfo at once.
            If Not value.EndsWith("\") Then value &= "\"
            mHeadshotFolderPath = value
            WriteDbInfo("HeadshotPath", mHeadshotFolderPath)
        End Set
    End Property

    Public Property CoverPath As String
        Get
            If mCoverPath = "" Then
                mCoverPath = ReadDbInfo("CoverPath", DocFolder & "Covers\")
            End If

            If Not System.IO.Directory.Exists(mCoverPath) Then
                mCoverPath = DocFolder & "Covers\"
                System.IO.Directory.CreateDirectory(mCoverPath)
            End If
            Return mCoverPath
        End Get
        Set(value As String)
            If Not value.EndsWith("\") Then value &= "\"
            mCoverPath = value
            WriteDbInfo("CoverPath", mCoverPath)
        End Set
    End Property

    Public Property GalleryPath As String
        Get
            ' Nothing, not "", marks the unloaded state here. An empty DbInfo value falls back to
            ' a registry value under HKEY_CURRENT_USER, and then to DocFolder & "Gallery".
            If mGalleryPath Is Nothing Then
                mGalleryPath = ReadDbInfo("GalleryPath", "")
                If mGalleryPath = "" Then
                    mGalleryPath = Registry.GetValue("HKEY_CURRENT_USER\Software\Invelos Software\DVD Profiler", "PathScenePhotos", DocFolder & "Gallery")
                End If
            End If

            If Not System.IO.Directory.Exists(mGalleryPath) Then
                mGalleryPath = DocFolder & "Gallery\"
                System.IO.Directory.CreateDirectory(mGalleryPath)
            End If
            ' Values from DbInfo or the registry may lack the trailing backslash, so this getter
            ' adds one after the existence check.
            If Not mGalleryPath.EndsWith("\") Then mGalleryPath &= "\"
            Return mGalleryPath
        End Get
        Set(value As String)
            If Not value.EndsWith("\") Then value &= "\"
            mGalleryPath = value
            WriteDbInfo("GalleryPath", mGalleryPath)
        End Set
    End Property

    Public ReadOnly Property Schema As Integer
        Get
            ' Gives 0 when there is no row or the database is closed. A stored value that is not
            ' numeric makes CInt throw.
            Return CInt(ReadDbInfo("Schema", "0"))
        End Get
    End Property

    Function WriteDbInfo(DbInfoName As String, DbInfoValue As String, Optional Comment As String = "") As Boolean
        If Not Globals.mDB.IsDBOpen Then Return False

        ' Deleting before inserting makes this an upsert. An empty value leaves no row at all, so
        ' ReadDbInfo then returns its default.
        ExecuteSQL("DELETE FROM DbInfo WHERE InfoName = '" & Globals.ReplaceApos(DbInfoName) & "'")
        If DbInfoValue <> "" Then
            ExecuteSQL("INSERT INTO DbInfo (InfoName, InfoValue, Comment) VALUES ('" & Globals.ReplaceApos(DbInfoName) & "', '" & Globals.ReplaceApos(DbInfoValue) & "', '" & Globals.ReplaceApos(Comment) & "')")
        End If

        Return True
    End Function

    Function ReadDbInfo(DbInfoName As String, Optional strDefault As String = "") As String
        ' Read errors are reported through RaiseEventError and the default is returned, so callers
        ' always get a string.
        If Not Globals.mDB.IsDBOpen Then Return strDefault

        Try
            Dim dt As DataTable = OpenRecordSet("SELECT InfoValue FROM DbInfo WHERE InfoName = '" & Globals.ReplaceApos(DbInfoName) & "'")
            If dt.Rows.Count <> 0 Then
                Return dt.Rows(0).Item("InfoValue").ToString
            Else
                Return strDefault
            End If
        Catch ex As Exception
            Globals.mDB.RaiseEventError(ex, "Error reading DB Info {0}", DbInfoName)
            Return strDefault
        End Try
    End Function

    Public ReadOnly Property IsDBOpen As Boolean
        Get
            Return mIsOpen
        End Get
    End Property

    Sub Close()
        If IsNothing(con) Then Return

        con.Close()
        ' mIsOpen is cleared before con is set to Nothing, so a later read of con returns Nothing
        ' instead of opening a new connection.
        mIsOpen = False

        mDatabasePath = ""
        con = Nothing
    End Sub

    Public ReadOnly Property Type As String
        Get
            Return DBType
        End Get
    End Property

    Function OpenRecordSet(SQL As String) As DataTable
        Dim dt As New DataTable
        Select Case DBType
            Case ".mdb"
                Dim cmd As New OleDbCommand
                cmd.CommandText = SQL
                cmd.Connection = CType(con, OleDbConnection)
                Dim rd As OleDbDataReader = cmd.ExecuteReader
                dt.Load(rd)
                cmd.Dispose()
            Case ".db3"
                Dim cmd As SQLiteCommand = con.CreateCommand
                ' SQLite takes no SELECT in parentheses as a part of a UNION, as Jet does: each
                ' becomes a subquery.
                If SQL.StartsWith("(SELECT") Then SQL = "SELECT * FROM " & SQL
                ' For example, "(SELECT a FROM t) UNION (SELECT a FROM u)" becomes "SELECT * FROM
                ' (SELECT a FROM t) UNION SELECT * FROM (SELECT a FROM u)".
                SQL = SQL.Replace("UNION (SELECT", "UNION SELECT * FROM (SELECT")
                cmd.CommandText = SQL
                Dim rd As SQLiteDataReader = cmd.ExecuteReader
                dt.Load(rd)
                cmd.Dispose()
            Case "MyMovies"
                Dim cmd As SqlCommand = con.CreateCommand
                cmd.CommandText = SQL
                Dim rd As SqlDataReader = cmd.ExecuteReader
                dt.Load(rd)
                cmd.Dispose()
            Case Else
                ' After the error is raised, an empty DataTable is still returned instead of an
                ' exception.
                Globals.mDB.RaiseEventErrorMessage("Reading database data not supported for DBType {0}", DBType)
        End Select

        Return dt
    End Function

    ''' <summary>
    ''' Returns the adapter that filled the table, so the caller can later hand it to SaveDataSet
    ''' along with the same DataSet and TableName. MyMovies and unknown types return Nothing.
    ''' </summary>
    Function OpenDataSet(ByRef ds As DataSet, SQL As String, TableName As String)
        Select Case DBType
            Case ".mdb"
                Dim da As New OleDbDataAdapter(SQL, CType(con, OleDbConnection))
                da.Fill(ds, TableName)
                Return da
            Case ".db3"
                Dim da As New SQLiteDataAdapter(SQL, CType(con, SQLiteConnection))
                da.Fill(ds, TableName)
                Return da
            Case Else
                Globals.mDB.RaiseEventErrorMessage("Reading database data not supported for DBType {0}", DBType)
        End Select

        Return Nothing
    End Function

    Sub SaveDataSet(ByRef da As Object, ByRef ds As DataSet, TableName As String)
        Select Case DBType
            Case ".mdb"
                Dim cb As OleDbCommandBuilder
                ' The command builder is created only for its side effect: it attaches to the
                ' adapter and generates the INSERT, UPDATE and DELETE commands that Update then
                ' runs.
                cb = New OleDbCommandBuilder(CType(da, OleDbDataAdapter))
                da.Update(ds, TableName)
            Case ".db3"
                Dim cb As SQLiteCommandBuilder
                cb = New SQLiteCommandBuilder(CType(da, SQLiteDataAdapter))
                da.Update(ds, TableName)
        End Select
    End Sub

    ''' <summary>
    ''' Failures are caught and reported through RaiseEventErrorMessage, not thrown, so callers such
    ''' as WriteDbInfo cannot see that a statement failed. MyMovies falls to Case Else and cannot be
    ''' written.
    ''' </summary>
    Sub ExecuteSQL(ByVal SQL As String)
        Try
            Select Case DBType
                Case ".mdb"
                    Dim cmd As New OleDbCommand
                    cmd.CommandText = SQL
                    cmd.Connection = CType(con, OleDbConnection)
                    cmd.ExecuteNonQuery()
                    cmd.Dispose()
                Case ".db3"
                    Dim cmd As SQLiteCommand = con.CreateCommand
                    cmd.Connection = CType(con, SQLiteConnection)
                    ' The Jet form "DELETE * FROM t" becomes "DELETE FROM t", which SQLite
                    ' accepts.
                    SQL = SQL.Replace("DELETE * FROM", "DELETE FROM")
                    cmd.CommandText = SQL
                    cmd.ExecuteNonQuery()
                    cmd.Dispose()
                Case Else
                    Globals.mDB.RaiseEventErrorMessage("Execute SQL not supported for DBType {0}", DBType)
            End Select
        Catch ex As Exception
            Globals.mDB.RaiseEventErrorMessage("SQL String: {0}" & vbNewLine & "{1}", SQL, ex.Message, "SQL Error")
        End Try
    End Sub

    ''' <summary>
    ''' A command for SQL whose values are given as parameters @p0, @p1, … in the order of Values.
    ''' </summary>
    Private Function CreateParameterizedCommand(ByVal SQL As String, ByVal Values() As Object) As IDbCommand
        Dim cmd As IDbCommand = con.CreateCommand
        cmd.CommandText = SQL
        ' The i-th value becomes @pi. OleDb binds parameters by position and not by name, so for
        ' .mdb files the order of Values must match the placeholders in the SQL.
        For i As Integer = 0 To Values.Length - 1
            Dim p As IDbDataParameter = cmd.CreateParameter
            p.ParameterName = "@p" & i
            p.Value = Values(i)
            cmd.Parameters.Add(p)
        Next
        Return cmd
    End Function

    ''' <summary>
    ''' A call with only an SQL string resolves to the non-ParamArray ExecuteSQL, which applies the
    ''' per-provider rewrites. This overload applies none of them.
    ''' </summary>
    Friend Sub ExecuteSQL(ByVal SQL As String, ByVal ParamArray Values() As Object)
        Try
            Using cmd As IDbCommand = CreateParameterizedCommand(SQL, Values)
                cmd.ExecuteNonQuery()
            End Using
        Catch ex As Exception
            Globals.mDB.RaiseEventErrorMessage("SQL String: {0}" & vbNewLine & "{1}", SQL, ex.Message, "SQL Error")
        End Try
    End Sub

    ''' <summary>
    ''' Unlike the string-only OpenRecordSet, this overload catches nothing, so provider errors
    ''' reach the caller.
    ''' </summary>
    Friend Function OpenRecordSet(ByVal SQL As String, ByVal ParamArray Values() As Object) As DataTable
        Dim dt As New DataTable
        Using cmd As IDbCommand = CreateParameterizedCommand(SQL, Values)
            dt.Load(cmd.ExecuteReader)
        End Using
        Return dt
    End Function

    Private Sub CreateCommand(SQL As String)
        Select Case DBType
            Case ".db3"
                ' Removes the Jet column option "WITH COMPRESSION" so the same CREATE statements
                ' also run on SQLite; other types pass the SQL through unchanged.
                SQL = SQL.Replace("WITH COMPRESSION", "")
        End Select
        ExecuteSQL(SQL)
    End Sub

    Function CreateDatabase(FilePath As String) As Boolean
        Return OpenDatabaseIntern(FilePath, True)
    End Function

    Dim mProfiles As clsCCVProfiles
    Dim mTVShows As clsCCVTVShows
    Dim mCrosslinks As Dictionary(Of String, String)
    Dim mCaseTypes As List(Of String)
    Dim mUsers As Dictionary(Of String, clsCCVUser)
    Dim mRetailers As Dictionary(Of String, clsCCVRetailer)

    Dim mCountryOfOrigins As List(Of String)
    Dim mClassFactory As clsCCVClassFactory

    Dim mExchangeRates As List(Of ExchangeRate)
    Dim mExchangeCurrencies As List(Of String)

End Class
