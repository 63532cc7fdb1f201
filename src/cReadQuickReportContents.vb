' Reads an XML report-contents file into an SNet_ReportItemData structure that the caller passes
' in and owns. ReadFile streams the file with a schema-validating XmlReader and works as a flat
' state machine: item and object elements set flags and append a new slot to the matching array,
' and later property elements write into the most recently appended slot of whichever kind the
' flags select. ValidationCallBack runs during that same read and collects schema messages into
' the class's error fields, which ReadFile then checks once the reader closes. The nested
' structures hold the parsed data, using 1-based arrays whose counters equal the last used index,
' with SNet_ReportItem keeping document order by pointing into the per-kind arrays.
Option Explicit On

Imports System.Xml
Imports System.Windows.Forms

''' <summary>
''' AutoDual makes the runtime generate a dual COM class interface, so this class's public members
''' can be called through COM by early or late binding.
''' </summary>
<Global.System.Runtime.InteropServices.ClassInterface(Global.System.Runtime.InteropServices.ClassInterfaceType.AutoDual)> _
Public Class cReadQuickReportContents
    ''' <summary>
    ''' Path of the XML file that ReadFile opens, set through FileName before calling ReadFile.
    ''' </summary>
    Private FName As String
    ''' <summary>
    ''' Passed, together with the file path, to the error-reporting routines when reading fails.
    ''' </summary>
    Private PName As String
    ''' <summary>
    ''' Shared by ReadFile and ValidationCallBack: ReadFile resets it to zero before reading, the
    ''' callback increments it for each schema message, and ReadFile checks it after the reader
    ''' closes.
    ''' </summary>
    Private NumberErrors As Integer
    ''' <summary>
    ''' Holds messages at indices 1 to NumberErrors; index 0 is never filled, so an array of length
    ''' 1 means no errors.
    ''' </summary>
    Private ErrorMsg() As String

    Public Property FileName() As String
        Get
            Return FName
        End Get
        Set(ByVal value As String)
            FName = value
        End Set
    End Property
    Public Property ProgramName() As String
        Get
            Return PName
        End Get
        Set(ByVal value As String)
            PName = value
        End Set
    End Property

    ''' <summary>
    ''' Returns True only if the file exists, reads without an exception and raises no schema
    ''' validation messages; ReportItemData is cleared through Initialize and then filled in place,
    ''' so the caller sees a partial result when the read fails part way.
    ''' </summary>
    Public Function ReadFile(ByRef ReportItemData As SNet_ReportItemData) As Boolean
        Dim SchemaSet As System.Xml.Schema.XmlSchemaSet = New System.Xml.Schema.XmlSchemaSet

        Try

            Dim SchemaPath As String
            ' These flags record the kind of object whose child elements are being read; the
            ' property branches below test them in a fixed order to choose the target array.
            Dim rsIsControl, rsIsItem As Boolean
            Dim rsIsSection, rsIsPicture, rsIsTable, rsIsTableHeaders, rsIsRowHeaders As Boolean
            Dim rsIsText As Boolean
            Dim rsIsPageBreak, rsIsBlankLine, rsIsOther As Boolean
            ' Scratch value reused by the alignment, caption location, return and number branches;
            ' an unrecognized alignment or location string assigns nothing, so the value left from
            ' an earlier element is the one stored.
            Dim EnumValue As Long
            Dim StringValue As String
            ' Passed by reference to ReadNextNode on every pass of the read loop and not otherwise
            ' used in this method.
            Dim Handled As String = ""

            ' Starts as True; each failure path below sets it to False. Dir returns an empty
            ' string when no file matches FName, which ends the call before the data structure is
            ' touched.
            ReadFile = True
            'check file

            If Dir(FName) = "" Then
                'File does not exist, skip reading file
                ReadFile = False
                Exit Function
            End If

            ' Cleared before reading so no context is carried over from an earlier call.
            rsIsControl = False
            rsIsItem = False
            rsIsSection = False
            rsIsPicture = False
            rsIsTable = False
            rsIsTableHeaders = False
            rsIsRowHeaders = False
            rsIsText = False
            rsIsPageBreak = False
            rsIsBlankLine = False
            rsIsOther = False

            'no errors yet
            NumberErrors = 0
            ' ReDim without Preserve discards messages from any earlier call and leaves only the
            ' unused slot 0.
            ReDim ErrorMsg(NumberErrors)

            SchemaSet = New System.Xml.Schema.XmlSchemaSet

            ' The schema is looked for in the folder that GetFilePath derives from the running
            ' executable's path, with the file name appended directly, so the returned folder
            ' needs a trailing separator.
            SchemaPath = GetFilePath(Application.ExecutablePath)
            ' If the schema file is absent the set stays empty and the file is read without schema
            ' checks against it.
            If System.IO.File.Exists(SchemaPath & "ZenleLixDefaultReportContents.xsd") Then
                SchemaSet.Add("http://www.lanmevik.com", SchemaPath & "ZenleLixDefaultReportContents.xsd")
            End If

            ' With ValidationType.Schema and a handler attached, schema problems go to
            ' ValidationCallBack as events instead of stopping the read, so a file with schema
            ' errors still loads in full.
            Dim settings As XmlReaderSettings = New XmlReaderSettings()
            settings.ValidationType = ValidationType.Schema
            settings.Schemas = SchemaSet
            AddHandler settings.ValidationEventHandler, AddressOf ValidationCallBack

            ' Must run before the loop: it creates the slot-0 entries and sets every counter to
            ' zero, which the appends below depend on.
            ReportItemData.Initialize()

            ' Using disposes the reader and releases the file even when an exception jumps to the
            ' Catch block.
            Using reader As System.Xml.XmlReader = System.Xml.XmlReader.Create(FName, settings)

                ' Each pass handles at most one element; the ReadElementContentAs calls below read
                ' the element's text and leave the reader after its end tag.
                While ReadNextNode(reader, Handled)

                    ' MoveToContent skips whitespace, comments and processing instructions,
                    ' leaving the reader on the next content node such as an element or end tag.
                    reader.MoveToContent()

                    ' End tags and text nodes fall through untouched; context flags change only
                    ' when a new control or item element starts.
                    If reader.NodeType = XmlNodeType.Element Then

                        ' StrComp with vbTextCompare is case-insensitive and returns 0 on a match,
                        ' so element names match regardless of case.
                        If StrComp("control", reader.Name, vbTextCompare) = 0 Then
                            rsIsControl = True
                            rsIsItem = False
                            rsIsSection = False
                            rsIsPicture = False
                            rsIsTable = False
                            rsIsTableHeaders = False
                            rsIsRowHeaders = False
                            rsIsText = False
                            rsIsPageBreak = False
                            rsIsBlankLine = False
                            rsIsOther = False

                        ElseIf StrComp("item", reader.Name, vbTextCompare) = 0 Then
                            ' A new item clears every context flag, so properties read before its
                            ' object element appears are not applied to the previous object.
                            rsIsControl = False
                            rsIsItem = True
                            rsIsSection = False
                            rsIsPicture = False
                            rsIsTable = False
                            rsIsTableHeaders = False
                            rsIsRowHeaders = False
                            rsIsText = False
                            rsIsPageBreak = False
                            rsIsBlankLine = False
                            rsIsOther = False

                            ' Grows ReportItem by one: with 2 items already read, the counter
                            ' becomes 3 and the array is resized to indices 0 to 3, keeping the
                            ' earlier entries, before slot 3 gets its defaults.
                            ReportItemData.NumberReportItems = ReportItemData.NumberReportItems + 1
                            ReDim Preserve ReportItemData.ReportItem(ReportItemData.NumberReportItems)
                            ReportItemData.ReportItem(ReportItemData.NumberReportItems).Initialize()

                        ElseIf StrComp("section", reader.Name, vbTextCompare) = 0 Then
                            ' Only this flag is set; the other flags stay cleared from the
                            ' preceding item element, so the section branch wins in the property
                            ' tests below.
                            rsIsSection = True

                            ' Appends a section slot in the same way as items; the new last index
                            ' is the section counter itself.
                            ReportItemData.NumberReportSections = ReportItemData.NumberReportSections + 1
                            ReDim Preserve ReportItemData.ReportSection(ReportItemData.NumberReportSections)
                            ReportItemData.ReportSection(ReportItemData.NumberReportSections).Initialize()

                            ' The current item records which object kind it holds and that
                            ' object's index: for the third picture in a file, ItemType(1) is
                            ' "picture" and n is 3, which lets a consumer walk ReportItem in
                            ' document order and look up each object.
                            ReportItemData.ReportItem(ReportItemData.NumberReportItems).ItemType(1) = reader.Name
                            ReportItemData.ReportItem(ReportItemData.NumberReportItems).n = ReportItemData.NumberReportSections

                        ElseIf StrComp("picture", reader.Name, vbTextCompare) = 0 Then
                            ' Picture context; the append and link steps match the section branch.
                            rsIsPicture = True

                            ReportItemData.NumberReportPictures = ReportItemData.NumberReportPictures + 1
                            ReDim Preserve ReportItemData.ReportPicture(ReportItemData.NumberReportPictures)
                            ReportItemData.ReportPicture(ReportItemData.NumberReportPictures).Initialize()

                            ReportItemData.ReportItem(ReportItemData.NumberReportItems).ItemType(1) = reader.Name
                            ReportItemData.ReportItem(ReportItemData.NumberReportItems).n = ReportItemData.NumberReportPictures

                        ElseIf StrComp("table", reader.Name, vbTextCompare) = 0 Then
                            ' Table context; format_file, key and name elements that follow go to
                            ' this table slot.
                            rsIsTable = True

                            ReportItemData.NumberReportTables = ReportItemData.NumberReportTables + 1
                            ReDim Preserve ReportItemData.ReportTable(ReportItemData.NumberReportTables)
                            ReportItemData.ReportTable(ReportItemData.NumberReportTables).Initialize()

                            ReportItemData.ReportItem(ReportItemData.NumberReportItems).ItemType(1) = reader.Name
                            ReportItemData.ReportItem(ReportItemData.NumberReportItems).n = ReportItemData.NumberReportTables

                        ElseIf StrComp("table_id", reader.Name, vbTextCompare) = 0 Then
                            ' Sets a flag that none of the branches below read, so a table_id
                            ' element changes nothing in ReportItemData.
                            rsIsTableHeaders = True

                        ElseIf StrComp("text", reader.Name, vbTextCompare) = 0 Then
                            rsIsText = True

                            ' Text context; data and return elements that follow build this slot's
                            ' Data(1) string.
                            ReportItemData.NumberReportTexts = ReportItemData.NumberReportTexts + 1
                            ReDim Preserve ReportItemData.ReportText(ReportItemData.NumberReportTexts)
                            ReportItemData.ReportText(ReportItemData.NumberReportTexts).Initialize()

                            ReportItemData.ReportItem(ReportItemData.NumberReportItems).ItemType(1) = reader.Name
                            ReportItemData.ReportItem(ReportItemData.NumberReportItems).n = ReportItemData.NumberReportTexts

                            'Ignore
                        ElseIf StrComp("text_add", reader.Name, vbTextCompare) = 0 Then
                            ' The flag is set only when at least one text object exists, and no
                            ' branch below reads it, so the element's content is skipped.
                            If ReportItemData.NumberReportTexts > 0 Then
                                rsIsRowHeaders = True
                            End If

                        ElseIf StrComp("page_break", reader.Name, vbTextCompare) = 0 Then
                            rsIsPageBreak = True

                            ' Page breaks are stored as bare integers, so the new slot needs no
                            ' Initialize call and stays 0 until a number element sets it.
                            ReportItemData.NumberReportPageBreaks = ReportItemData.NumberReportPageBreaks + 1
                            ReDim Preserve ReportItemData.ReportPageBreak(ReportItemData.NumberReportPageBreaks)

                            ReportItemData.ReportItem(ReportItemData.NumberReportItems).ItemType(1) = reader.Name
                            ReportItemData.ReportItem(ReportItemData.NumberReportItems).n = ReportItemData.NumberReportPageBreaks

                        ElseIf StrComp("blank_line", reader.Name, vbTextCompare) = 0 Then
                            rsIsBlankLine = True

                            ' Blank lines use the same integer-slot scheme as page breaks, with a
                            ' number element supplying the value.
                            ReportItemData.NumberReportBlankLines = ReportItemData.NumberReportBlankLines + 1
                            ReDim Preserve ReportItemData.ReportBlankLine(ReportItemData.NumberReportBlankLines)

                            ReportItemData.ReportItem(ReportItemData.NumberReportItems).ItemType(1) = reader.Name
                            ReportItemData.ReportItem(ReportItemData.NumberReportItems).n = ReportItemData.NumberReportBlankLines

                        ElseIf StrComp("more", reader.Name, vbTextCompare) = 0 Then
                            rsIsOther = True

                            ' Appends an other-item slot whose type, group and spacing settings
                            ' come from the elements that follow.
                            ReportItemData.NumberReportOtherItems = ReportItemData.NumberReportOtherItems + 1
                            ReDim Preserve ReportItemData.ReportOtherItem(ReportItemData.NumberReportOtherItems)
                            ReportItemData.ReportOtherItem(ReportItemData.NumberReportOtherItems).Initialize()

                            ReportItemData.ReportItem(ReportItemData.NumberReportItems).ItemType(1) = reader.Name
                            ReportItemData.ReportItem(ReportItemData.NumberReportItems).n = ReportItemData.NumberReportOtherItems

                        ElseIf StrComp("version", reader.Name, vbTextCompare) = 0 Then
                            ' Top-level report values always go to index 1 of their two-slot
                            ' arrays, whatever item context is active; a repeated element
                            ' overwrites the earlier value.
                            ReportItemData.Version(1) = reader.ReadElementContentAsString

                        ElseIf StrComp("format_file", reader.Name, vbTextCompare) = 0 Then
                            ' The same element name serves two owners: the whole report while in
                            ' control context, or the latest table while in table context; in any
                            ' other context the element's content is not read.
                            If rsIsControl Then
                                ReportItemData.FormatFileName(1) = reader.ReadElementContentAsString
                            ElseIf rsIsTable Then
                                ReportItemData.ReportTable(ReportItemData.NumberReportTables).FormatFileName(1) = reader.ReadElementContentAsString
                            End If

                        ElseIf StrComp("logo_file", reader.Name, vbTextCompare) = 0 Then
                            ReportItemData.LogoFileName(1) = reader.ReadElementContentAsString

                        ElseIf StrComp("company_name", reader.Name, vbTextCompare) = 0 Then
                            ReportItemData.CompanyName(1) = reader.ReadElementContentAsString

                        ElseIf StrComp("report_title", reader.Name, vbTextCompare) = 0 Then
                            ReportItemData.ReportTitle(1) = reader.ReadElementContentAsString

                            'Section
                        ElseIf StrComp("header", reader.Name, vbTextCompare) = 0 Then
                            ' Section-only elements write to the latest section slot without
                            ' checking the flags, so in a file with no section yet they land in
                            ' placeholder slot 0.
                            ReportItemData.ReportSection(ReportItemData.NumberReportSections).Caption(1) = reader.ReadElementContentAsString

                        ElseIf StrComp("level", reader.Name, vbTextCompare) = 0 Then
                            ReportItemData.ReportSection(ReportItemData.NumberReportSections).Level = reader.ReadElementContentAsInt

                            'Used by Multiple Objects
                        ElseIf StrComp("is_numbered", reader.Name, vbTextCompare) = 0 Then
                            ' Shared element names are routed by the first set flag in the order
                            ' section, picture, table, and then text or other where supported;
                            ' when no listed flag is set, the value is not read.
                            If rsIsSection Then
                                ReportItemData.ReportSection(ReportItemData.NumberReportSections).IsNumbered = reader.ReadElementContentAsBoolean

                            ElseIf rsIsPicture Then
                                ReportItemData.ReportPicture(ReportItemData.NumberReportPictures).IsNumbered = reader.ReadElementContentAsBoolean

                            ElseIf rsIsTable Then
                                ReportItemData.ReportTable(ReportItemData.NumberReportTables).IsNumbered = reader.ReadElementContentAsBoolean
                            End If

                        ElseIf StrComp("alignment", reader.Name, vbTextCompare) = 0 Then
                            ' Section and picture both take the alignment; for any other context
                            ' the string is read and converted but not stored.
                            StringValue = reader.ReadElementContentAsString
                            If StrComp("Left", StringValue, vbTextCompare) = 0 Then
                                EnumValue = 0      '(enumCaptionAlignment) = SS_ALIGN_LEFT 0
                            ElseIf StrComp("Center", StringValue, vbTextCompare) = 0 Then
                                EnumValue = 2      '(enumCaptionAlignment) = SS_ALIGN_CENTER 2
                            ElseIf StrComp("Right", StringValue, vbTextCompare) = 0 Then
                                EnumValue = 1      '(enumCaptionAlignment) = SS_ALIGN_RIGHT 1
                            End If

                            If rsIsSection Then
                                ReportItemData.ReportSection(ReportItemData.NumberReportSections).CaptionAlignment = CInt(EnumValue)

                            ElseIf rsIsPicture Then
                                ReportItemData.ReportPicture(ReportItemData.NumberReportPictures).PictureAlignment = CInt(EnumValue)

                            End If

                        ElseIf StrComp("conditional", reader.Name, vbTextCompare) = 0 Then
                            ' Conditional applies only to sections and, like header and level,
                            ' always targets the latest section slot.
                            ReportItemData.ReportSection(ReportItemData.NumberReportSections).Conditional = reader.ReadElementContentAsBoolean

                        ElseIf StrComp("page_break_before", reader.Name, vbTextCompare) = 0 Then
                            ' The five context checks give one element name five possible
                            ' destinations; only the first matching flag receives the value.
                            If rsIsSection Then
                                ReportItemData.ReportSection(ReportItemData.NumberReportSections).PageBreakBefore = reader.ReadElementContentAsBoolean

                            ElseIf rsIsPicture Then
                                ReportItemData.ReportPicture(ReportItemData.NumberReportPictures).PageBreakBefore = reader.ReadElementContentAsBoolean

                            ElseIf rsIsTable Then
                                ReportItemData.ReportTable(ReportItemData.NumberReportTables).PageBreakBefore = reader.ReadElementContentAsBoolean

                            ElseIf rsIsText Then
                                ReportItemData.ReportText(ReportItemData.NumberReportTexts).PageBreakBefore = reader.ReadElementContentAsBoolean

                            ElseIf rsIsOther Then
                                ReportItemData.ReportOtherItem(ReportItemData.NumberReportOtherItems).PageBreakBefore = reader.ReadElementContentAsBoolean
                            End If

                        ElseIf StrComp("page_break_after", reader.Name, vbTextCompare) = 0 Then
                            If rsIsSection Then
                                ReportItemData.ReportSection(ReportItemData.NumberReportSections).PageBreakAfter = reader.ReadElementContentAsBoolean

                            ElseIf rsIsPicture Then
                                ReportItemData.ReportPicture(ReportItemData.NumberReportPictures).PageBreakAfter = reader.ReadElementContentAsBoolean

                            ElseIf rsIsTable Then
                                ReportItemData.ReportTable(ReportItemData.NumberReportTables).PageBreakAfter = reader.ReadElementContentAsBoolean

                            ElseIf rsIsText Then
                                ReportItemData.ReportText(ReportItemData.NumberReportTexts).PageBreakAfter = reader.ReadElementContentAsBoolean

                            ElseIf rsIsOther Then
                                ReportItemData.ReportOtherItem(ReportItemData.NumberReportOtherItems).PageBreakAfter = reader.ReadElementContentAsBoolean
                            End If

                        ElseIf StrComp("blank_line_before", reader.Name, vbTextCompare) = 0 Then
                            ' Blank-line counts are read as integers, so non-numeric content
                            ' raises an exception that ends the read in the Catch block.
                            If rsIsSection Then
                                ReportItemData.ReportSection(ReportItemData.NumberReportSections).NumberBlankLinesBefore = reader.ReadElementContentAsInt

                            ElseIf rsIsPicture Then
                                ReportItemData.ReportPicture(ReportItemData.NumberReportPictures).NumberBlankLinesBefore = reader.ReadElementContentAsInt

                            ElseIf rsIsTable Then
                                ReportItemData.ReportTable(ReportItemData.NumberReportTables).NumberBlankLinesBefore = reader.ReadElementContentAsInt

                            ElseIf rsIsText Then
                                ReportItemData.ReportText(ReportItemData.NumberReportTexts).NumberBlankLinesBefore = reader.ReadElementContentAsInt

                            ElseIf rsIsOther Then
                                ReportItemData.ReportOtherItem(ReportItemData.NumberReportOtherItems).NumberBlankLinesBefore = reader.ReadElementContentAsInt
                            End If

                        ElseIf StrComp("blank_line_after", reader.Name, vbTextCompare) = 0 Then
                            If rsIsSection Then
                                ReportItemData.ReportSection(ReportItemData.NumberReportSections).NumberBlankLinesAfter = reader.ReadElementContentAsInt

                            ElseIf rsIsPicture Then
                                ReportItemData.ReportPicture(ReportItemData.NumberReportPictures).NumberBlankLinesAfter = reader.ReadElementContentAsInt

                            ElseIf rsIsTable Then
                                ReportItemData.ReportTable(ReportItemData.NumberReportTables).NumberBlankLinesAfter = reader.ReadElementContentAsInt

                            ElseIf rsIsText Then
                                ReportItemData.ReportText(ReportItemData.NumberReportTexts).NumberBlankLinesAfter = reader.ReadElementContentAsInt

                            ElseIf rsIsOther Then
                                ReportItemData.ReportOtherItem(ReportItemData.NumberReportOtherItems).NumberBlankLinesAfter = reader.ReadElementContentAsInt
                            End If

                            'Picture
                        ElseIf StrComp("source", reader.Name, vbTextCompare) = 0 Then
                            ' Picture-specific elements write to the latest picture slot without
                            ' checking flags, in the same way as the section-specific ones.
                            ReportItemData.ReportPicture(ReportItemData.NumberReportPictures).Source = reader.ReadElementContentAsInt

                        ElseIf StrComp("source_name", reader.Name, vbTextCompare) = 0 Then
                            ReportItemData.ReportPicture(ReportItemData.NumberReportPictures).SourceName(1) = reader.ReadElementContentAsString

                        ElseIf StrComp("aspect_ratio", reader.Name, vbTextCompare) = 0 Then
                            ' Read as Double, so the text must parse as an XML number;
                            ' aspect_ratio, max_height, max_width, time and phase_angle all use
                            ' this conversion.
                            ReportItemData.ReportPicture(ReportItemData.NumberReportPictures).AspectRatio = reader.ReadElementContentAsDouble

                        ElseIf StrComp("max_height_width_units", reader.Name, vbTextCompare) = 0 Then
                            ReportItemData.ReportPicture(ReportItemData.NumberReportPictures).Units = reader.ReadElementContentAsInt

                        ElseIf StrComp("max_height", reader.Name, vbTextCompare) = 0 Then
                            ReportItemData.ReportPicture(ReportItemData.NumberReportPictures).MaxHeight = reader.ReadElementContentAsDouble

                        ElseIf StrComp("max_width", reader.Name, vbTextCompare) = 0 Then
                            ReportItemData.ReportPicture(ReportItemData.NumberReportPictures).MaxWidth = reader.ReadElementContentAsDouble

                        ElseIf StrComp("caption", reader.Name, vbTextCompare) = 0 Then
                            ReportItemData.ReportPicture(ReportItemData.NumberReportPictures).Caption(1) = reader.ReadElementContentAsString

                        ElseIf StrComp("caption_location", reader.Name, vbTextCompare) = 0 Then
                            ' Maps the location text case-insensitively to the integer stored on
                            ' the picture; for a value matching neither listed word, the EnumValue
                            ' left from an earlier element is stored.
                            StringValue = reader.ReadElementContentAsString
                            If StrComp("Above", StringValue, vbTextCompare) = 0 Then
                                EnumValue = 0      '(enumCaptionLocation) = SS_CAPLOC_ABOVE 0
                            ElseIf StrComp("Below", StringValue, vbTextCompare) = 0 Then
                                EnumValue = 1      '(enumCaptionLocation) = SS_CAPLOC_BELOW 1
                            End If
                            ReportItemData.ReportPicture(ReportItemData.NumberReportPictures).CaptionLocation = CInt(EnumValue)

                        ElseIf StrComp("caption_alignment", reader.Name, vbTextCompare) = 0 Then
                            ' Uses the same text-to-number mapping as the alignment branch, but
                            ' always stores into the latest picture's caption alignment.
                            StringValue = reader.ReadElementContentAsString
                            If StrComp("Left", StringValue, vbTextCompare) = 0 Then
                                EnumValue = 0      '(enumCaptionAlignment) = SS_ALIGN_LEFT 0
                            ElseIf StrComp("Center", StringValue, vbTextCompare) = 0 Then
                                EnumValue = 2      '(enumCaptionAlignment) = SS_ALIGN_CENTER 2
                            ElseIf StrComp("Right", StringValue, vbTextCompare) = 0 Then
                                EnumValue = 1      '(enumCaptionAlignment) = SS_ALIGN_RIGHT 1
                            End If
                            ReportItemData.ReportPicture(ReportItemData.NumberReportPictures).CaptionAlignment = CInt(EnumValue)

                        ElseIf StrComp("group", reader.Name, vbTextCompare) = 0 Then
                            ' Group goes to the latest picture or other item depending on context;
                            ' table, section and text objects ignore it.
                            If rsIsPicture Then
                                ReportItemData.ReportPicture(ReportItemData.NumberReportPictures).Group(1) = reader.ReadElementContentAsString
                            ElseIf rsIsOther Then
                                ReportItemData.ReportOtherItem(ReportItemData.NumberReportOtherItems).Group(1) = reader.ReadElementContentAsString
                            End If

                        ElseIf StrComp("overwrite_loads", reader.Name, vbTextCompare) = 0 Then
                            ReportItemData.ReportPicture(ReportItemData.NumberReportPictures).OverwriteLoads = reader.ReadElementContentAsBoolean

                        ElseIf StrComp("load", reader.Name, vbTextCompare) = 0 Then
                            ' Each load element replaces the single stored value, so only the last
                            ' load inside a picture is kept.
                            ReportItemData.ReportPicture(ReportItemData.NumberReportPictures).Load(1) = reader.ReadElementContentAsString

                        ElseIf StrComp("result_type", reader.Name, vbTextCompare) = 0 Then
                            ReportItemData.ReportPicture(ReportItemData.NumberReportPictures).ResultType = reader.ReadElementContentAsInt

                        ElseIf StrComp("step", reader.Name, vbTextCompare) = 0 Then
                            ReportItemData.ReportPicture(ReportItemData.NumberReportPictures).MyStep = reader.ReadElementContentAsInt

                        ElseIf StrComp("time", reader.Name, vbTextCompare) = 0 Then
                            ReportItemData.ReportPicture(ReportItemData.NumberReportPictures).Time = reader.ReadElementContentAsDouble

                        ElseIf StrComp("response_type", reader.Name, vbTextCompare) = 0 Then
                            ReportItemData.ReportPicture(ReportItemData.NumberReportPictures).ResponseType = reader.ReadElementContentAsInt

                        ElseIf StrComp("phase_angle", reader.Name, vbTextCompare) = 0 Then
                            ReportItemData.ReportPicture(ReportItemData.NumberReportPictures).PhaseAngle = reader.ReadElementContentAsDouble

                            'Table
                        ElseIf StrComp("key", reader.Name, vbTextCompare) = 0 Then
                            ' Table key and name write to the latest table slot without a flag
                            ' check.
                            ReportItemData.ReportTable(ReportItemData.NumberReportTables).Key(1) = reader.ReadElementContentAsString

                        ElseIf StrComp("name", reader.Name, vbTextCompare) = 0 Then
                            ReportItemData.ReportTable(ReportItemData.NumberReportTables).Name(1) = reader.ReadElementContentAsString

                            'Text
                        ElseIf StrComp("title", reader.Name, vbTextCompare) = 0 Then
                            ' Title is replaced by each title element, whereas data and return
                            ' below append.
                            ReportItemData.ReportText(ReportItemData.NumberReportTexts).Title(1) = reader.ReadElementContentAsString

                        ElseIf StrComp("data", reader.Name, vbTextCompare) = 0 Then
                            ' += appends to the existing text, so several data elements join in
                            ' document order; the first append starts from the empty slot left by
                            ' Initialize.
                            ReportItemData.ReportText(ReportItemData.NumberReportTexts).Data(1) += reader.ReadElementContentAsString

                        ElseIf StrComp("return", reader.Name, vbTextCompare) = 0 Then
                            ' Appends the given number of line breaks: a value of 2 adds two
                            ' carriage-return/line-feed pairs to the text built so far, and 0 or a
                            ' negative value adds none.
                            EnumValue = reader.ReadElementContentAsInt
                            For k As Long = 1 To EnumValue
                                ReportItemData.ReportText(ReportItemData.NumberReportTexts).Data(1) += vbCrLf
                            Next

                            'PageBreak, BlankLines, and Other
                        ElseIf StrComp("number", reader.Name, vbTextCompare) = 0 Then
                            ' The count becomes the value of the current page-break or blank-line
                            ' slot; in any other context it is read and discarded.
                            EnumValue = reader.ReadElementContentAsInt
                            If rsIsPageBreak Then
                                ReportItemData.ReportPageBreak(ReportItemData.NumberReportPageBreaks) = CInt(EnumValue)
                            ElseIf rsIsBlankLine Then
                                ReportItemData.ReportBlankLine(ReportItemData.NumberReportBlankLines) = CInt(EnumValue)
                            End If

                        ElseIf StrComp("type", reader.Name, vbTextCompare) = 0 Then
                            ' Only other items take a type; in other contexts the element's
                            ' content is not read.
                            If rsIsOther Then
                                ReportItemData.ReportOtherItem(ReportItemData.NumberReportOtherItems).Type = reader.ReadElementContentAsInt
                            End If

                        End If
                    End If

                End While

            End Using


            ' Runs only after the reader is disposed, so every validation message has been
            ' gathered; any count above zero turns the result False and hands all messages to the
            ' reporter.
            If NumberErrors > 0 Then
                ReadFile = False
                ReportXMLValidationErrors(FName, ProgramName, NumberErrors, ErrorMsg)
            End If

        Catch ex As Exception
            ' Any exception, such as malformed XML, a failed content conversion or an out-of-range
            ' index, makes the result False and is reported through ReportXMLError; the validation
            ' message list is not reported on this path.
            ReadFile = False
            ReportXMLError(FName, ProgramName)
        End Try


    End Function

    ''' <summary>
    ''' Called by the reader for each validation event; it grows ErrorMsg by one, keeping earlier
    ''' messages, and stores the new message at the index equal to the new count.
    ''' </summary>
    Private Sub ValidationCallBack(ByVal sender As Object, ByVal e As System.Xml.Schema.ValidationEventArgs)
        NumberErrors = NumberErrors + 1
        ReDim Preserve ErrorMsg(NumberErrors)

        ErrorMsg(NumberErrors) = e.Message

    End Sub

    ''' <summary>
    ''' One report heading; its values start from Initialize and are then replaced by section child
    ''' elements while section context is active.
    ''' </summary>
    Public Structure SNet_ReportSection
        Public Caption() As String
        Public Level As Integer
        Public IsNumbered As Boolean
        Public CaptionAlignment As Integer
        Public Conditional As Boolean
        Public PageBreakBefore As Boolean
        Public PageBreakAfter As Boolean
        Public NumberBlankLinesBefore As Integer
        Public NumberBlankLinesAfter As Integer

        ''' <summary>
        ''' Sets defaults for elements the file omits: level 1, numbered, conditional, left-aligned
        ''' (0 in the alignment mapping), no page breaks and no blank lines.
        ''' </summary>
        Public Sub Initialize()
            ReDim Caption(1)
            Level = 1
            IsNumbered = True 'Boolean
            CaptionAlignment = 0
            Conditional = True 'Boolean
            PageBreakBefore = False
            PageBreakAfter = False
            NumberBlankLinesBefore = 0
            NumberBlankLinesAfter = 0
        End Sub
    End Structure

    ''' <summary>
    ''' One report picture; its values come from picture child elements, and the fields from Group
    ''' onward default to values that the reading code only replaces when the matching element
    ''' appears.
    ''' </summary>
    Public Structure SNet_ReportPicture
        Public Source As Integer 'File = 1, Data = 2
        Public SourceName() As String
        Public AspectRatio As Double
        Public Units As Integer
        Public MaxHeight As Double
        Public MaxWidth As Double
        Public PictureAlignment As Integer
        Public IsNumbered As Boolean
        Public Caption() As String
        Public CaptionLocation As Integer
        Public CaptionAlignment As Integer
        Public PageBreakBefore As Boolean
        Public PageBreakAfter As Boolean
        Public NumberBlankLinesBefore As Integer
        Public NumberBlankLinesAfter As Integer
        Public Group() As String
        Public OverwriteLoads As Boolean
        Public Load() As String
        Public ResultType As Integer
        Public MyStep As Integer
        Public Time As Double
        Public ResponseType As Integer
        Public PhaseAngle As Double

        ''' <summary>
        ''' Defaults: source 1, aspect ratio 1, unit 1, zero maximum size, numbered, caption
        ''' location 1 (Below in the reader's mapping) and left caption alignment.
        ''' </summary>
        Public Sub Initialize()
            Source = 1
            ReDim SourceName(1)
            AspectRatio = 1 'FileAspectRatio
            Units = 1 'sliEnglish
            MaxHeight = 0
            MaxWidth = 0
            PictureAlignment = 0
            IsNumbered = True
            ReDim Caption(1)
            CaptionLocation = 1
            CaptionAlignment = 0 ' sliLeft
            PageBreakBefore = False
            PageBreakAfter = False
            NumberBlankLinesBefore = 0
            NumberBlankLinesAfter = 0
            ' Unless a group element follows, the picture's group is the text "All".
            ReDim Group(1) : Group(1) = "All"

            OverwriteLoads = False
            ReDim Load(1)
            ' -1 and -1E+30 are the stored values when a picture has no result_type, step,
            ' response_type, time or phase_angle element.
            ResultType = -1
            MyStep = -1
            Time = -1E+30
            ResponseType = -1
            PhaseAngle = -1E+30
        End Sub

    End Structure

    ''' <summary>
    ''' One report table; string values are kept at index 1 of two-slot arrays, like the other
    ''' structures.
    ''' </summary>
    Public Structure SNet_ReportTable
        Public Key() As String
        Public Name() As String
        Public IsNumbered As Boolean
        Public FormatFileName() As String
        Public PageBreakBefore As Boolean
        Public PageBreakAfter As Boolean
        Public NumberBlankLinesBefore As Integer
        Public NumberBlankLinesAfter As Integer

        ''' <summary>
        ''' Defaults to numbered with no page breaks or blank lines; key, name and format file stay
        ''' empty until their elements are read.
        ''' </summary>
        Public Sub Initialize()
            ReDim Key(1)
            ReDim Name(1)
            IsNumbered = True
            ReDim FormatFileName(1)
            PageBreakBefore = False
            PageBreakAfter = False
            NumberBlankLinesBefore = 0
            NumberBlankLinesAfter = 0
        End Sub

    End Structure

    ''' <summary>
    ''' One text block; Data(1) grows through appends of data text and line breaks rather than being
    ''' assigned once.
    ''' </summary>
    Public Structure SNet_ReportText
        Public Title() As String
        Public Data() As String
        Public PageBreakBefore As Boolean
        Public PageBreakAfter As Boolean
        Public NumberBlankLinesBefore As Integer
        Public NumberBlankLinesAfter As Integer

        ''' <summary>
        ''' Leaves Title(1) and Data(1) unset, so the first data append starts from an empty string.
        ''' </summary>
        Public Sub Initialize()
            ReDim Title(1)
            ReDim Data(1)
            PageBreakBefore = False
            PageBreakAfter = False
            NumberBlankLinesBefore = 0
            NumberBlankLinesAfter = 0
        End Sub

    End Structure

    ''' <summary>
    ''' A report entry of the kind read from a "more" element, carrying a numeric type and a group.
    ''' </summary>
    Public Structure SNet_ReportOtherItem
        Public Type As Integer
        Public Group() As String
        Public PageBreakBefore As Boolean
        Public PageBreakAfter As Boolean
        Public NumberBlankLinesBefore As Integer
        Public NumberBlankLinesAfter As Integer

        Public Sub Initialize()
            Type = 1
            ' Assigns the number 1 to a String element, which becomes the text "1" through
            ' implicit conversion.
            ReDim Group(1) : Group(1) = 1
            PageBreakBefore = False
            PageBreakAfter = False
            NumberBlankLinesBefore = 0
            NumberBlankLinesAfter = 0
        End Sub
    End Structure

    ''' <summary>
    ''' One entry per item element in document order: ItemType(1) holds the object element's name
    ''' and n its index in the matching per-kind array.
    ''' </summary>
    Public Structure SNet_ReportItem
        Public ItemType() As String
        Public n As Integer

        ''' <summary>
        ''' n = 0 points at the placeholder slot of each per-kind array until an object element sets
        ''' it.
        ''' </summary>
        Public Sub Initialize()
            ReDim ItemType(1)
            n = 0
        End Sub

    End Structure

    ''' <summary>
    ''' Whole parsed report: header strings at index 1, then for each kind a counter and an array
    ''' whose used slots are 1 to the counter, with slot 0 as a defaulted placeholder.
    ''' </summary>
    Public Structure SNet_ReportItemData
        Public Version() As String
        Public FormatFileName() As String
        Public LogoFileName() As String
        Public CompanyName() As String
        Public ReportTitle() As String
        'Show Items
        Public NumberReportSections As Integer
        ''' <summary>
        ''' After two section elements, NumberReportSections is 2 and ReportSection spans indices 0
        ''' to 2; the same counter-equals-last-index rule holds for every kind below.
        ''' </summary>
        Public ReportSection() As SNet_ReportSection
        Public NumberReportPictures As Integer
        Public ReportPicture() As SNet_ReportPicture
        Public NumberReportTables As Integer
        Public ReportTable() As SNet_ReportTable
        Public NumberReportTexts As Integer
        Public ReportText() As SNet_ReportText
        Public NumberReportPageBreaks As Integer
        Public ReportPageBreak() As Integer
        Public NumberReportBlankLines As Integer
        Public ReportBlankLine() As Integer
        Public NumberReportOtherItems As Integer
        Public ReportOtherItem() As SNet_ReportOtherItem

        Public NumberReportItems As Integer
        Public ReportItem() As SNet_ReportItem

        ''' <summary>
        ''' Must run before ReadFile's appends, which use the counters as the last valid index and
        ''' grow each array from them.
        ''' </summary>
        Public Sub Initialize()
            ReDim Version(1)
            ReDim FormatFileName(1)
            ReDim LogoFileName(1)
            ReDim CompanyName(1)
            ReDim ReportTitle(1)

            NumberReportSections = 0
            ' Slot 0 is given defaults so a property that arrives before any matching object
            ' element writes into an initialized placeholder.
            ReDim ReportSection(0) : ReportSection(0).Initialize()
            NumberReportPictures = 0
            ReDim ReportPicture(0) : ReportPicture(0).Initialize()
            NumberReportTables = 0
            ReDim ReportTable(0) : ReportTable(0).Initialize()
            NumberReportTexts = 0
            ReDim ReportText(0) : ReportText(0).Initialize()
            NumberReportPageBreaks = 0
            ReDim ReportPageBreak(0)
            NumberReportBlankLines = 0
            ReDim ReportBlankLine(0)
            NumberReportOtherItems = 0
            ReDim ReportOtherItem(0) : ReportOtherItem(0).Initialize()

            NumberReportItems = 0
            ReDim ReportItem(0) : ReportItem(0).Initialize()

        End Sub

        ''' <summary>
        ''' Shrinks every array to slot 0 and zeroes every counter, but unlike Initialize it leaves
        ''' the slot-0 structures without defaults and makes the header arrays one element long, so
        ''' Initialize is still needed before another ReadFile.
        ''' </summary>
        Public Sub ClearMemory()
            ReDim Version(0)
            ReDim FormatFileName(0)
            ReDim LogoFileName(0)
            ReDim CompanyName(0)
            ReDim ReportTitle(0)

            NumberReportSections = 0
            NumberReportPictures = 0
            NumberReportTables = 0
            NumberReportTexts = 0
            NumberReportPageBreaks = 0
            NumberReportBlankLines = 0
            NumberReportOtherItems = 0
            NumberReportItems = 0

            ' With the counters already zeroed, each ReDim produces a one-element array,
            ' discarding all parsed objects.
            ReDim ReportSection(NumberReportSections)
            ReDim ReportPicture(NumberReportPictures)
            ReDim ReportTable(NumberReportTables)
            ReDim ReportText(NumberReportTexts)
            ReDim ReportPageBreak(NumberReportPageBreaks)
            ReDim ReportBlankLine(NumberReportBlankLines)
            ReDim ReportOtherItem(NumberReportOtherItems)
            ReDim ReportItem(NumberReportItems)

        End Sub
    End Structure

End Class
