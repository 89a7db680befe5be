' Reads per-frame camera settings for a roll of film from two binary file formats and turns them
' into readable text and an XML document. PC_NikonMap is built first from a map file holding seven
' code-to-text tables. PC_NikonData is then given that map and loads the data file at once,
' choosing a reader by file extension. The .NKN reader turns every raw byte through the map, while
' the other reader takes text straight from the file and only normalises meter and mode names
' through it. Each frame becomes a PC_NikonFrame in a list, which GetXML writes out with the
' film's name, date, speed and file name.
Imports AppFrame

Public Class PC_NikonMap
    Implements System.IDisposable

#Region "Private Members"

    ''' <summary>
    ''' Digit after the decimal point in p_Compensation, indexed by the raw value's remainder after
    ''' dividing by 6.
    ''' </summary>
    Private ms_ExposureComp() As String = New String() {"0", "2", "3", "5", "7", "8"}
    ''' <summary>
    ''' Each table maps a raw Byte code from the data file to display text, and is filled in
    ''' p_ReadMapFile's fixed order.
    ''' </summary>
    Private me_SS As New Hashtable
    Private me_fS As New Hashtable
    Private me_Mode As New Hashtable
    ''' <summary>
    ''' Keyed by the upper-cased text, so the string overloads of Mode and Meter match whatever case
    ''' the caller passes.
    ''' </summary>
    Private me_ModeStrings As New Hashtable
    Private me_Meter As New Hashtable
    Private me_MeterStrings As New Hashtable
    Private me_FSync As New Hashtable
    Private me_FL As New Hashtable
    Private me_FilmSpeed As New Hashtable
    Private ms_MapFile As String

#End Region 'Private Members

#Region "Constructors"

    ''' <summary>
    ''' The map is fully loaded here. Because p_ReadMapFile swallows every error, a missing or short
    ''' map file still yields an instance, with some or all tables empty.
    ''' </summary>
    Public Sub New(ByVal s_MapFile As String)
        ms_MapFile = s_MapFile
        p_ReadMapFile()
    End Sub

#End Region 'Constructors

#Region "Methods"

    ''' <summary>
    ''' Clears and releases every table, so any lookup made after Dispose throws
    ''' NullReferenceException.
    ''' </summary>
    Public Sub Dispose() Implements System.IDisposable.Dispose
        Me.me_SS.Clear()
        Me.me_SS = Nothing
        Me.me_fS.Clear()
        Me.me_fS = Nothing
        Me.me_Mode.Clear()
        Me.me_Mode = Nothing
        Me.me_ModeStrings.Clear()
        Me.me_ModeStrings = Nothing
        Me.me_Meter.Clear()
        Me.me_Meter = Nothing
        Me.me_MeterStrings.Clear()
        Me.me_MeterStrings = Nothing
        Me.me_FSync.Clear()
        Me.me_FSync = Nothing
        Me.me_FL.Clear()
        Me.me_FL = Nothing
        Me.me_FilmSpeed.Clear()
        Me.me_FilmSpeed = Nothing
    End Sub 'Dispose

    ''' <summary>
    ''' Decodes a signed step count where one unit is a sixth of a stop. Codes above 127 are
    ''' positive and are read as 256 minus the code. Two examples: 250 becomes 6, so 6 \ 6 = 1 and 6
    ''' Mod 6 = 0, giving "+1.0". Code 8 gives 8 \ 6 = 1 and 8 Mod 6 = 2, giving "-1.3".
    ''' </summary>
    Private Function p_Compensation(ByVal y_RawValue As Byte) As String
        Dim s_ret As String = ""

        ' Zero is handled first so that it gets no sign.
        If (y_RawValue = 0) Then
            s_ret = "0.0"
            Return s_ret
        End If

        If (y_RawValue > 127) Then
            y_RawValue = CType(256 - y_RawValue, Byte)
            s_ret = "+" & (y_RawValue \ 6).ToString & "." & ms_ExposureComp(y_RawValue Mod 6)
        Else
            s_ret = "-" & (y_RawValue \ 6).ToString & "." & ms_ExposureComp(y_RawValue Mod 6)
        End If

        Return s_ret
    End Function

    ''' <summary>
    ''' Reads one table block: an Int32 count, then that many pairs of a code byte and a
    ''' length-prefixed string. A duplicate code, or a duplicate upper-cased name in the string
    ''' table, makes Add throw.
    ''' </summary>
    Private Sub p_ReadMapValues(ByRef e_HT As Hashtable, _
                                ByRef e_HTStrings As Hashtable, _
                                ByVal e_BR As System.IO.BinaryReader)
        Dim i_Count As Integer = e_BR.ReadInt32
        Dim i As Integer
        Dim s_Value As String
        Dim y_RawValue As Byte

        For i = 0 To i_Count - 1
            y_RawValue = e_BR.ReadByte
            s_Value = e_BR.ReadString
            e_HT.Add(y_RawValue, s_Value)
            ' Only the Mode and Meter blocks pass a second table, since only those fields arrive
            ' as text in the other format.
            If Not (e_HTStrings Is Nothing) Then
                e_HTStrings.Add(s_Value.ToUpper, s_Value)
            End If
        Next
    End Sub

    ''' <summary>
    ''' The seven blocks sit back to back with no markers, so this call order must match the file
    ''' exactly. An exception at any point ends the read and leaves the later tables empty.
    ''' </summary>
    Private Sub p_ReadMapFile()
        Try
            Dim e_FS As New System.IO.FileStream(ms_MapFile, _
                                                System.IO.FileMode.Open, System.IO.FileAccess.Read)
            Dim e_BR As New System.IO.BinaryReader(e_FS)
            Me.p_ReadMapValues(Me.me_SS, Nothing, e_BR)
            Me.p_ReadMapValues(Me.me_fS, Nothing, e_BR)
            Me.p_ReadMapValues(Me.me_Mode, Me.me_ModeStrings, e_BR)
            Me.p_ReadMapValues(Me.me_Meter, Me.me_MeterStrings, e_BR)
            Me.p_ReadMapValues(Me.me_FSync, Nothing, e_BR)
            Me.p_ReadMapValues(Me.me_FL, Nothing, e_BR)
            Me.p_ReadMapValues(Me.me_FilmSpeed, Nothing, e_BR)
            e_BR.Close()
            e_BR = Nothing
            e_FS = Nothing
        Catch
        End Try
    End Sub

