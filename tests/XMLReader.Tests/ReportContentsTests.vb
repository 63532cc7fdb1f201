Imports Xunit

''' <summary>
''' Each test saves a report file into a new folder and reads it into a SNet_ReportItemData, through
''' a new reader each time.
''' </summary>
Public Class ReportContentsTests

    ''' <summary>
    ''' Saves the XML as r.xml with the given SaveOptions and returns ReadFile's Boolean. Report is
    ''' filled by reference, so a test can read the filled report after the call.
    ''' </summary>
    Private Shared Function Read(ByVal Xml As XElement, ByRef Report As cReadQuickReportContents.SNet_ReportItemData, Optional ByVal Options As SaveOptions = SaveOptions.None) As Boolean
        Dim Reader As New cReadQuickReportContents
        Reader.FileName = Save(NewFolder(), "r.xml", Xml, Options)
        Reader.ProgramName = "Report test"
        Return Reader.ReadFile(Report)
    End Function

    ''' <summary>
    ''' Writes each item as its kind followed by n. For example, "section2" means the item's data is
    ''' ReportSection(2). Items are taken from 1 to NumberReportItems.
    ''' </summary>
    Private Shared Function Kinds(ByVal Report As cReadQuickReportContents.SNet_ReportItemData) As String
        Dim Text As String = ""
        For i As Integer = 1 To Report.NumberReportItems
            Text &= Report.ReportItem(i).ItemType(1) & Report.ReportItem(i).n & " "
        Next
        Return Text.Trim
    End Function

    ' Without formatting, each element follows the one before it with no whitespace between.
    <Theory>
    <InlineData(SaveOptions.None)>
    <InlineData(SaveOptions.DisableFormatting)>
    Public Sub ReadsControlValuesThenItemsInFileOrder(ByVal Options As SaveOptions)
        ' Each control value lands at index 1 of its string array. Items keep file order, while n
        ' counts separately within each kind.
        Dim Report As New cReadQuickReportContents.SNet_ReportItemData
        Using Shown As New Boxes
            Assert.True(Read(
                <report xmlns="http://www.lanmevik.com">
                    <control>
                        <version>2.1</version>
                        <format_file>main.fmt</format_file>
                        <logo_file>logo.png</logo_file>
                        <company_name>Acme</company_name>
                        <report_title>Summary</report_title>
                    </control>
                    <item><section><header>Intro</header><level>2</level></section></item>
                    <item><table><key>K</key><name>Joints</name><format_file>t.fmt</format_file></table></item>
                    <item><section><header>Results</header></section></item>
                    <item><picture><source_name>p.png</source_name><time>1.5</time><step>3</step></picture></item>
                    <item><text><title>Note</title><data>a</data></text></item>
                    <item><page_break><number>1</number></page_break></item>
                    <item><blank_line><number>2</number></blank_line></item>
                    <item><more><type>4</type></more></item>
                </report>, Report, Options))
            Assert.Empty(Shown.Captions)
        End Using
        Assert.Equal({"2.1", "main.fmt", "logo.png", "Acme", "Summary"},
                     {Report.Version(1), Report.FormatFileName(1), Report.LogoFileName(1), Report.CompanyName(1), Report.ReportTitle(1)})
        ' The two sections become section1 and section2, while the table between them is table1.
        Assert.Equal("section1 table1 section2 picture1 text1 page_break1 blank_line1 more1", Kinds(Report))
        Assert.Equal({"Intro", "Results"}, {Report.ReportSection(1).Caption(1), Report.ReportSection(2).Caption(1)})
        Assert.Equal(2, Report.ReportSection(1).Level)
        Assert.Equal({"K", "Joints", "t.fmt"}, {Report.ReportTable(1).Key(1), Report.ReportTable(1).Name(1), Report.ReportTable(1).FormatFileName(1)})
        Assert.Equal("p.png", Report.ReportPicture(1).SourceName(1))
        ' The time and step elements are converted to numbers, and step is stored in MyStep.
        Assert.Equal(1.5, Report.ReportPicture(1).Time)
        Assert.Equal(3, Report.ReportPicture(1).MyStep)
        Assert.Equal({"Note", "a"}, {Report.ReportText(1).Title(1), Report.ReportText(1).Data(1)})
        Assert.Equal({1, 2, 4}, {Report.ReportPageBreak(1), Report.ReportBlankLine(1), Report.ReportOtherItem(1).Type})
    End Sub

    <Fact>
    Public Sub ClearMemoryLeavesAnEmptyReport()
        Dim Report As New cReadQuickReportContents.SNet_ReportItemData
        Assert.True(Read(
            <report>
                <control><report_title>Summary</report_title><version>1</version></control>
                <item><section><header>Intro</header></section></item>
                <item><text><data>a</data></text></item>
            </report>, Report))
        ' After ClearMemory, each string array holds a single Nothing element, and every count and
        ' item array upper bound is 0.
        Report.ClearMemory()
        For Each Values() As String In {Report.Version, Report.FormatFileName, Report.LogoFileName, Report.CompanyName, Report.ReportTitle}
            Assert.Equal({CType(Nothing, String)}, Values)
        Next
        Assert.Equal({0, 0, 0, 0, 0, 0, 0, 0}, {Report.NumberReportItems, Report.NumberReportSections, Report.NumberReportPictures, Report.NumberReportTables,
                                                Report.NumberReportTexts, Report.NumberReportPageBreaks, Report.NumberReportBlankLines, Report.NumberReportOtherItems})
        Assert.Equal({0, 0, 0, 0, 0, 0, 0, 0}, {Report.ReportItem.GetUpperBound(0), Report.ReportSection.GetUpperBound(0), Report.ReportPicture.GetUpperBound(0), Report.ReportTable.GetUpperBound(0),
                                                Report.ReportText.GetUpperBound(0), Report.ReportPageBreak.GetUpperBound(0), Report.ReportBlankLine.GetUpperBound(0), Report.ReportOtherItem.GetUpperBound(0)})
        ' Index 0 of each item array still exists after clearing, and its fields are empty.
        Assert.Null(Report.ReportSection(0).Caption)
    End Sub

    <Fact>
    Public Sub MissingBrokenOrUnconvertibleFileGivesFalse()
        Dim Report As New cReadQuickReportContents.SNet_ReportItemData
        Dim Reader As New cReadQuickReportContents
        Reader.ProgramName = "Report test"
        Reader.FileName = IO.Path.Combine(NewFolder(), "none.xml")
        Dim Broken As String = IO.Path.Combine(NewFolder(), "broken.xml")
        IO.File.WriteAllText(Broken, "<report><item></report>")
        ' A missing file gives False without any box. A file that is not well formed, or a value
        ' that cannot be converted such as level "two", gives False and opens a box captioned with
        ' ProgramName.
        Using Shown As New Boxes
            Assert.False(Reader.ReadFile(Report))
            Assert.Empty(Shown.Captions)
            Reader.FileName = Broken
            Assert.False(Reader.ReadFile(Report))
            Assert.False(Read(<report><item><section><level>two</level></section></item></report>, Report))
            Assert.Equal({"Report test", "Report test"}, Shown.Captions)
        End Using
    End Sub

    <Fact>
    Public Sub SharedElementsGoToTheKindTheySitIn()
        Dim Report As New cReadQuickReportContents.SNet_ReportItemData
        Assert.True(Read(
            <report>
                <item><section><is_numbered>false</is_numbered><alignment>Right</alignment><page_break_after>true</page_break_after></section></item>
                <item><picture><is_numbered>false</is_numbered><alignment>Center</alignment><blank_line_before>2</blank_line_before><group>Loads</group></picture></item>
                <item><table><is_numbered>false</is_numbered><page_break_before>true</page_break_before></table></item>
                <item><text><blank_line_after>3</blank_line_after></text></item>
                <item><page_break><number>5</number></page_break></item>
                <item><blank_line><number>6</number></blank_line></item>
                <item><more><group>Other</group><page_break_before>true</page_break_before></more></item>
            </report>, Report))
        With Report.ReportSection(1)
            Assert.Equal({False, True, False}, {.IsNumbered, .PageBreakAfter, .PageBreakBefore})
            ' alignment sets a section's CaptionAlignment, where Right gives 1.
            Assert.Equal(1, .CaptionAlignment)
        End With
        With Report.ReportPicture(1)
            Assert.Equal({False, False}, {.IsNumbered, .PageBreakAfter})
            ' In a picture, alignment sets PictureAlignment instead, where Center gives 2, and
            ' CaptionAlignment stays 0.
            Assert.Equal({2, 2, 0}, {.PictureAlignment, .NumberBlankLinesBefore, .CaptionAlignment})
            Assert.Equal("Loads", .Group(1))
        End With
        Assert.Equal({False, True}, {Report.ReportTable(1).IsNumbered, Report.ReportTable(1).PageBreakBefore})
        ' blank_line_after sets only the count after the text. The count before stays 0.
        Assert.Equal({3, 0}, {Report.ReportText(1).NumberBlankLinesAfter, Report.ReportText(1).NumberBlankLinesBefore})
        Assert.Equal({5, 6}, {Report.ReportPageBreak(1), Report.ReportBlankLine(1)})
        Assert.Equal("Other", Report.ReportOtherItem(1).Group(1))
        Assert.True(Report.ReportOtherItem(1).PageBreakBefore)
    End Sub

    <Fact>
    Public Sub AlignmentAndCaptionCodesIgnoreCase()
        Dim Report As New cReadQuickReportContents.SNet_ReportItemData
        Assert.True(Read(
            <report>
                <item><section><alignment>LEFT</alignment></section></item>
                <item><section><alignment>center</alignment></section></item>
                <item><picture><caption_location>ABOVE</caption_location><caption_alignment>right</caption_alignment></picture></item>
                <item><picture><caption_location>below</caption_location><caption_alignment>CENTER</caption_alignment></picture></item>
            </report>, Report))
        ' The codes match in any case. Left gives 0, Right 1 and Center 2, and for
        ' caption_location Above gives 0 and Below gives 1.
        Assert.Equal({0, 2}, {Report.ReportSection(1).CaptionAlignment, Report.ReportSection(2).CaptionAlignment})
        Assert.Equal({0, 1, 1, 2}, {Report.ReportPicture(1).CaptionLocation, Report.ReportPicture(1).CaptionAlignment,
                                    Report.ReportPicture(2).CaptionLocation, Report.ReportPicture(2).CaptionAlignment})
    End Sub

    <Fact>
    Public Sub DataIsJoinedAndReturnAddsLineBreaks()
        Dim Report As New cReadQuickReportContents.SNet_ReportItemData
        ' Each data element is appended to the text. return N appends N line breaks, so 2 adds two
        ' and 0 adds none. The result is "one", two breaks, then "two".
        Assert.True(Read(<report><item><text><data>one</data><return>2</return><data>two</data><return>0</return></text></item></report>, Report))
        Assert.Equal("one" & vbCrLf & vbCrLf & "two", Report.ReportText(1).Data(1))
    End Sub

    <Fact>
    Public Sub DefaultsStandWhereTheFileIsSilent()
        Dim Report As New cReadQuickReportContents.SNet_ReportItemData
        ' When the file is silent, Level is 1, CaptionLocation is 1, IsNumbered and Conditional
        ' are True, and Group is "All".
        Assert.True(Read(<report><item><section><header>S</header></section></item><item><picture><caption>P</caption></picture></item></report>, Report))
        Assert.Equal({1, 1}, {Report.ReportSection(1).Level, Report.ReportPicture(1).CaptionLocation})
        Assert.Equal({True, True}, {Report.ReportSection(1).IsNumbered, Report.ReportSection(1).Conditional})
        Assert.Equal("All", Report.ReportPicture(1).Group(1))
    End Sub

    <Fact>
    Public Sub SchemaErrorInAnItemGivesFalseAndItsBoxes()
        Dim Report As New cReadQuickReportContents.SNet_ReportItemData
        Using Shown As New Boxes
            ' The undeclared colour element gives False and two boxes captioned with ProgramName.
            ' The read still records both items, so the error does not stop the items after it.
            Assert.False(Read(
                <report xmlns="http://www.lanmevik.com">
                    <item><section><header>Intro</header><colour>red</colour></section></item>
                    <item><text><title>Note</title></text></item>
                </report>, Report))
            Assert.Equal({"Report test", "Report test"}, Shown.Captions)
        End Using
        Assert.Equal("section1 text1", Kinds(Report))
    End Sub

End Class
