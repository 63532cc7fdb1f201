''' <summary>
''' Writes each test's XML into a folder of its own, one element on a line unless Options says
''' otherwise.
''' </summary>
Module TestFiles

    Function NewFolder() As String
        Dim Folder As String = IO.Path.Combine(IO.Path.GetTempPath(), "xmlreader-" & Guid.NewGuid().ToString("N"))
        IO.Directory.CreateDirectory(Folder)
        Return Folder
    End Function

    Function Save(ByVal Folder As String, ByVal Name As String, ByVal Xml As XElement, Optional ByVal Options As SaveOptions = SaveOptions.None) As String
        Dim FileName As String = IO.Path.Combine(Folder, Name)
        Xml.Save(FileName, Options)
        Return FileName
    End Function

End Module
