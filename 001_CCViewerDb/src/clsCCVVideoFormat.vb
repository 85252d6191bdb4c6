''' <summary>
''' Video format of a title. Is2D defaults to True and every other flag to False.
''' </summary>
Public Class clsCCVVideoFormat
    'Define members of class
    Private mAspectRatio As String = ""
    Private mWidescreen As Boolean = False
    Private mPanAndScan As Boolean = False
    Private mFullFrame As Boolean = False
    Private mAnamorphic As Boolean = False
    Private mVideoStandard As String = ""
    Private mColor As String = ""
    Private mDim2 As Boolean = True
    Private mDim3DAnaglyph As Boolean = False
    Private mDim3DBluRay As Boolean = False

    'Define properties
    Public Property AspectRatio As String
        Get
            ' The setter turns every comma into a dot before storing, so "1,85:1" is read back as
            ' "1.85:1". Assigning Nothing throws, because the setter calls Replace on the value.
            Return mAspectRatio
        End Get
        Set(ByVal value As String)
            'replace ',' with '.'
            mAspectRatio = value.Replace(",", ".")
        End Set
    End Property

    ''' <summary>
    ''' Every export writes this flag under the name LetterBox, never Widescreen.
    ''' </summary>
    Public Property Widescreen As Boolean
        Get
            Return mWidescreen
        End Get
        Set(ByVal value As Boolean)
            mWidescreen = value
        End Set
    End Property

    Public Property PanAndScan As Boolean
        Get
            Return mPanAndScan
        End Get
        Set(ByVal value As Boolean)
            mPanAndScan = value
        End Set
    End Property

    Public Property FullFrame As Boolean
        Get
            Return mFullFrame
        End Get
        Set(ByVal value As Boolean)
            mFullFrame = value
        End Set
    End Property

    ''' <summary>
    ''' Profiler exports write this flag as Format16X9. The Viewer, TV and Android exports keep the
    ''' name Anamorphic.
    ''' </summary>
    Public Property Anamorphic As Boolean
        Get
            Return mAnamorphic
        End Get
        Set(ByVal value As Boolean)
            mAnamorphic = value
        End Set
    End Property

    ''' <summary>
    ''' Unlike AspectRatio, this value is stored and exported exactly as given, with no
    ''' normalisation.
    ''' </summary>
    Public Property VideoStandard As String
        Get
            Return mVideoStandard
        End Get
        Set(ByVal value As String)
            mVideoStandard = value
        End Set
    End Property

    ''' <summary>
    ''' Only Profiler3 parses this value, splitting it on "/" into four flags. Viewer, TV and
    ''' Android write the raw string. Profiler2 does not export it at all.
    ''' </summary>
    Public Property Color As String
        Get
            Return mColor
        End Get
        Set(ByVal value As String)
            mColor = value
        End Set
    End Property

    ''' <summary>
    ''' The three dimension flags are independent, so nothing stops Is2D and a 3D flag from both
    ''' being True. Profiler2 writes none of them.
    ''' </summary>
    Public Property Is2D As Boolean
        Get
            Return mDim2
        End Get
        Set(ByVal value As Boolean)
            mDim2 = value
        End Set
    End Property

    Public Property Is3DAnaglyph As Boolean
        Get
            Return mDim3DAnaglyph
        End Get
        Set(ByVal value As Boolean)
            mDim3DAnaglyph = value
        End Set
    End Property

    Public Property Is3DBluRay As Boolean
        Get
            Return mDim3DBluRay
        End Get
        Set(ByVal value As Boolean)
            mDim3DBluRay = value
        End Set
    End Property

    ''' <summary>
    ''' Writes one element for this format at the writer's current position, so the caller must
    ''' already have opened the parent element. Element order follows the sequence of calls below.
    ''' For the Profiler types, CCVDiscs supplies the dual-sided, dual-layered and flipper values.
    ''' </summary>
    Public Sub WriteXML(ByVal XMLWriter As System.Xml.XmlWriter, ByVal ExportType As clsCCVDB.CCVExportType, ByVal CCVDiscs As clsCCVDiscs)
        ' Profiler types get a Format element, while Viewer, TV and Android get VideoFormat. Any
        ' other type writes nothing.
        If ExportType = clsCCVDB.CCVExportType.Profiler3 Or ExportType = clsCCVDB.CCVExportType.Profiler2 Then
            'Write starting element
            XMLWriter.WriteStartElement("Format")
            'Write elements
            XMLWriter.WriteElementString("FormatAspectRatio", AspectRatio)
            ' The Profiler branches call WriteElementString directly. The viewer branch goes
            ' through WriteXMLElement instead.
            XMLWriter.WriteElementString("FormatVideoStandard", VideoStandard)
            ' The outer test allows only Profiler3 or Profiler2, so the ElseIf further down is
            ' always true when this test fails.
            If ExportType = clsCCVDB.CCVExportType.Profiler3 Then
                ' Color holds slash-separated values matched as exact tokens. For example,
                ' "Color/Black & White" sets ClrColor and ClrBlackAndWhite and leaves the others
                ' false. "Color / Mixed" would match nothing because of the spaces.
                Dim aryColor() As String = Color.Split("/"c)
                ' ColorFormat wraps the four Clr flags. It must be closed by the WriteEndElement
                ' after ClrMixed, before the Format-level flags are written.
                XMLWriter.WriteStartElement("ColorFormat")
                ' Profiler3 lower-cases the boolean text. Profiler2 writes ConvertBooleanToString
                ' output unchanged and its defaults as "False".
                XMLWriter.WriteElementString("ClrColor", ConvertBooleanToString(aryColor.Contains("Color")).ToLower)
                ' Contains compares each whole token. "black & white" in lower case therefore sets
                ' no flag, since the comparison is case-sensitive.
                XMLWriter.WriteElementString("ClrBlackAndWhite", ConvertBooleanToString(aryColor.Contains("Black & White")).ToLower)
                XMLWriter.WriteElementString("ClrColorized", ConvertBooleanToString(aryColor.Contains("Colorized")).ToLower)
                XMLWriter.WriteElementString("ClrMixed", ConvertBooleanToString(aryColor.Contains("Mixed")).ToLower)
                XMLWriter.WriteEndElement()
                ' Widescreen is exported as LetterBox and Anamorphic as 16X9.
                XMLWriter.WriteElementString("FormatLetterBox", ConvertBooleanToString(Widescreen).ToLower)
                XMLWriter.WriteElementString("FormatPanAndScan", ConvertBooleanToString(PanAndScan).ToLower)
                XMLWriter.WriteElementString("FormatFullFrame", ConvertBooleanToString(FullFrame).ToLower)
                XMLWriter.WriteElementString("Format16X9", ConvertBooleanToString(Anamorphic).ToLower)
                ' Disc flags come from the first disc only and default to false when there are
                ' none. CCVDiscs must not be Nothing for the Profiler types.
                If CCVDiscs.Count = 0 Then
                    ' These literals are already lower case, matching the lower-cased converted
                    ' values in the Else branch.
                    XMLWriter.WriteElementString("FormatDualSided", "false")
                    XMLWriter.WriteElementString("FormatDualLayered", "false")
                Else
                    ' FormatDualLayered is taken from the first disc's DualLayeredA property.
                    ' Nothing else about the disc is exported in this branch.
                    XMLWriter.WriteElementString("FormatDualSided", ConvertBooleanToString(CCVDiscs(0).DualSided).ToLower)
                    XMLWriter.WriteElementString("FormatDualLayered", ConvertBooleanToString(CCVDiscs(0).DualLayeredA).ToLower)
                End If
                ' Dimensions is nested inside Format and is written only for Profiler3.
                XMLWriter.WriteStartElement("Dimensions")
                XMLWriter.WriteElementString("Dim2D", ConvertBooleanToString(Is2D).ToLower)
                XMLWriter.WriteElementString("Dim3DAnaglyph", ConvertBooleanToString(Is3DAnaglyph).ToLower)
                XMLWriter.WriteElementString("Dim3DBluRay", ConvertBooleanToString(Is3DBluRay).ToLower)
                XMLWriter.WriteEndElement()
            ElseIf ExportType = clsCCVDB.CCVExportType.Profiler2 Then
                ' Profiler2 goes straight from the video standard to these flags. It writes no
                ' ColorFormat and no Dimensions group.
                XMLWriter.WriteElementString("FormatLetterBox", ConvertBooleanToString(Widescreen))
                XMLWriter.WriteElementString("FormatPanAndScan", ConvertBooleanToString(PanAndScan))
                XMLWriter.WriteElementString("FormatFullFrame", ConvertBooleanToString(FullFrame))
                XMLWriter.WriteElementString("Format16X9", ConvertBooleanToString(Anamorphic))
                If CCVDiscs.Count = 0 Then
                    XMLWriter.WriteElementString("FormatDualSided", "False")
                    XMLWriter.WriteElementString("FormatDualLayered", "False")
                    ' Only Profiler2 gets FormatFlipper.
                    XMLWriter.WriteElementString("FormatFlipper", "False")
                Else
                    XMLWriter.WriteElementString("FormatDualSided", ConvertBooleanToString(CCVDiscs(0).DualSided))
                    XMLWriter.WriteElementString("FormatDualLayered", ConvertBooleanToString(CCVDiscs(0).DualLayeredA))
                    ' FormatFlipper reads the first disc's Flipper property, in the same way the
                    ' two flags above read DualSided and DualLayeredA.
                    XMLWriter.WriteElementString("FormatFlipper", ConvertBooleanToString(CCVDiscs(0).Flipper))
                End If
            End If
            'Write end element
            XMLWriter.WriteEndElement()
        ElseIf ExportType = clsCCVDB.CCVExportType.Viewer Or ExportType = clsCCVDB.CCVExportType.TV Or ExportType = clsCCVDB.CCVExportType.Android Then
            ' CCVDiscs is not used here, so Nothing is accepted for these types.
            XMLWriter.WriteStartElement("VideoFormat")
            ' Viewer, TV and Android use unprefixed element names. They write Color as its raw
            ' slash-separated text and include the three dimension flags. Every field goes through
            ' WriteXMLElement with the same True argument.
            WriteXMLElement(XMLWriter, "AspectRatio", AspectRatio, True)
            WriteXMLElement(XMLWriter, "VideoStandard", VideoStandard, True)
            WriteXMLElement(XMLWriter, "LetterBox", ConvertBooleanToString(Widescreen), True)
            WriteXMLElement(XMLWriter, "PanAndScan", ConvertBooleanToString(PanAndScan), True)
            WriteXMLElement(XMLWriter, "FullFrame", ConvertBooleanToString(FullFrame), True)
            WriteXMLElement(XMLWriter, "Anamorphic", ConvertBooleanToString(Anamorphic), True)
            WriteXMLElement(XMLWriter, "Color", Color, True)
            WriteXMLElement(XMLWriter, "Is2D", ConvertBooleanToString(Is2D), True)
            WriteXMLElement(XMLWriter, "Is3DAnaglyph", ConvertBooleanToString(Is3DAnaglyph), True)
            WriteXMLElement(XMLWriter, "Is3DBluRay", ConvertBooleanToString(Is3DBluRay), True)
            ' This closes VideoStandard, leaving the writer at the same depth as when the method
            ' was entered. The Profiler branch does the same with its Format element.
            XMLWriter.WriteEndElement()
        End If
    End Sub

End Class