#End Region 'Methods

#Region "Properties"

#Region "Public Properties"

    ''' <summary>
    ''' Default property, so map(code) means a shutter speed lookup. Hashtable returns Nothing for
    ''' an unknown code rather than throwing.
    ''' </summary>
    Default Public ReadOnly Property ShutterSpeed(ByVal i_RawValue As Byte) As String
        Get
            Return CStr(Me.me_SS.Item(i_RawValue))
        End Get
    End Property 'ShutterSpeed

    Public ReadOnly Property fStop(ByVal i_RawValue As Byte) As String
        Get
            Return CStr(Me.me_fS.Item(i_RawValue))
        End Get
    End Property 'fStop

    Public ReadOnly Property Mode(ByVal i_RawValue As Byte) As String
        Get
            Return CStr(Me.me_Mode.Item(i_RawValue))
        End Get
    End Property 'Mode

    ''' <summary>
    ''' Converts text from the file into the map's own spelling and case, found by an upper-cased
    ''' key.
    ''' </summary>
    Public ReadOnly Property Mode(ByVal s_RawValue As String) As String
        Get
            Return CStr(Me.me_ModeStrings.Item(s_RawValue.ToUpper))
        End Get
    End Property

    Public ReadOnly Property Meter(ByVal i_RawValue As Byte) As String
        Get
            Return CStr(Me.me_Meter.Item(i_RawValue))
        End Get
    End Property 'Meter

    ''' <summary>
    ''' Two incoming spellings are rewritten to the names stored in the map before the
    ''' case-insensitive lookup, so both find an entry.
    ''' </summary>
    Public ReadOnly Property Meter(ByVal s_RawValue As String) As String
        Get
            Select Case s_RawValue.ToUpper
                Case "MULTI"
                    s_RawValue = "Multi Segment"

                Case "CENTER WEIGHTED"
                    s_RawValue = "Centre Weighted"
            End Select
            Return CStr(Me.me_MeterStrings.Item(s_RawValue.ToUpper))
        End Get
    End Property

    Public ReadOnly Property FlashSync(ByVal i_RawValue As Byte) As String
        Get
            Return CStr(Me.me_FSync.Item(i_RawValue))
        End Get
    End Property 'FlashSync

    Public ReadOnly Property FocalLength(ByVal i_RawValue As Byte) As String
        Get
            Return CStr(Me.me_FL.Item(i_RawValue))
        End Get
    End Property 'FocalLength

    ''' <summary>
    ''' Exposure and flash compensation share one encoding, so both go through p_Compensation and
    ''' need no map table.
    ''' </summary>
    Public ReadOnly Property ExposureComp(ByVal i_RawValue As Byte) As String
        Get
            Return Me.p_Compensation(i_RawValue)
        End Get
    End Property 'ExposureComp

    Public ReadOnly Property FlashComp(ByVal i_RawValue As Byte) As String
        Get
            Return Me.p_Compensation(i_RawValue)
        End Get
    End Property 'FlashComp

    Public ReadOnly Property FilmSpeed(ByVal i_RawValue As Byte) As String
        Get
            Return CStr(Me.me_FilmSpeed.Item(i_RawValue))
        End Get
    End Property 'FilmSpeed

