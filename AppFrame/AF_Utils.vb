Imports System.Security
Imports System.Runtime.InteropServices
Imports System.Text
Imports System.Drawing.Imaging
Imports System.Xml
Imports System.Management

Public Class AF_Utils

#Region "Special Folders"

  Private Const S_OK As Integer = &H0
  Private Const S_FALSE As Integer = &H1
  Private Const E_INVALIDARG As Integer = &H80070057

  Private Const CSIDL_LOCAL_APPDATA As Long = &H1C
  Private Const CSIDL_FLAG_CREATE As Long = &H8000
  Private Const SHGFP_TYPE_CURRENT As Integer = 0 'Current value for user, verify it exists
  Private Const SHGFP_TYPE_DEFAULT As Integer = 1 'Default value, may not exist

  Private Const MAX_PATH As Integer = 260

  Private Declare Function SHGetFolderPath Lib "shfolder" Alias "SHGetFolderPathA" (ByVal hwndOwner As Integer, ByVal nFolder As Integer, ByVal hToken As Integer, ByVal dwFlags As Integer, <MarshalAs(UnmanagedType.VBByRefStr)> ByRef pszPath As String) As Integer


#End Region

#Region "XML Functions"
  Public Shared Function GetXMLAttribute(ByVal node As System.Xml.XmlNode, ByVal Name As String, Optional ByVal DefaultVal As String = "", Optional ByVal FormatA As String = "") As String
    Dim s_Ret As String
    '
    'routine to get an attribute value from a node. It is used to avoid checking if an attribute exists or not.
    'if it doesnt, then a default is returned.
    '
    If node Is Nothing Then
      s_Ret = ""
    Else
      If node.Attributes.GetNamedItem(Name) Is Nothing Then
        s_Ret = DefaultVal
      Else
        s_Ret = node.Attributes.GetNamedItem(Name).InnerText
      End If
    End If
    If FormatA.Length > 0 Then
      ' IndexOf > 0 ignores a pattern at position 0, so "DD" must follow other text; every
      ' uppercase T becomes a space so ISO date-time text passes IsDate.
      If FormatA.ToUpper.IndexOf("DD") > 0 Or FormatA.ToUpper.IndexOf("MM") > 0 Or FormatA.ToUpper.IndexOf("YY") > 0 Then
        s_Ret = s_Ret.Replace("T", " ")
      End If
      If IsDate(s_Ret) Then
        s_Ret = Format(CDate(s_Ret), FormatA)
      Else
        s_Ret = Format(s_Ret, FormatA)
      End If
    End If
    GetXMLAttribute = s_Ret
  End Function
  ''' <summary>
  ''' With Fields "a,~b,c", only a="1" present and no DefaultVal, the result is "1bc"; with
  ''' DefaultVal "x" it is "1xx". An empty Fields list gives just DefaultVal.
  ''' </summary>
  Public Shared Function GetXMLText(ByVal node As System.Xml.XmlNode, ByVal Fields As String, Optional ByVal asAttributes As Boolean = True, Optional ByVal DefaultVal As String = "", Optional ByVal FormatA As String = "") As String
    ' routine to extract from xml node in different ways.
    ' fields is a list of names of either SubNodes or Attributes, where the value is then added to a string.
    '   by default it is an attribute and if it doesnt exist a default field, more usually the name, is added to the value.
    '   if it begins with a . then the name is the Subnode name, and the value of that is added to the string.
    '   if it begins with a ~ then, if not found, the default is not used and only the value of this fieldname (less the tilde) is added.
    Dim b_Con As Boolean
    Dim o_AttributeItem As System.Xml.XmlAttribute
    Dim o_NodeItem As System.Xml.XmlNode
    Dim s_Ret As String
    Dim i_Index As Integer
    Dim strArr() As String
    '
    s_Ret = ""
    b_Con = True
    ' A leading dot is stripped from the whole list and only stops missing ~ fields from adding
    ' their name; asAttributes alone chooses between attributes and subnodes.
    If Fields.Length > 0 AndAlso Fields.Substring(0, 1) = "." Then
      Fields = Fields.Substring(1, Fields.Length - 1)
      b_Con = False
    End If
    strArr = Split(Fields, ",")
    If node Is Nothing Then
      s_Ret = DefaultVal
    Else
      If asAttributes Then
        For i_Index = 0 To strArr.Length - 1
          ' Any failure here, such as a node with no attribute collection, counts as a missing
          ' attribute.
          Try
            o_AttributeItem = node.Attributes.GetNamedItem(strArr(i_Index))
          Catch
            o_AttributeItem = Nothing
          End Try
          If o_AttributeItem Is Nothing Then
            ' In attribute mode a non-empty DefaultVal replaces every missing field, ahead of the
            ' ~ and field-name rules.
            If DefaultVal.Length > 0 Then
              s_Ret &= DefaultVal
            ElseIf strArr(i_Index).Length > 0 AndAlso strArr(i_Index).Substring(0, 1) = "~" Then
              If b_Con Then
                s_Ret &= strArr(i_Index).Substring(1, strArr(i_Index).Length - 1)
              End If
            Else
              s_Ret &= strArr(i_Index)
            End If
          Else
            s_Ret &= o_AttributeItem.Value
          End If
        Next
      ElseIf node.HasChildNodes Then
        For i_Index = 0 To strArr.Length - 1
          Try
            o_NodeItem = node.SelectSingleNode(strArr(i_Index))
          Catch
            o_NodeItem = Nothing
          End Try
          If o_NodeItem Is Nothing Then
            ' Unlike attribute mode, a missing plain field adds DefaultVal here, never its own
            ' name.
            If strArr(i_Index).Length > 0 AndAlso strArr(i_Index).Substring(0, 1) = "~" Then
              If b_Con Then
                s_Ret &= strArr(i_Index).Substring(1, strArr(i_Index).Length - 1)
              End If
            Else
              s_Ret &= DefaultVal
            End If
          Else
            s_Ret &= o_NodeItem.InnerText
          End If
        Next
      Else
        s_Ret = DefaultVal
      End If
    End If
    GetXMLText = s_Ret
  End Function

  Public Shared Sub SetXMLAttribute(ByVal node As System.Xml.XmlNode, ByVal Name As String, ByVal value As String)
    Dim o_Item As XmlAttribute
    '
    'appends or replaces the attribute value in a node, the attribute being created if it doesnt already
    'exist.
    '
    If node Is Nothing Then
    Else
      o_Item = node.Attributes.GetNamedItem(Name)
      If o_Item Is Nothing Then
        ' The attribute must come from the node's own document for Append to accept it.
        o_Item = node.OwnerDocument.CreateAttribute(Name)
        node.Attributes.Append(o_Item)
      End If
      o_Item.InnerText = value
      o_Item = Nothing
    End If
  End Sub

  Public Shared Function ConvertXMLChars(ByVal s_Data As String) As String
    ' routine to handle the conversion for some control chars codes.
    '     <,>,&
    s_Data = s_Data.Replace("&", "&amp;")
    ' This runs after the & replacement so the & of &lt; is not escaped again: "a<b" gives
    ' "a&lt;b".
    s_Data = s_Data.Replace("<", "&lt;")
    s_Data = s_Data.Replace(">", "&gt;")
    ConvertXMLChars = s_Data
  End Function

