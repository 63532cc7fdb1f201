Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' Tests cReadTableNames by writing XML into a fresh temporary folder, reading it back through
''' Read, and flattening the result with Describe so it can be compared in one assertion. Each read
''' runs inside Boxes, and its recorded captions are checked against the ProgramName that Read sets.
''' The schema test also builds Boxes with DialogResult.OK or Cancel. Tables and their fields are
''' treated as arrays counted from index 1, so index 0 is never examined.
''' </summary>
Public Class TableNamesTests

    ''' <summary>
    ''' ReadFile fills Tables and Count by reference and returns its own success flag; "Tables test"
    ''' is the caption the tests expect on every box.
    ''' </summary>
    Private Shared Function Read(ByVal FileName As String, ByRef Tables() As cReadTableNames.S_DBTableList, ByRef Count As Integer) As Boolean
        Dim Reader As New cReadTableNames
        Reader.FileName = FileName
        Reader.ProgramName = "Tables test"
        Return Reader.ReadFile(Tables, Count)
    End Function

    ''' <summary>
    ''' Visits entries 1 to Count and fields 1 to nfields, using only index 1 of tkey and tname; an
    ''' entry with no fields, such as the seeded one, comes out as "OLD=Old[]".
    ''' </summary>
    Private Shared Function Describe(ByVal Tables() As cReadTableNames.S_DBTableList, ByVal Count As Integer) As String
        Dim Text As String = ""
        For i As Integer = 1 To Count
            Text &= Tables(i).tkey(1) & "=" & Tables(i).tname(1) & "["
            For j As Integer = 1 To Tables(i).nfields
                Text &= Tables(i).fkey(j) & "=" & Tables(i).fname(j) & ";"
            Next
            Text &= "]"
        Next
        Return Text
    End Function

    ''' <summary>
    ''' Uses the namespace that the tables sample is validated against; its two tables hold two
    ''' fields and one field, so any field attached to the wrong table shows up in the string.
    ''' </summary>
    Private Shared ReadOnly TwoTables As XElement =
        <tables xmlns="http://www.vendor.example">
            <table>
                <tkey>T1</tkey>
                <tname>Joints</tname>
                <field><fkey>J</fkey><fname>Joint</fname></field>
                <field><fkey>X</fkey><fname>Global X</fname></field>
            </table>
            <table>
                <tkey>T2</tkey>
                <tname>Frames</tname>
                <field><fkey>F</fkey><fname>Frame</fname></field>
            </table>
        </tables>

    ' Without formatting, each element follows the one before it with no whitespace between.
    <Theory>
    <InlineData(SaveOptions.None)>
    <InlineData(SaveOptions.DisableFormatting)>
    Public Sub ReadsEachTableWithItsOwnFields(ByVal Options As SaveOptions)
        Dim Tables() As cReadTableNames.S_DBTableList = Nothing
        Dim Count As Integer = 0
        Using Shown As New Boxes
            ' Both saving options must read successfully and show no box.
            Assert.True(Read(Save(NewFolder(), "t.xml", TwoTables, Options), Tables, Count))
            Assert.Empty(Shown.Captions)
        End Using
        Assert.Equal("T1=Joints[J=Joint;X=Global X;]T2=Frames[F=Frame;]", Describe(Tables, Count))
    End Sub

    <Fact>
    Public Sub AppendsAfterTheTablesPassedIn()
        Dim Tables(1) As cReadTableNames.S_DBTableList
        ' Index 0 is left as Nothing because Describe starts at 1, and nfields stays 0.
        Tables(1).tkey = {Nothing, "OLD"} : Tables(1).tname = {Nothing, "Old"}
        Dim Count As Integer = 1
        ' Starting with Count at 1 puts the new tables at positions 2 and 3, and the seeded entry
        ' stays first.
        Assert.True(Read(Save(NewFolder(), "t.xml", TwoTables), Tables, Count))
        Assert.Equal("OLD=Old[]T1=Joints[J=Joint;X=Global X;]T2=Frames[F=Frame;]", Describe(Tables, Count))
    End Sub

    <Fact>
    Public Sub MissingOrBrokenFileGivesFalse()
        Dim Folder As String = NewFolder()
        Dim Broken As String = IO.Path.Combine(Folder, "broken.xml")
        IO.File.WriteAllText(Broken, "<tables><table></tables>")
        Dim Tables() As cReadTableNames.S_DBTableList = Nothing
        Using Shown As New Boxes
            ' The literal 0 passed ByRef goes in as a temporary, so nothing is read back. A
            ' missing file fails without a box, while malformed XML fails with exactly one box.
            Assert.False(Read(IO.Path.Combine(Folder, "none.xml"), Tables, 0))
            Assert.Empty(Shown.Captions)
            Assert.False(Read(Broken, Tables, 0))
            Assert.Equal({"Tables test"}, Shown.Captions)
        End Using
    End Sub

    <Fact>
    Public Sub SchemaErrorsGiveFalseAndOneBoxEachUntilCancel()
        Dim File As String = Save(NewFolder(), "t.xml",
            <tables xmlns="http://www.vendor.example">
                <table>
                    <tkey>T1</tkey>
                    <tname>Joints</tname>
                    <colour>red</colour>
                </table>
                <table>
                    <tkey>T2</tkey>
                    <tname>Frames</tname>
                    <colour>blue</colour>
                </table>
            </tables>)
        Dim Tables() As cReadTableNames.S_DBTableList = Nothing
        Dim Count As Integer = 0
        Using Shown As New Boxes(DialogResult.OK)
            ' Each table has an unexpected colour element; answering OK gives three boxes.
            Assert.False(Read(File, Tables, Count))
            Assert.Equal(3, Shown.Captions.Count)
        End Using
        ' Both tables are still kept, with no fields, even though ReadFile returned False.
        Assert.Equal("T1=Joints[]T2=Frames[]", Describe(Tables, Count))
        Using Shown As New Boxes(DialogResult.Cancel)
            Assert.False(Read(File, Tables, 0))
            ' Answering Cancel on the same file gives only two boxes.
            Assert.Equal({"Tables test", "Tables test"}, Shown.Captions)
        End Using
    End Sub

End Class