#End Region 'Public Properties

#End Region 'Properties

End Class 'PC_NikonMap

''' <summary>
''' Plain holder for one frame's settings as already formatted text. No value is checked or
''' converted here.
''' </summary>
Public Class PC_NikonFrame

#Region "Private Members"

    Private ms_ShutterSpeed As String
    Private ms_fStop As String
    Private ms_Mode As String
    Private ms_Meter As String
    Private ms_FSync As String
    Private ms_FLength As String
    Private ms_ExpComp As String
    Private ms_FComp As String

#End Region 'Private Members

#Region "Constructors"

    Public Sub New()

    End Sub

#End Region 'Constructors

#Region "Properties"

#Region "Public Properties"

    Public Property ShutterSpeed() As String
        Get
            Return Me.ms_ShutterSpeed
        End Get
        Set(ByVal Value As String)
            Me.ms_ShutterSpeed = Value
        End Set
    End Property 'ShutterSpeed

    Public Property fStop() As String
        Get
            Return Me.ms_fStop
        End Get
        Set(ByVal Value As String)
            Me.ms_fStop = Value
        End Set
    End Property 'fStop

    Public Property Mode() As String
        Get
            Return Me.ms_Mode
        End Get
        Set(ByVal Value As String)
            Me.ms_Mode = Value
        End Set
    End Property 'Mode

    Public Property Meter() As String
        Get
            Return Me.ms_Meter
        End Get
        Set(ByVal Value As String)
            Me.ms_Meter = Value
        End Set
    End Property 'Meter

    Public Property FlashSync() As String
        Get
            Return Me.ms_FSync
        End Get
        Set(ByVal Value As String)
            Me.ms_FSync = Value
        End Set
    End Property 'FlashSync

    Public Property FocalLength() As String
        Get
            Return Me.ms_FLength
        End Get
        Set(ByVal Value As String)
            Me.ms_FLength = Value
        End Set
    End Property 'FocalLength

    Public Property ExposureCompensation() As String
        Get
            Return Me.ms_ExpComp
        End Get
        Set(ByVal Value As String)
            Me.ms_ExpComp = Value
        End Set
    End Property 'ExposureCompensation

    Public Property FlashCompensation() As String
        Get
            Return Me.ms_FComp
        End Get
        Set(ByVal Value As String)
            Me.ms_FComp = Value
        End Set
    End Property 'FlashCompensation

#End Region 'Public Properties

#End Region 'Properties

End Class 'PC_NikonFrame

Public Class PC_NikonData

#Region "Private Members"

    ''' <summary>
    ''' PC_NikonFrame objects in file order; list index 0 is frame 1.
    ''' </summary>
    Private me_NikonFrames As New ArrayList
    Private ms_FileName As String
    Private ms_FilmName As String
    Private mt_FilmDate As DateTime
    Private ms_FilmSpeed As String

#End Region 'Private Members

#Region "Constructors"

    ''' <summary>
    ''' Loading happens in the constructor, so the map must already be filled.
    ''' </summary>
    Public Sub New(ByVal s_DataFile As String, _
                   ByVal e_MapInfo As PC_NikonMap)
        Me.p_LoadData(s_DataFile, e_MapInfo)
    End Sub

#End Region 'Constructors

