Module modGlobal
    Public Const NL As String = vbCrLf                      'New line

    ''' <summary>
    ''' Call this only from inside a Catch block, since the number and text come from the Err
    ''' object, which Catch fills from the exception.
    ''' </summary>
    Public Function ReportXMLError(ByVal FName As String, _
                                    ByVal ProgramName As String _
                                    ) As Boolean

        Dim XMLErrMsg As String

        XMLErrMsg = "Error number" & Space(1) & Err.Number & Space(1) & _
                    "occurred reading file" & Space(1) & FName & "!" & NL & NL
        XMLErrMsg = XMLErrMsg & Err.Description & NL & NL
        XMLErrMsg = XMLErrMsg & "The XML file has not been processed."
        Call MsgBox(XMLErrMsg, vbOKOnly, ProgramName)

    End Function

    ''' <summary>
    ''' ErrorMsg is read from index 1 to NumberErrors. One summary box is shown, then one box per
    ''' error; Cancel skips the rest.
    ''' </summary>
    Public Function ReportXMLValidationErrors(ByVal FName As String, _
                                    ByVal ProgramName As String, _
                                    ByVal NumberErrors As Integer, _
                                    ByVal ErrorMsg() As String _
                                    ) As Boolean

        Dim i As Integer
        Dim ErrMsg As String

        ErrMsg = "XML file name:" & Space(2) & FName & NL
        ErrMsg = ErrMsg & "Number of schema validation errors:" & Space(2) & NumberErrors & NL & NL
        ErrMsg = ErrMsg & "The XML file has not been processed.  Click OK to display errors."
        Call MsgBox(ErrMsg, vbOKOnly, ProgramName)

        For i = 1 To NumberErrors
            ErrMsg = "Validation Error #" & i & NL & NL
            ErrMsg = ErrMsg & ErrorMsg(i) & NL & NL
            ErrMsg = ErrMsg & "Click OK to display the next error.  Click Cancel to finish."

            If MsgBox(ErrMsg, vbOKCancel, ProgramName) = vbCancel Then Exit For
        Next i

    End Function

    ''' <summary>
    ''' Keeps FileName up to and including the last backslash, e.g. "C:\App\prog.exe" gives
    ''' "C:\App\". With no backslash the result is an empty string.
    ''' </summary>
    Public Function GetFilePath(ByVal FileName As String) As String

        Dim c As String
        Dim i As Long

        GetFilePath = FileName

        For i = Len(GetFilePath) To 1 Step -1

            c = Mid(GetFilePath, i, 1)

            If c = "\" Then
                Exit For
            Else
                GetFilePath = Mid(GetFilePath, 1, i - 1)
            End If
        Next i

    End Function

    ''' <summary>
    ''' Moves Reader on to the next content node for the readers' loops. ReadElementContentAs
    ''' leaves the reader on the node after the element it read, which has not been handled yet,
    ''' so that node is not read past. Handled keeps the line and position of the node handled
    ''' last. Returns False at the end of the file.
    ''' </summary>
    Public Function ReadNextNode(ByVal Reader As Xml.XmlReader, ByRef Handled As String) As Boolean

        Dim LineInfo As Xml.IXmlLineInfo = CType(Reader, Xml.IXmlLineInfo)

        'Back from an attribute to its element, which has been handled
        Reader.MoveToElement()
        If Reader.ReadState <> Xml.ReadState.Interactive OrElse Handled = LineInfo.LineNumber & ":" & LineInfo.LinePosition Then
            If Not Reader.Read() Then Return False
        End If
        Reader.MoveToContent()
        Handled = LineInfo.LineNumber & ":" & LineInfo.LinePosition
        ReadNextNode = Not Reader.EOF

    End Function
End Module