#End Region

#Region "Numeric Conversions, integers to bytearrays and v.v."

  Public Shared Function BytesToInteger(ByRef y_Data() As Byte, ByVal i_Offset As Integer) As Integer
    Dim sHex As String()
    ReDim sHex(4)
    sHex(0) = "&H"
    sHex(1) = Hex(y_Data(i_Offset))
    sHex(2) = Hex(y_Data(i_Offset + 1))
    sHex(3) = Hex(y_Data(i_Offset + 2))
    sHex(4) = Hex(y_Data(i_Offset + 3))
    BytesToInteger = CLng(String.Concat(sHex))
  End Function
  Public Shared Function BytesToInteger(ByRef y_Data() As Char, ByVal i_Offset As Integer) As Integer
    Dim sHex As String()
    ReDim sHex(4)
    sHex(0) = "&H"
    sHex(1) = Hex(Asc(y_Data(i_Offset)))
    sHex(2) = Hex(Asc(y_Data(i_Offset + 1)))
    sHex(3) = Hex(Asc(y_Data(i_Offset + 2)))
    sHex(4) = Hex(Asc(y_Data(i_Offset + 3)))
    BytesToInteger = CLng(String.Concat(sHex))
  End Function
  ''' <summary>
  ''' y_4Bytes needs at least four elements; each gets one hex digit, left-padded to four digits, so
  ''' &amp;H1A gives {0, 0, 1, 10}.
  ''' </summary>
  Public Shared Sub IntegerToBytes(ByRef y_4Bytes() As Byte, ByVal i_Value As Integer)
    Dim s_Work As String
    s_Work = Hex(i_Value)
    If s_Work.Length < 4 Then
      Dim b As New Text.StringBuilder("0000", 0, 4 - s_Work.Length, 4)
      s_Work = b.ToString & s_Work
    End If
    y_4Bytes(0) = CType("&H" & s_Work.Substring(0, 1), Byte)
    y_4Bytes(1) = CType("&H" & s_Work.Substring(1, 1), Byte)
    y_4Bytes(2) = CType("&H" & s_Work.Substring(2, 1), Byte)
    y_4Bytes(3) = CType("&H" & s_Work.Substring(3, 1), Byte)
  End Sub