#Region "Methods"

    ''' <summary>
    ''' Reads a fixed-layout file by absolute and relative seeks. The header holds a UInt32 seconds
    ''' count at offset 6, added to the fixed start time, and then the film name.
    ''' </summary>
    Private Sub p_LoadNKN(ByVal s_DataFile As String, _
                          ByVal e_MapInfo As PC_NikonMap)
        ms_FileName = s_DataFile
        Dim e_BR As System.IO.BinaryReader = Nothing
        Dim e_FS As System.IO.FileStream
        Try
            e_FS = New System.IO.FileStream(s_DataFile, _
                                            System.IO.FileMode.Open, System.IO.FileAccess.Read)
            e_BR = New System.IO.BinaryReader(e_FS)
            e_FS.Seek(6, IO.SeekOrigin.Begin)
            Dim d_Sec As Double = CType(e_BR.ReadUInt32, Double)
            Dim t_Start As New DateTime(1970, 1, 1, 10, 0, 0)
            Me.mt_FilmDate = t_Start.AddSeconds(d_Sec)
            Me.ms_FilmName = e_BR.ReadString
            ' The name and its length byte take 16 bytes together, when each character is one
            ' byte. For example, a 6-character name uses 7 bytes, so 9 are skipped.
            e_FS.Seek(16 - (Me.ms_FilmName.Length + 1), IO.SeekOrigin.Current)

            Me.ms_FilmSpeed = e_MapInfo.FilmSpeed(e_BR.ReadByte)
            e_FS.Seek(4, IO.SeekOrigin.Current)
            ' The frame count is a single byte, so at most 255 frames are read. A count of 0 gives
            ' an empty list.
            Dim y_FrameCount As Byte = e_BR.ReadByte
            e_FS.Seek(1, IO.SeekOrigin.Current)
            Dim i As Integer
            Dim e_PCNF As PC_NikonFrame
            ' Each frame record is one skipped byte followed by eight code bytes. The With block
            ' must read them in this order.
            For i = 1 To y_FrameCount
                e_PCNF = New PC_NikonFrame
                e_FS.Seek(1, IO.SeekOrigin.Current)
                With e_PCNF
                    .ShutterSpeed = e_MapInfo.ShutterSpeed(e_BR.ReadByte)
                    .fStop = e_MapInfo.fStop(e_BR.ReadByte)
                    .Mode = e_MapInfo.Mode(e_BR.ReadByte)
                    .Meter = e_MapInfo.Meter(e_BR.ReadByte)
                    .FlashSync = e_MapInfo.FlashSync(e_BR.ReadByte)
                    .FocalLength = e_MapInfo.FocalLength(e_BR.ReadByte)
                    .ExposureCompensation = e_MapInfo.ExposureComp(e_BR.ReadByte)
                    .FlashCompensation = e_MapInfo.FlashComp(e_BR.ReadByte)
                End With
                Me.me_NikonFrames.Add(e_PCNF)
                e_PCNF = Nothing
            Next
        Catch e_Ex As Exception
            ' The error is shown to the user, and any frames read before it stay in the list.
            MessageBox.Show(e_Ex.Message)
        End Try

        If Not (e_BR Is Nothing) Then
            e_BR.Close()
        End If
        e_BR = Nothing
        e_FS = Nothing
    End Sub

    ''' <summary>
    ''' This format has no fixed header position, so the whole file is decoded as ASCII to find the
    ''' marker text. With ASCII, character index equals byte offset.
    ''' </summary>
    Private Sub p_LoadPSH(ByVal s_DataFile As String, _
                          ByVal e_MapInfo As PC_NikonMap)
        ms_FileName = s_DataFile
        Dim e_BR As System.IO.BinaryReader = Nothing
        Dim e_FS As System.IO.FileStream
        Try
            e_FS = New System.IO.FileStream(s_DataFile, _
                                            System.IO.FileMode.Open, System.IO.FileAccess.Read)
            e_BR = New System.IO.BinaryReader(e_FS)
            Dim y_Buffer() As Byte = e_BR.ReadBytes(CType(e_FS.Length, Integer))
            Dim i_Start As Integer
            Dim i As Integer
            Dim j As Integer
            Dim s_Buf As String
            Dim s_Buffer As String = System.Text.Encoding.ASCII.GetString(y_Buffer)
            i_Start = s_Buffer.IndexOf("CPhotoSecretaryDoc")
            s_Buffer = Nothing
            y_Buffer = Nothing
            ' If the marker is absent, IndexOf gives -1 and reading starts at byte 40.
            e_FS.Seek(i_Start + 41, IO.SeekOrigin.Begin)
            Dim y_FrameCount As Byte = e_BR.ReadByte
            e_FS.Seek(7, IO.SeekOrigin.Current)
            ' Film speed is stored here as text and is not passed through the map.
            Me.ms_FilmSpeed = e_BR.ReadString
            Dim s_FilmProcess As String = e_BR.ReadString
            Dim s_Date As String = e_BR.ReadString
            Dim s_Date2 As String = ""
            Dim b_DateFound As Boolean = False
            ' Searches the date text for the leftmost start position at which some substring
            ' parses as a date, trying the longest substring first. If the text is empty or
            ' nothing parses, the current time is used.
            Dim i_totLoop As Integer = s_Date.Length - 1
            For i = 0 To i_totLoop
                For j = s_Date.Length To i + 1 Step -1
                    s_Date2 = s_Date.Substring(i, j - i)
                    If IsDate(s_Date2) Then
                        b_DateFound = True
                        Exit For
                    End If
                Next
                If b_DateFound Then Exit For
            Next
            If b_DateFound Then
                Me.mt_FilmDate = CDate(s_Date2)
            Else
                Me.mt_FilmDate = Now
            End If
            e_FS.Seek(24, IO.SeekOrigin.Current)
            Dim i_FrameCount As Integer = y_FrameCount
            Dim e_PCNF As PC_NikonFrame
            ' Every frame is a run of length-prefixed strings followed by 4 skipped bytes. Values
            ' held only in locals are still read so that the stream stays aligned for the next
            ' field.
            For i = 1 To i_FrameCount
                e_PCNF = New PC_NikonFrame
                With e_PCNF
                    Dim s_FrameNum As String = e_BR.ReadString

                    .ShutterSpeed = e_BR.ReadString
                    '******************************************************
                    '* the following is a bodge to deal with the oddity   *
                    '* whereby PhotoSecretary reports when a negative has *
                    '* been exposed for more than a second whereas as all *
                    '* other frames are exposed for 1/xS.                 *
                    '* There are no negatives exposed for longer than a   *
                    '* second so all positives can be left as they are    *
                    '* and negatives have 1/ pre-pended to the shutter    *
                    '* speed value.                                       *
                    '******************************************************
                    If .ShutterSpeed.Substring(.ShutterSpeed.Length - 1, _
                                               1) = """" Then
                        ' A trailing double-quote character marks whole seconds. It is removed, so
                        ' for example 2" becomes "2".
                        .ShutterSpeed = _
                            .ShutterSpeed.Substring(0, _
                                                    .ShutterSpeed.Length - 1)
                    Else
                        If IsNumeric(.ShutterSpeed) Then
                            ' A plain number is a fraction of a second, so 125 becomes "1/125".
                            ' Text that is not numeric is kept as it stands.
                            .ShutterSpeed = "1/" & .ShutterSpeed
                        End If
                    End If
                    '******************************************************

                    Dim s_fStop As String = e_BR.ReadString
                    ' Drops the first character, so "F5.6" becomes "5.6".
                    .fStop = s_fStop.Substring(1, s_fStop.Length - 1)

                    .FocalLength = e_BR.ReadString
                    Dim s_DistanceUnits As String = e_BR.ReadString
                    ' Meter and Mode are looked up by text so they share the map's spelling with
                    ' .NKN data. An unmatched name gives Nothing.
                    .Meter = e_MapInfo.Meter(e_BR.ReadString)
                    .Mode = e_MapInfo.Mode(e_BR.ReadString)
                    .FlashSync = e_BR.ReadString
                    .ExposureCompensation = e_BR.ReadString
                    Dim s_FlashType As String = e_BR.ReadString
                    .FlashCompensation = e_BR.ReadString
                    Dim s_UnknownOne As String = e_BR.ReadString
                    Dim s_FlashCompensation As String = e_BR.ReadString
                    Dim s_FocussingDistance As String = e_BR.ReadString
                    Dim s_Zoom As String = e_BR.ReadString
                    Dim s_Lens As String = e_BR.ReadString
                    Dim s_Notes As String = e_BR.ReadString
                    e_FS.Seek(4, IO.SeekOrigin.Current)
                End With
                Me.me_NikonFrames.Add(e_PCNF)
                e_PCNF = Nothing
            Next
            Me.ms_FilmName = IO.Path.GetFileName(s_DataFile)
            ' This format's film name is the data file's name without folder or extension.
            Me.ms_FilmName = IO.Path.GetFileNameWithoutExtension(s_DataFile)
            s_Buf = ""
        Catch e_Ex As Exception
            MessageBox.Show(e_Ex.Message)
        End Try

        If Not (e_BR Is Nothing) Then
            e_BR.Close()
        End If
        e_BR = Nothing
        e_FS = Nothing
    End Sub

    ''' <summary>
    ''' The extension test ignores case. Any extension other than .NKN goes to the text-marker
    ''' reader.
    ''' </summary>
    Private Sub p_LoadData(ByVal s_DataFile As String, _
                           ByVal e_MapInfo As PC_NikonMap)
        If (IO.Path.GetExtension(s_DataFile).ToUpper = _
            ".NKN") Then
            Me.p_LoadNKN(s_DataFile, e_MapInfo)
        Else
            Me.p_LoadPSH(s_DataFile, e_MapInfo)
        End If
    End Sub

    ''' <summary>
    ''' Builds a Data root element with one Frame child per list entry. FrameNum is the list index
    ''' plus one.
    ''' </summary>
    Public Function GetXML() As Xml.XmlDocument
        Dim e_XML As New Xml.XmlDocument
        e_XML.LoadXml("<Data />")
        Dim i As Integer
        Dim e_NF As PC_NikonFrame
        Dim e_CXN As Xml.XmlNode
        For i = 0 To Me.me_NikonFrames.Count - 1
            e_NF = CType(Me.me_NikonFrames.Item(i), PC_NikonFrame)
            e_CXN = e_XML.CreateElement("Frame")
            AF_Utils.SetXMLAttribute(e_CXN, "FrameNum", CStr(i + 1))
            AF_Utils.SetXMLAttribute(e_CXN, "SS", e_NF.ShutterSpeed)
            AF_Utils.SetXMLAttribute(e_CXN, "fS", e_NF.fStop)
            AF_Utils.SetXMLAttribute(e_CXN, "Mode", e_NF.Mode)
            AF_Utils.SetXMLAttribute(e_CXN, "Meter", e_NF.Meter)
            AF_Utils.SetXMLAttribute(e_CXN, "FSync", e_NF.FlashSync)
            AF_Utils.SetXMLAttribute(e_CXN, "FLength", _
                                            e_NF.FocalLength)
            AF_Utils.SetXMLAttribute(e_CXN, "EC", _
                                            e_NF.ExposureCompensation)
            AF_Utils.SetXMLAttribute(e_CXN, "FC", _
                                            e_NF.FlashCompensation)
            ' ChildNodes(0) is the Data element, since LoadXml was given only that node.
            e_XML.ChildNodes(0).AppendChild(e_CXN)
            e_CXN = Nothing
        Next
        AF_Utils.SetXMLAttribute(e_XML.ChildNodes(0), "FileName", Me.ms_FileName)
        AF_Utils.SetXMLAttribute(e_XML.ChildNodes(0), "FilmName", Me.ms_FilmName)
        ' The month name follows the current culture.
        AF_Utils.SetXMLAttribute(e_XML.ChildNodes(0), "FilmDate", Me.mt_FilmDate.ToString("dd MMM yyyy HH:mm:ss"))
        AF_Utils.SetXMLAttribute(e_XML.ChildNodes(0), "FilmSpeed", Me.ms_FilmSpeed)
        Dim e_Ret As Xml.XmlDocument = e_XML
        e_XML = Nothing
        Return e_Ret
    End Function

#End Region 'Methods

#Region "Properties"

#Region "Public Properties"

    ''' <summary>
    ''' Zero-based index into the frame list. An index outside the list makes ArrayList throw
    ''' ArgumentOutOfRangeException.
    ''' </summary>
    Default Public ReadOnly Property FrameInfo(ByVal i_Index As Integer) As PC_NikonFrame
        Get
            Return CType(Me.me_NikonFrames.Item(i_Index), PC_NikonFrame)
        End Get
    End Property

    Public ReadOnly Property FileName() As String
        Get
            Return Me.ms_FileName
        End Get
    End Property

    Public ReadOnly Property FilmName() As String
        Get
            Return Me.ms_FilmName
        End Get
    End Property

    Public ReadOnly Property FilmDate() As DateTime
        Get
            Return Me.mt_FilmDate
        End Get
    End Property

    Public ReadOnly Property FilmSpeed() As String
        Get
            Return Me.ms_FilmSpeed
        End Get
    End Property

#End Region 'Public Properties

#End Region 'Properties

End Class 'PC_NikonData
