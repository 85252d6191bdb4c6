' Opens a collection database and serves data derived from it: a Jet .mdb file built through ADOX,
' a SQLite .db3 file, or a MyMovies server found in the registry. Opening resets the cached lists,
' then builds or updates the schema, and the lazy getters refill their caches on first use.
' Exchange rates are read once, reordered so each currency pair appears in one direction, and then
' reused by ConvertCurrency. Other routines resize cover images, join them into a captioned strip,
' and zip the database and its image and script folders while reporting progress through
' ProgressEventArgs. Disc records write themselves to XML in a layout that depends on the export
' type.
Option Explicit On
Imports System.Drawing.Imaging
Imports CCViewerDb.My.Resources
Imports System.Drawing
Imports System.Xml
Imports SevenZip
Imports System.IO
Imports System.Data.OleDb
Imports System.Data.SQLite
Imports Microsoft.Win32
Imports System.Math

Partial Public Class clsCCVDB

#Region "Database connection"
    ''' <summary>
    ''' SeparateFields and DVDPro are aliases that share the values 1 and 2, so a test against
    ''' Profiler3 also matches SeparateFields, and a test against Profiler2 also matches DVDPro.
    ''' </summary>
    Public Enum CCVExportType
        Viewer = 0
        Profiler3 = 1
        Profiler2 = 2
        TV = 3
        Android = 4
        SeparateFields = Profiler3
        DVDPro = Profiler2
    End Enum

    ''' <summary>
    ''' Every handler except the reload one receives a ProgressEventArgs; the constructor used to
    ''' build it decides which of its fields carry data.
    ''' </summary>
    Public Delegate Sub EVT_ERROREventHandler(sender As Object, e As ProgressEventArgs)
    Public Delegate Sub EVT_ERROR_MSGEventHandler(sender As Object, e As ProgressEventArgs)
    Public Delegate Sub EVT_INFOEventHandler(sender As Object, e As ProgressEventArgs)
    Public Delegate Sub EVT_ITEM_PROCESSEDEventHandler(sender As Object, e As ProgressEventArgs)
    Public Delegate Sub EVT_MAX_VALUE_SETEventHandler(sender As Object, e As ProgressEventArgs)
    Public Delegate Sub EVT_RELOAD_DATABASEEventHandler(sender As Object, e As System.EventArgs)
    Public Delegate Sub EVT_SET_PROGRESSEventHandler(sender As Object, e As ProgressEventArgs)
    Public Delegate Sub EVT_SUBINFOEventHandler(sender As Object, e As ProgressEventArgs)

    ''' <summary>
    ''' Returns False when the MyMovies registry entry gives no server, or when creating a file
    ''' whose extension is neither .mdb nor .db3. Any database that is already open is closed first,
    ''' so a failed call still leaves nothing open.
    ''' </summary>
    Private Function OpenDatabaseIntern(FilePath As String, Create As Boolean) As Boolean
        Close()
        If FilePath = "MyMovies" Then
            DBType = "MyMovies"
            ' Registry.GetValue returns Nothing when the key is missing and the "" default when
            ' the value is; both mean there is no server.
            mDatabasePath = CStr(Registry.GetValue("HKEY_LOCAL_MACHINE\Software\My Movies", "Server", ""))
            If mDatabasePath = "" Then
                Return False
            End If
        Else
            ' DBType keeps the extension with its leading dot; for example "Coll.db3" gives
            ' ".db3", which the Select and the later schema step compare against.
            DBType = IO.Path.GetExtension(FilePath)
            mDatabasePath = FilePath
        End If
        If Create Then
            If File.Exists(FilePath) Then
                File.Delete(FilePath)
            End If
            Dim dbADOXCatalog As ADOX.Catalog
            Select Case DBType
                Case ".mdb"
                    ' The GUID is used as a COM class ID, and the late-bound object that comes
                    ' back is cast to ADOX.Catalog.
                    Dim ProgID As Guid = New Guid("00000602-0000-0010-8000-00AA006D2EA4")
                    dbADOXCatalog = CType(Activator.CreateInstance(System.Type.GetTypeFromCLSID(ProgID)), ADOX.Catalog)
                    ' Create only writes an empty Jet file; the tables are added afterwards by
                    ' CreateDatabaseTables.
                    dbADOXCatalog.Create("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & FilePath)
                    dbADOXCatalog = Nothing
                ' SQLite needs no catalog step here and goes straight on to CreateDatabaseTables.
                Case ".db3"
                Case Else
                    Return False
            End Select
        End If
        ' Clearing these caches makes the lazy getters reload from the newly opened database.
        ' Exchange rates and countries of origin are not cleared here; ReloadExchangeRates clears
        ' the rates.
        mHeadshotFolderPath = ""
        mCoverPath = ""
        mCurrencies = Nothing
        mUsers = Nothing
        mRetailers = Nothing
        mProfiles = Nothing
        mTVShows = Nothing
        mTranslation = Nothing
        mCaseTypes = Nothing
        mCrosslinks = Nothing
        mIsOpen = True
        If DBType = "MyMovies" Then
            'Nothing to do. Everything else is done by MyMovies.
        Else
            ' A new file gets the full schema, and an existing file goes through UpdateDatabase.
            If Create Then
                CreateDatabaseTables()
            Else
                UpdateDatabase()
            End If
        End If

        ' This runs on every successful open, MyMovies included.
        Globals.FillCrewType()
        Return True
    End Function

    ''' <summary>
    ''' Built once from the embedded COOs XML: it takes the Desc attribute of each COO node under
    ''' the root and sorts the result. Duplicates are kept, and the list is never rebuilt, even when
    ''' another database is opened.
    ''' </summary>
    Public ReadOnly Property CountryOfOrigins() As List(Of String)
        Get
            If mCountryOfOrigins Is Nothing Then
                mCountryOfOrigins = New List(Of String)
                Dim XMLDoc As XmlDocument = New XmlDocument()
                XMLDoc.LoadXml(My.Resources.COOs)
                Dim XMLnodeCOOs As XmlNode = XMLDoc.SelectSingleNode("COOs")
                Dim XMLnodeCOO As XmlNode
                For Each XMLnodeCOO In XMLnodeCOOs.SelectNodes("COO")
                    mCountryOfOrigins.Add(XMLnodeCOO.Attributes.GetNamedItem("Desc").Value)
                Next
                mCountryOfOrigins.Sort()
            End If
            Return mCountryOfOrigins
        End Get
    End Property

    Public ReadOnly Property ClassFactory() As Object
        Get
            If mClassFactory Is Nothing Then
                mClassFactory = New clsCCVClassFactory()
            End If
            Return mClassFactory
        End Get
    End Property

    ''' <summary>
    ''' When Globals.mDB is Nothing, an empty list is cached and returned. It stays cached until
    ''' ReloadExchangeRates or the setter clears it. Rows arrive ordered by the table's second,
    ''' third and first columns, and ConvertCurrency relies on that order when it picks a rate by
    ''' date.
    ''' </summary>
    Public Property ExchangeRates As List(Of ExchangeRate)
        Get
            If mExchangeRates Is Nothing Then
                mExchangeRates = New List(Of ExchangeRate)
                If Not Globals.mDB Is Nothing Then
                    Dim dtbRates As DataTable
                    dtbRates = OpenRecordSet("SELECT * FROM CurrencyRates ORDER BY 2, 3, 1")
                    For Each dtr As DataRow In dtbRates.Rows
                        Dim ExchangeRate As ExchangeRate = New ExchangeRate
                        Dim CurrencyID_from, CurrencyID_to As String
                        CurrencyID_from = dtr("CurrencyID_from").ToString
                        CurrencyID_to = dtr("CurrencyID_to").ToString
                        Dim ConversionValue As Double = 0
                        If Not IsDBNull(dtr("ConversionValue")) Then ConversionValue = CType(dtr("ConversionValue"), Double)
                        ' Normalizes each pair so that Currency_From sorts before Currency_To. For
                        ' example, USD->EUR at 0.92 is stored as EUR->USD at Round(1/0.92, 4) =
                        ' 1.087. A NULL rate is read as 0, and on a swapped row 1/0 yields Double
                        ' infinity.
                        If CurrencyID_from > CurrencyID_to Then
                            'Change currency order. Always use first order
                            CurrencyID_from = CurrencyID_to
                            CurrencyID_to = dtr("CurrencyID_from").ToString
                            'A conversion rate of EUR -> CHF = 1,1 is equal to CHF -> EUR = 1/1,1
                            ConversionValue = Round(1 / ConversionValue, 4)
                        End If
                        ' ExchangeDate is cast directly, so a NULL date throws an
                        ' InvalidCastException.
                        ExchangeRate.ExchangeDate = CType(dtr("ExchangeDate"), Date)
                        ExchangeRate.Currency_From = CurrencyID_from
                        ExchangeRate.Currency_To = CurrencyID_to
                        ExchangeRate.ConversionValue = ConversionValue
                        mExchangeRates.Add(ExchangeRate)
                    Next
                End If
            End If
            Return mExchangeRates
        End Get
        Set(value As List(Of ExchangeRate))
            mExchangeRates = value
        End Set
    End Property

    ''' <summary>
    ''' Setting the property to Nothing makes the next read go back to the table. The currency list
    ''' is cleared as well because it is derived from the rates.
    ''' </summary>
    Public Sub ReloadExchangeRates()
        'Force database read
        ExchangeRates = Nothing
        mExchangeCurrencies = Nothing
    End Sub

    ''' <summary>
    ''' Lists distinct currency IDs in the order they first appear across the pairs. For example,
    ''' the pairs CHF-EUR and EUR-USD give CHF, EUR, USD.
    ''' </summary>
    Public ReadOnly Property ExchangeCurrencies As List(Of String)
        Get
            If mExchangeCurrencies Is Nothing Then
                mExchangeCurrencies = New List(Of String)
                For Each ExchangeRate In ExchangeRates
                    If Not mExchangeCurrencies.Contains(ExchangeRate.Currency_From) Then
                        mExchangeCurrencies.Add(ExchangeRate.Currency_From)
                    End If
                    If Not mExchangeCurrencies.Contains(ExchangeRate.Currency_To) Then
                        mExchangeCurrencies.Add(ExchangeRate.Currency_To)
                    End If
                Next
            End If
            Return mExchangeCurrencies
        End Get
    End Property

    ''' <summary>
    ''' Identical IDs return Value unrounded. Otherwise the pair is put in the same order as the
    ''' normalized rates, and the rate is divided instead of multiplied when the order had to be
    ''' flipped. For example, 100 USD to EUR with EUR-&gt;USD at 1.087 gives 100/1.087 = 91.9963,
    ''' which is rounded to 92. When no rate exists for the pair, the result is -1.
    ''' </summary>
    Public Function ConvertCurrency(CurrencyID_From As String, CurrencyID_To As String, Value As Double, ExchangeDate As Date) As Double
        Dim ReverseCalculation As Boolean = False
        If CurrencyID_From = CurrencyID_To Then Return Value
        If CurrencyID_From > CurrencyID_To Then
            'Change currency order. Always use first order
            Dim TempStr As String = CurrencyID_From
            CurrencyID_From = CurrencyID_To
            CurrencyID_To = TempStr
            ReverseCalculation = True
        End If
        Dim Result = -1.0
        For Each ExchangeRate In ExchangeRates
            ' Each matching rate overwrites Result, so the last match that is not later than
            ' ExchangeDate wins. If even the first match is later, it is still used, because
            ' Result was still -1 when it was seen.
            If ExchangeRate.Currency_From <> CurrencyID_From Then Continue For
            If ExchangeRate.Currency_To <> CurrencyID_To Then Continue For
            If Result <> -1 And ExchangeRate.ExchangeDate > ExchangeDate Then
                Exit For
            End If
            If ReverseCalculation = False Then
                Result = ExchangeRate.ConversionValue * Value
            Else
                Result = Value / ExchangeRate.ConversionValue
            End If
        Next
        Return Round(Result, 2)
    End Function

    Public Property ChartTable As clsCCVChartTable
        Get
            Return mChartTable
        End Get
        Set(value As clsCCVChartTable)
            mChartTable = value
        End Set
    End Property

    Public Property FilteredProfileIDs As Collection
        Get
            Return mFilteredProfileIDs
        End Get
        Set(value As Collection)
            mFilteredProfileIDs = value
        End Set
    End Property

    ''' <summary>
    ''' Returns False when no cover file was found, including when MaxItems is 0; -1 means no limit.
    ''' Only covers that exist count toward MaxItems. A profile missing from GetProfiles is
    ''' constructed from its ID so that its cover path can still be resolved.
    ''' </summary>
    Public Function CreatePictureStrip(ProfileIDs As List(Of String), TargetFilePath As String, MaxItems As Integer, Caption As String, CoverWidth As Integer, BackGroundColor As Color, FontColor As Color) As Boolean
        Dim ImageList As List(Of Bitmap) = New List(Of Bitmap)
        Dim Height As Integer = 0
        Dim Width As Integer = 0
        Dim DrawAreaX As Integer = 0
        Dim Count As Integer = 0
        For Each ProfileID In ProfileIDs
            If Count = MaxItems And MaxItems <> -1 Then Exit For
            Dim Profile = GetProfiles.ItembyID(ProfileID)
            If Profile Is Nothing Then
                Profile = New clsCCVProfile(ProfileID)
            End If
            Dim CoverPath As String = Profile.GetFrontCoverPath
            If File.Exists(CoverPath) = False Then Continue For
            Dim Img As Bitmap
            ' Copying into a new Bitmap lets the image loaded by Image.FromFile, and the file lock
            ' it holds, be released right away.
            Using Cover As Image = Image.FromFile(CoverPath), Resized As Image = ResizeImage(Cover, CoverWidth)
                Img = New Bitmap(Resized)
            End Using
            If Img.Height > Height Then
                Height = Img.Height
            End If
            ' Adds a 2 px gap after each cover. For example, covers 100x150 and 100x140 give a
            ' strip 204 wide and 170 high (tallest + 20).
            Width = Width + Img.Width + 2
            ImageList.Add(Img)
            Count = Count + 1
        Next
        If Height = 0 Then Return False
        Dim Bitmap As New Bitmap(Width, 20 + Height)
        Using Graphics As Graphics = Graphics.FromImage(Bitmap)
            Graphics.Clear(BackGroundColor)
            DrawAreaX = 0
            For Each Img In ImageList
                ' Each cover is centred vertically below a 17 px caption band. In the example
                ' above, the 140-high cover is drawn at y = 17 + (75 - 70) = 22.
                Graphics.DrawImage(Img, New Rectangle(DrawAreaX, CInt(17 + (Height / 2 - Img.Height / 2)), Img.Width, Img.Height))
                DrawAreaX = DrawAreaX + Img.Width + 2
            Next
            Graphics.DrawString(GetString(Caption, Now), New System.Drawing.Font("Arial", 8.25), New SolidBrush(FontColor), 5, 2)
        End Using
        ' The format comes from the lower-cased extension. Anything other than .jpg or .png,
        ' ".jpeg" included, is written as BMP data under the given name.
        Dim extension As String = IO.Path.GetExtension(TargetFilePath).ToLower
        Select Case extension
            Case ".jpg"
                Bitmap.Save(TargetFilePath, ImageFormat.Jpeg)
            Case ".png"
                Bitmap.Save(TargetFilePath, ImageFormat.Png)
            Case Else
                Bitmap.Save(TargetFilePath, ImageFormat.Bmp)
        End Select
        For Each Img In ImageList
            Img.Dispose()
        Next
        Bitmap.Dispose()
        Return True
    End Function

    ''' <summary>
    ''' Returns False when the source is missing, when the destination exists and OverwriteExisting
    ''' is False, or when loading, resizing or saving throws. The output is always JPEG, whatever
    ''' extension DestPath has.
    ''' </summary>
    Public Function CopyAndResizeImage(SrcPath As String, DestPath As String, Width As Integer, OverwriteExisting As Boolean) As Boolean
        If File.Exists(SrcPath) = False Then
            Return False
        End If
        If File.Exists(DestPath) And (OverwriteExisting = False) Then
            Return False
        End If
        Try
            Using SrcImage As Image = Image.FromFile(SrcPath), DstImage As Image = ResizeImage(SrcImage, Width)
                DstImage.Save(DestPath, ImageFormat.Jpeg)
            End Using
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Keeps the aspect ratio; for example, 400x600 at width 200 gives 200x300. The result is
    ''' 24-bit RGB, so transparency is dropped, and the caller must dispose it. A width of 0 makes
    ''' the Bitmap constructor throw.
    ''' </summary>
    Public Function ResizeImage(SrcImage As Image, Width As Integer) As Image
        Dim Height = CInt((SrcImage.Height / SrcImage.Width) * Width)

        Dim DstImage As Image = New Bitmap(Width, Height, Imaging.PixelFormat.Format24bppRgb)
        Dim DrawArea = New Rectangle(0, 0, Width, Height)
        Using Graphics As Graphics = Graphics.FromImage(DstImage)
            Graphics.CompositingQuality = Drawing2D.CompositingQuality.HighQuality
            Graphics.SmoothingMode = Drawing2D.SmoothingMode.HighQuality
            Graphics.InterpolationMode = Drawing2D.InterpolationMode.HighQualityBicubic
            Graphics.DrawImage(SrcImage, DrawArea)
        End Using
        Return DstImage
    End Function

    ''' <summary>
    ''' The first call in Create mode starts a new archive that holds the database file, and each
    ''' later call in Append mode adds to that archive. Cover and headshot folders contribute only
    ''' their top-level *.jpg files, the gallery contributes *.jpg files recursively, and the
    ''' Scripts and Skins folders contribute all their files recursively. Paths come from mDB, and
    ''' progress advances in fixed steps rather than by bytes.
    ''' </summary>
    Public Sub BackupDatabase(FilePath As String)
        Dim Zip As New SevenZipCompressor(TempFolder)
        Zip.EventSynchronization = EventSynchronizationStrategy.AlwaysSynchronous
        Zip.DirectoryStructure = True
        Zip.PreserveDirectoryRoot = True
        Zip.CompressionMode = CompressionMode.Create
        RaiseEventSetProgress(0)
        RaiseEventInfo(GetString("Database file..."))
        Zip.CompressFiles(FilePath, mDB.DatabasePath)
        RaiseEventSetProgress(10)
        Zip.CompressionMode = CompressionMode.Append
        RaiseEventInfo(GetString("Cover folder..."))
        Zip.CompressDirectory(mDB.CoverPath, FilePath, "*.jpg", False)
        RaiseEventSetProgress(25)
        RaiseEventInfo(GetString("Headshot folder..."))
        Zip.CompressDirectory(mDB.HeadshotFolderPath, FilePath, "*.jpg", False)
        RaiseEventSetProgress(50)
        RaiseEventInfo(GetString("Gallery folder..."))
        Zip.CompressDirectory(mDB.GalleryPath, FilePath, "*.jpg", True)
        RaiseEventSetProgress(75)
        RaiseEventInfo(GetString("Script folder..."))
        Zip.CompressDirectory(IO.Path.Combine(DocFolder, "Scripts"), FilePath, True)
        RaiseEventSetProgress(80)
        RaiseEventInfo(GetString("Skin folder..."))
        Zip.CompressDirectory(IO.Path.Combine(DocFolder, "Skins"), FilePath, True)
        RaiseEventSetProgress(100)
        RaiseEventInfo(GetString("Finished"))
    End Sub

    ''' <summary>
    ''' Passes the name of the file being compressed and the compressor's percentage on to the
    ''' sub-info and progress events.
    ''' </summary>
    Private Sub FileCompressionStarted(ByVal sender As Object, ByVal e As FileNameEventArgs)
        RaiseEventSubInfo(e.FileName)
        RaiseEventSetProgress(e.PercentDone)
    End Sub


    Private Structure compressStruc
        Public FolderName As String
        Public ParentFolder As String
        Public ArchivePath As String
        Public Recursive As Boolean
        Public SevenZip As SevenZip.SevenZipCompressor
    End Structure