#End Region

#Region "Drawing support functions"
  ''' <summary>
  ''' Exact match on MimeType, such as "image/jpeg"; Nothing when no installed encoder matches, so
  ''' callers must check.
  ''' </summary>
  Public Shared Function GetEncoderInfo(ByVal s_MimeType As String) As ImageCodecInfo
    Dim j As Integer
    Dim encoders() As ImageCodecInfo

    encoders = ImageCodecInfo.GetImageEncoders()
    For j = 0 To encoders.Length() - 1
      If encoders(j).MimeType = s_MimeType Then
        Return encoders(j)
      End If
    Next j
    Return Nothing
  End Function
#End Region

#Region "Volume and File Functions"
  ''' <summary>
  ''' Only the first two characters are used, so s_Path needs a drive letter and colon; "C:\data"
  ''' reads the label of C:.
  ''' </summary>
  Public Shared Function GetVolume(ByVal s_Path As String) As String
    Dim root As String
    Dim query As String
    Dim disk As System.Management.ManagementObject
    Dim s_Value As String
    '
    'Gets the first segment of the pathstring
    '
    root = System.IO.Path.GetPathRoot(s_Path.Substring(0, 2))
    'this path is not case sensitive
    query = "Win32_Logicaldisk=" & Chr(34) & root & Chr(34)
    'Create a new instance of ManagementObject
    disk = New ManagementObject(query)
    'Obtain the volume name
    s_Value = disk.Properties("Volumename").Value.ToString()
    'release the resources and the windows handle
    disk.Dispose()
    disk = Nothing
    GetVolume = s_Value
  End Function

  'routine is used to manipulate a Keyword in a string.
  ' a keyword is made up of name, a colon, and the value to the end of the string or next delimiter ;
  ' KEYWORD:VALUE
  Public Shared Function GetKeywordValue(ByVal s_KeyWord As String, ByVal s_KeyText As String, ByRef s_KeyVal As String) As Integer
    Dim i_Cnt As Integer
    Dim sArr() As String

    ' Returns 1 with the first matching value, else 0 with s_KeyVal Nothing; the colon keeps "A"
    ' from matching "AB:1".
    sArr = Split(s_KeyText, ";")
    s_KeyVal = Nothing
    For i_Cnt = 0 To sArr.Length - 1
      If sArr(i_Cnt).StartsWith(s_KeyWord & ":") Then
        s_KeyVal = sArr(i_Cnt).Substring(sArr(i_Cnt).IndexOf(":") + 1)
        Exit For
      End If
    Next
    If s_KeyVal Is Nothing Then
      GetKeywordValue = 0
    Else
      GetKeywordValue = 1
    End If
  End Function
  ''' <summary>
  ''' Replaces the first KEYWORD: segment, keeping the others in order, or appends one; "A:1;B:x"
  ''' with B and 2 gives "A:1;B:2", "A:1" with C and 3 gives "A:1;C:3".
  ''' </summary>
  Public Shared Function SetKeywordValue(ByVal s_KeyWord As String, ByVal s_KeyVal As String, ByVal s_KeyText As String) As String
    Dim i_Cnt As Integer
    Dim sArr() As String
    Dim b_Found As Boolean
    Dim s_Ret As String

    sArr = Split(s_KeyText, ";")
    b_Found = False
    s_Ret = ""
    For i_Cnt = 0 To sArr.Length - 1
      If sArr(i_Cnt).StartsWith(s_KeyWord & ":") Then
        b_Found = True
        Exit For
      End If
    Next
    If Not b_Found Then
      If s_KeyText = "" Then
        s_Ret = s_KeyWord & ":" & s_KeyVal
      Else
        s_Ret = s_KeyText & ";" & s_KeyWord & ":" & s_KeyVal
      End If
    Else
      ' i_Cnt still holds the index where Exit For left the first loop, so it is used before the
      ' next loop reuses it.
      sArr(i_Cnt) = s_KeyWord & ":" & s_KeyVal
      For i_Cnt = 0 To sArr.Length - 1
        If i_Cnt = 0 Then
          s_Ret = sArr(i_Cnt)
        Else
          s_Ret = s_Ret & ";" & sArr(i_Cnt)
        End If
      Next i_Cnt
    End If
    SetKeywordValue = s_Ret
  End Function
#End Region

#Region "global system folders"
  Public Shared Function GetSpecialFolder_LocalAppData() As String
    Dim s_Path As String
    s_Path = System.Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData)
    GetSpecialFolder_LocalAppData = s_Path
  End Function
#End Region

End Class
