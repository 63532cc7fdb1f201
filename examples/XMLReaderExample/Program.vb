''' <summary>
''' Does the host program's part: creates one reader, hands it a file or two folders and a
''' program name, calls ReadFile and prints what came back.
''' </summary>
Module Program

    ''' <summary>
    ''' Returns the process exit code. A listing returns 0, and an unknown verb or too few arguments
    ''' returns Usage's 2. The verb goes through ToLower first, so "Report" and "REPORT" both reach
    ''' ShowReport. For example, "report r.xml" calls ShowReport("r.xml") and returns 0.
    ''' </summary>
    Function Main(ByVal args() As String) As Integer
        If args.Length < 2 Then Return Usage()
        Select Case args(0).ToLower
            Case "tables"
                ShowTables(args(1))
            Case "report"
                ShowReport(args(1))
            Case "materials"
                ' The materials verb needs two folders. Three arguments in all get past the first
                ' check of two, but two arguments stop here.
                If args.Length < 3 Then Return Usage()
                ShowMaterials(args(1), args(2))
            Case Else
                Return Usage()
        End Select
        Return 0
    End Function

    ''' <summary>
    ''' Returns 2 so that every failing branch in Main can hand the usage text and the exit code
    ''' back in one statement.
    ''' </summary>
    Function Usage() As Integer
        Console.WriteLine("usage: XMLReaderExample tables FILE | report FILE | materials APPLICATION_FOLDER USER_FOLDER")
        Return 2
    End Function

    Sub ShowTables(ByVal FileName As String)
        Dim Reader As New cReadTableNames
        ' Tables starts as Nothing and NumberTables as 0. Both go to ReadFile and are read again
        ' after it, so the loop below lists only what the call leaves in them.
        Dim Tables() As cReadTableNames.S_DBTableList = Nothing
        Dim NumberTables As Integer = 0
        Reader.FileName = FileName
        Reader.ProgramName = "XMLReader example"
        ' The Boolean result is printed and nothing else is done with it. The loop runs on
        ' whatever count came back, so a count of 0 prints no tables.
        Console.WriteLine("ReadFile: " & Reader.ReadFile(Tables, NumberTables))
        ' Tables are read from index 1 up to NumberTables, so index 0 is never printed. Each
        ' table's key and name sit at index 1 of their arrays, and its fields run from 1 to
        ' nfields.
        For i As Integer = 1 To NumberTables
            Console.WriteLine("table " & Tables(i).tkey(1) & " = " & Tables(i).tname(1))
            For j As Integer = 1 To Tables(i).nfields
                Console.WriteLine("  field " & Tables(i).fkey(j) & " = " & Tables(i).fname(j))
            Next
        Next
    End Sub

    Sub ShowReport(ByVal FileName As String)
        Dim Reader As New cReadQuickReportContents
        Dim Report As New cReadQuickReportContents.SNet_ReportItemData
        Reader.FileName = FileName
        Reader.ProgramName = "XMLReader example"
        Console.WriteLine("ReadFile: " & Reader.ReadFile(Report))
        Console.WriteLine("version " & Report.Version(1) & ", format " & Report.FormatFileName(1) & ", logo " & Report.LogoFileName(1))
        Console.WriteLine("company " & Report.CompanyName(1) & ", title " & Report.ReportTitle(1))
        ' Each item keeps its kind in ItemType(1) and a number n into the array for that kind. The
        ' loop therefore walks items in file order and fetches the data from the kind's own array.
        ' For example, items section, table, section give n = 1, 1, 2, and the second section is
        ' ReportSection(2).
        For i As Integer = 1 To Report.NumberReportItems
            Dim n As Integer = Report.ReportItem(i).n
            Dim Kind As String = Report.ReportItem(i).ItemType(1)
            Dim Values As String = ""
            ' LCase makes the kind match regardless of case. A kind not listed here leaves Values
            ' empty, and the item is still printed with its kind and n.
            Select Case LCase(Kind)
                Case "section"
                    With Report.ReportSection(n)
                        Values = .Caption(1) & ", level " & .Level & ", alignment " & .CaptionAlignment & ", numbered " & .IsNumbered
                    End With
                Case "picture"
                    With Report.ReportPicture(n)
                        Values = .SourceName(1) & ", caption " & .Caption(1) & ", caption location " & .CaptionLocation & ", max width " & .MaxWidth & ", group " & .Group(1)
                    End With
                Case "table"
                    With Report.ReportTable(n)
                        Values = .Key(1) & " = " & .Name(1) & ", format " & .FormatFileName(1)
                    End With
                Case "text"
                    With Report.ReportText(n)
                        ' Line breaks inside text data are shown as the literal characters \r\n,
                        ' so each item stays on a single console line.
                        Values = .Title(1) & ": " & Replace(.Data(1), vbCrLf, "\r\n")
                    End With
                Case "page_break"
                    Values = "number " & Report.ReportPageBreak(n)
                Case "blank_line"
                    Values = "number " & Report.ReportBlankLine(n)
                Case "more"
                    Values = "type " & Report.ReportOtherItem(n).Type & ", group " & Report.ReportOtherItem(n).Group(1)
            End Select
            Console.WriteLine("item " & i & ": " & Kind & " " & n & ": " & Values)
        Next
        ' After ClearMemory the counts are 0 and each string array holds one Nothing element. Join
        ' therefore prints an empty title between the quotes.
        Report.ClearMemory()
        Console.WriteLine("after ClearMemory: " & Report.NumberReportItems & " items, title """ & Join(Report.ReportTitle, "") & """")
    End Sub

    Sub ShowMaterials(ByVal ApplicationFolder As String, ByVal UserFolder As String)
        Dim Reader As New cReadMaterialLibrary
        ' Quick materials are indexed from 0 to NumberQuickMaterials - 1, unlike the report and
        ' table arrays, which are read from 1.
        Dim Materials As New cReadMaterialLibrary.S_QuickMaterialArray
        ' Both folders are read, the application folder first and then the user folder. A missing
        ' user folder still lets ReadFile succeed.
        Reader.ApplicationFilePath = ApplicationFolder
        Reader.UserFilePath = UserFolder
        Reader.ProgramName = "XMLReader example"
        Console.WriteLine("ReadFile: " & Reader.ReadFile(Materials))
        For i As Integer = 0 To Materials.NumberQuickMaterials - 1
            With Materials.QuickMaterial(i)
                ' Type and Units are stored as Integer. Casting them back to the enums makes
                ' ToString print the member name instead of a number.
                Dim MatType As cReadMaterialLibrary.eMatType = CType(.Type, cReadMaterialLibrary.eMatType)
                Console.WriteLine(.Region(0) & " | " & .Standard(0) & " | " & .Grade(0) & " | " & .Name(0) & " | " & MatType.ToString & " | " & CType(.Units, cReadMaterialLibrary.eUnits).ToString)
                Console.WriteLine("  default region " & .IsDefaultRegion & ", standard " & .IsDefaultStandard & ", material " & .IsDefaultMaterial)
                Dim Props As String = "  E " & .GeneralProps.e & ", w " & .GeneralProps.w
                ' Only the property group that matches the material's type is printed, because the
                ' other groups stay at zero. Any type not listed here shows only E and w.
                Select Case MatType
                    Case cReadMaterialLibrary.eMatType.MATERIAL_STEEL
                        Props &= ", Fy " & .SteelProps.Fy & ", Fu " & .SteelProps.Fu
                    Case cReadMaterialLibrary.eMatType.MATERIAL_CONCRETE
                        Props &= ", Fc " & .ConcreteProps.Fc & ", lightweight " & .ConcreteProps.IsLightweight
                    Case cReadMaterialLibrary.eMatType.MATERIAL_ALUMINUM
                        Props &= ", Fcy " & .AluminumProps.Fcy & ", Fty " & .AluminumProps.Fty & ", alloy " & .AluminumProps.Alloy(0)
                    Case cReadMaterialLibrary.eMatType.MATERIAL_COLDFORMED
                        Props &= ", Fcy " & .ColdFormedProps.Fcy & ", Fty " & .ColdFormedProps.Fty
                    Case cReadMaterialLibrary.eMatType.MATERIAL_REBAR
                        Props &= ", Fy " & .RebarProps.Fy & ", Fu " & .RebarProps.Fu
                    Case cReadMaterialLibrary.eMatType.MATERIAL_TENDON
                        Props &= ", Fy " & .TendonProps.Fy & ", Fu " & .TendonProps.Fu
                End Select
                Console.WriteLine(Props)
            End With
        Next
    End Sub

End Module
