Imports System.Xml
Imports System.Xml.Schema
Imports Xunit

''' <summary>
''' Validates each sample file under the output folder's samples directory against its schema, which
''' is registered under its target namespace. Messages are gathered in a list, and the test passes
''' only if the list stays empty.
''' </summary>
Public Class SampleFileTests

    ''' <summary>
    ''' Warnings are reported too, so a sample outside the schema's namespace, which would not
    ''' be validated at all, fails here.
    ''' </summary>
    <Theory>
    <InlineData("tables.xml", "http://www.vendor.example", "ZenleLixDefaultTableNameFile.xsd")>
    <InlineData("report.xml", "http://www.lanmevik.com", "ZenleLixDefaultReportContents.xsd")>
    <InlineData("application/steel.xml", "http://www.materiallibrary.example", "ZenleLixMaterialLibrary.xsd")>
    <InlineData("user/mine.XML", "http://www.materiallibrary.example", "ZenleLixMaterialLibrary.xsd")>
    Public Sub SampleValidatesWithNoError(ByVal Sample As String, ByVal TargetNamespace As String, ByVal Schema As String)
        Dim Folder As String = AppDomain.CurrentDomain.BaseDirectory
        Dim Settings As New XmlReaderSettings
        Settings.Schemas.Add(TargetNamespace, IO.Path.Combine(Folder, Schema))
        Settings.ValidationType = ValidationType.Schema
        Settings.ValidationFlags = Settings.ValidationFlags Or XmlSchemaValidationFlags.ReportValidationWarnings
        Dim Errors As New List(Of String)
        ' With a handler attached, errors and warnings come here instead of being thrown, so every
        ' message in the file is gathered before the assertion.
        AddHandler Settings.ValidationEventHandler, Sub(sender, e) Errors.Add(e.Message)
        Using Reader As System.Xml.XmlReader = System.Xml.XmlReader.Create(IO.Path.Combine(Folder, "samples", Sample), Settings)
            ' Validation only happens as nodes are read, so this empty loop walks the whole
            ' document.
            While Reader.Read()
            End While
        End Using
        Assert.Empty(Errors)
    End Sub

End Class
