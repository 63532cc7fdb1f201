Imports System.Xml
Imports System.Xml.Schema
Imports System.Runtime.InteropServices

''' <summary>
''' AutoDual exposes the public members to COM clients through a dual interface, so changing member
''' order or signatures changes what those clients see.
''' </summary>
<ClassInterface(ClassInterfaceType.AutoDual)> _
Public Class cReadTableNames
	Private FName As String
	Private PName As String
	Private NumberErrors As Integer
	''' <summary>
	''' Filled from index 1 by ValidationCallBack, so index 0 is left empty.
	''' </summary>
	Private ErrorMsg() As String

	''' <summary>
	''' Arrays here are used from index 1. tkey and tname hold one value at index 1, while fkey and
	''' fname hold one entry per field, up to nfields.
	''' </summary>
	Public Structure S_DBTableList
		Dim tkey() As String						'Table primary key text
		Dim tname() As String						'Table name text
		Dim nfields As Integer						'Number of key/field pairs for this table
		Dim fkey() As String						'Field primary key
		Dim fname() As String						'Field name
	End Structure

	Property FileName() As String
		Get
			FileName = FName
		End Get
		Set(ByVal Value As String)
			FName = Value
		End Set
	End Property

	Property ProgramName() As String
		Get
			ProgramName = PName
		End Get
		Set(ByVal Value As String)
			PName = Value
		End Set
	End Property


	''' <summary>
	''' NumberDBTables is not reset, so new tables are appended after the count passed in; pass 0
	''' for a fresh list. Returns False on a missing file, a read failure or any validation error.
	''' </summary>
	Public Function ReadFile(ByRef DBTable() As S_DBTableList, _
									ByRef NumberDBTables As Integer) As Boolean

		Dim SchemaPath As String

		Dim SchemaSet As New XmlSchemaSet()
		Dim readerSettings As XmlReaderSettings
		Dim Reader As System.Xml.XmlReader
		Dim Handled As String = ""

		Try
			ReadFile = True

			'If file does not exist, return a False value and exit
			If Dir(FName) = "" Then
				' No message is shown for a missing file.
				ReadFile = False
				GoTo Err_Exit
			End If

			NumberErrors = 0
			ReDim ErrorMsg(NumberErrors)

			'Set settings for XML reader
			SchemaSet = New XmlSchemaSet()

			'Find path to schema file
			SchemaPath = GetFilePath(System.Windows.Forms.Application.ExecutablePath)

			' The schema is added only when it is found beside the program; the file is read
			' either way.
			If System.IO.File.Exists(SchemaPath & "ZenleLixDefaultTableNameFile.xsd") Then
				SchemaSet.Add("http://www.vendor.example", SchemaPath & "ZenleLixDefaultTableNameFile.xsd")
			End If

			readerSettings = New XmlReaderSettings()
			readerSettings.ValidationType = ValidationType.Schema
			readerSettings.Schemas = SchemaSet
			AddHandler readerSettings.ValidationEventHandler, AddressOf ValidationCallBack

			Reader = System.Xml.XmlReader.Create(FName, readerSettings)

			Try
				' Validation errors do not stop the loop, so DBTable is still filled even when
				' ReadFile ends False.
				Do While (ReadNextNode(Reader, Handled))
					'MoveToContent skips by any elements that are not content nodes
					Reader.MoveToContent()

					If (Reader.NodeType = XmlNodeType.Element) Then
						If StrComp("table", Reader.Name, vbTextCompare) = 0 Then
							'This is a new table.  Add a record to the DBTable structure for this table
							NumberDBTables = NumberDBTables + 1
							' DBTable(0) stays unused, so the first table goes at index 1 with
							' nfields starting at 0.
							ReDim Preserve DBTable(NumberDBTables)
							ReDim DBTable(NumberDBTables).tkey(1)
							ReDim DBTable(NumberDBTables).tname(1)

						ElseIf StrComp("field", Reader.Name, vbTextCompare) = 0 Then
							'This is a new field record.
							DBTable(NumberDBTables).nfields = DBTable(NumberDBTables).nfields + 1
							' Each field element grows fkey and fname by one; the fkey and fname
							' elements that follow are stored at index nfields.
							ReDim Preserve DBTable(NumberDBTables).fkey(DBTable(NumberDBTables).nfields)
							ReDim Preserve DBTable(NumberDBTables).fname(DBTable(NumberDBTables).nfields)

						ElseIf StrComp("tkey", Reader.Name, vbTextCompare) = 0 Then
							DBTable(NumberDBTables).tkey(1) = Reader.ReadElementContentAsString

						ElseIf StrComp("tname", Reader.Name, vbTextCompare) = 0 Then
							DBTable(NumberDBTables).tname(1) = Reader.ReadElementContentAsString

						ElseIf StrComp("fkey", Reader.Name, vbTextCompare) = 0 Then
							DBTable(NumberDBTables).fkey(DBTable(NumberDBTables).nfields) = Reader.ReadElementContentAsString

						ElseIf StrComp("fname", Reader.Name, vbTextCompare) = 0 Then
							DBTable(NumberDBTables).fname(DBTable(NumberDBTables).nfields) = Reader.ReadElementContentAsString

						Else
							'Error
							'This should be caught by the schema validation check
						End If

					End If
				Loop

			Finally
				If Not (Reader Is Nothing) Then
					Reader.Dispose()
				End If
			End Try

			' Errors are reported only after the reader has been disposed.
			If NumberErrors > 0 Then
				ReadFile = False
				Call ReportXMLValidationErrors(FName, ProgramName, NumberErrors, ErrorMsg)
			End If

		Catch ex As Exception
			'Make generic error message
			ReadFile = False
			Call ReportXMLError(FName, ProgramName)
		End Try

Err_Exit:
	End Function


	Private Sub ValidationCallBack(ByVal sender As Object, ByVal e As Xml.Schema.ValidationEventArgs)

		NumberErrors = NumberErrors + 1
		ReDim Preserve ErrorMsg(NumberErrors)
		ErrorMsg(NumberErrors) = e.Message

	End Sub



End Class