#End Region

End Class

''' <summary>
''' Only the fields set by the chosen constructor carry data; the others keep their defaults. A call
''' with a single string resolves to the ItemName constructor rather than the ParamArray message
''' one, because VB prefers an overload that needs no ParamArray expansion.
''' </summary>
Public Class ProgressEventArgs
    Inherits System.EventArgs
    Public MaxValue As Integer
    Public ItemName As String
    Public ex As Exception
    Public Message As String
    Public MessageArguments() As Object

    Public Sub New(intMaxValue As Integer)
        MaxValue = intMaxValue
    End Sub

    Public Sub New(strItemName As String)
        ItemName = strItemName
    End Sub

    Public Sub New(ErrorMessage As String, ParamArray Args() As Object)
        Message = ErrorMessage
        MessageArguments = Args
    End Sub

    Public Sub New(exc As Exception, ErrorMessage As String, ParamArray Args() As Object)
        ex = exc
        MessageArguments = Args
        Message = ErrorMessage
    End Sub
End Class

''' <summary>
''' Its string fields start as "", so unset values are written as empty elements rather than as
''' Nothing.
''' </summary>
Public Class clsCCVDisc
    Private mDescriptionA As String = ""
    Private mDescriptionB As String = ""
    Private mDiscIDA As String = ""
    Private mDiscIDB As String = ""
    Private mLabelA As String = ""
    Private mLabelB As String = ""
    Private mDualSided As Boolean = False
    Private mDualLayeredA As Boolean = False
    Private mDualLayeredB As Boolean = False
    Private mFlipper As Boolean = False
    Private mLocation As String = ""
    Private mSlot As String = ""

    Public Property DescriptionA() As String
        Get
            Return mDescriptionA
        End Get
        Set(Value As String)
            mDescriptionA = Value
        End Set
    End Property

    Public Property DescriptionB() As String
        Get
            Return mDescriptionB
        End Get
        Set(Value As String)
            mDescriptionB = Value
        End Set
    End Property

    Public Property DiscIDA() As String
        Get
            Return mDiscIDA
        End Get
        Set(Value As String)
            mDiscIDA = Value
        End Set
    End Property

    Public Property DiscIDB() As String
        Get
            Return mDiscIDB
        End Get
        Set(Value As String)
            mDiscIDB = Value
        End Set
    End Property

    Public Property LabelA() As String
        Get
            Return mLabelA
        End Get
        Set(Value As String)
            mLabelA = Value
        End Set
    End Property

    Public Property LabelB() As String
        Get
            Return mLabelB
        End Get
        Set(Value As String)
            mLabelB = Value
        End Set
    End Property

    Public Property DualSided() As Boolean
        Get
            Return mDualSided
        End Get
        Set(Value As Boolean)
            mDualSided = Value
        End Set
    End Property

    Public Property DualLayeredA() As Boolean
        Get
            Return mDualLayeredA
        End Get
        Set(Value As Boolean)
            mDualLayeredA = Value
        End Set
    End Property

    Public Property DualLayeredB() As Boolean
        Get
            Return mDualLayeredB
        End Get
        Set(Value As Boolean)
            mDualLayeredB = Value
        End Set
    End Property

    Public Property Flipper() As Boolean
        Get
            Return mFlipper
        End Get
        Set(Value As Boolean)
            mFlipper = Value
        End Set
    End Property

    Public Property Location() As String
        Get
            Return mLocation
        End Get
        Set(Value As String)
            mLocation = Value
        End Set
    End Property

    Public Property Slot() As String
        Get
            Return mSlot
        End Get
        Set(Value As String)
            mSlot = Value
        End Set
    End Property

    Public Sub WriteXML(XMLWriter As XmlWriter, ExportType As clsCCVDB.CCVExportType)
        XMLWriter.WriteStartElement("Disc")
        ' Profiler3, Viewer and Android use per-side elements with lower-cased booleans. Profiler2
        ' writes only side A's description and dual-layer flag, leaves its booleans as returned,
        ' and adds Flipper. TV matches neither branch and gets only Location and Slot.
        If ExportType = clsCCVDB.CCVExportType.Profiler3 Or ExportType = clsCCVDB.CCVExportType.Viewer Or ExportType = clsCCVDB.CCVExportType.Android Then
            XMLWriter.WriteElementString("DescriptionSideA", mDescriptionA)
            XMLWriter.WriteElementString("DescriptionSideB", mDescriptionB)
            XMLWriter.WriteElementString("DiscIDSideA", mDiscIDA)
            XMLWriter.WriteElementString("DiscIDSideB", mDiscIDB)
            XMLWriter.WriteElementString("LabelSideA", mLabelA)
            XMLWriter.WriteElementString("LabelSideB", mLabelB)
            XMLWriter.WriteElementString("DualLayeredSideA", ConvertBooleanToString(mDualLayeredA).ToLower)
            XMLWriter.WriteElementString("DualLayeredSideB", ConvertBooleanToString(mDualLayeredB).ToLower)
            XMLWriter.WriteElementString("DualSided", ConvertBooleanToString(mDualSided).ToLower)
        ElseIf ExportType = clsCCVDB.CCVExportType.Profiler2 Then
            XMLWriter.WriteElementString("Description", mDescriptionA)
            XMLWriter.WriteElementString("DiscIDSideA", mDiscIDA)
            XMLWriter.WriteElementString("LabelSideA", mLabelA)
            XMLWriter.WriteElementString("DiscIDSideB", mDiscIDB)
            XMLWriter.WriteElementString("LabelSideB", mLabelB)
            XMLWriter.WriteElementString("DualSided", ConvertBooleanToString(mDualSided))
            XMLWriter.WriteElementString("DualLayered", ConvertBooleanToString(mDualLayeredA))
            XMLWriter.WriteElementString("Flipper", ConvertBooleanToString(mFlipper))
        End If
        ' Viewer and Android write Flipper after the side elements through WriteXMLElement, so the
        ' element order differs from Profiler2.
        If ExportType = clsCCVDB.CCVExportType.Viewer Or ExportType = clsCCVDB.CCVExportType.Android Then
            WriteXMLElement(XMLWriter, "Flipper", ConvertBooleanToString(mFlipper), True)
        End If
        XMLWriter.WriteElementString("Location", mLocation)
        XMLWriter.WriteElementString("Slot", mSlot)
        XMLWriter.WriteEndElement()
    End Sub
End Class

''' <summary>
''' A typed wrapper over CollectionBase.List; each member casts to or from clsCCVDisc.
''' </summary>
Public Class clsCCVDiscs
    Inherits CollectionBase

    Public Function AddDisc(value As clsCCVDisc) As clsCCVDisc
        Call List.Add(value)
        Return value
    End Function

    Public Function Add() As clsCCVDisc
        ' List.Add returns the new index, which the default Item property uses to return the disc
        ' that was just created.
        Return Me(List.Add(New clsCCVDisc))
    End Function


    Public Function Contains(value As clsCCVDisc) As Boolean
        Return (List.Contains(value))
    End Function

    Public Function IndexOf(value As clsCCVDisc) As Integer
        Return (List.IndexOf(value))
    End Function

    Public Sub Insert(index As Integer, value As clsCCVDisc)
        List.Insert(index, value)
    End Sub

    Default Public ReadOnly Property Item(index As Integer) As clsCCVDisc
        Get
            Return (CType(List(index), clsCCVDisc))
        End Get
    End Property

    Public Sub Remove(value As clsCCVDisc)
        List.Remove(value)
    End Sub

    ''' <summary>
    ''' Writes the discs in list order inside a single Discs element; an empty collection yields an
    ''' empty Discs element.
    ''' </summary>
    Public Sub WriteXML(ByVal XMLWriter As XmlWriter, ExportType As clsCCVDB.CCVExportType)
        XMLWriter.WriteStartElement("Discs")
        For Each Disc As clsCCVDisc In List
            Disc.WriteXML(XMLWriter, ExportType)
        Next
        XMLWriter.WriteEndElement()
    End Sub
End Class
