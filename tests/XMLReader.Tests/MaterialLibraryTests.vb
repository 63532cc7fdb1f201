Imports Xunit
Imports M = XMLReader.cReadMaterialLibrary

''' <summary>
''' Each test writes library files into fresh folders and reads them back. Every read uses a new
''' reader, so no reader state carries from one read to the next.
''' </summary>
Public Class MaterialLibraryTests

    ''' <summary>
    ''' Returns ReadFile's Boolean and leaves the results in the caller's Materials, so one array
    ''' can be reused across reads to see how a second read treats it.
    ''' </summary>
    Private Shared Function Read(ByVal ApplicationFolder As String, ByVal UserFolder As String, ByRef Materials As M.S_QuickMaterialArray) As Boolean
        Dim Reader As New M
        Reader.ApplicationFilePath = ApplicationFolder
        Reader.UserFilePath = UserFolder
        Reader.ProgramName = "Materials test"
        Return Reader.ReadFile(Materials)
    End Function

    ''' <summary>Reads one file in the application folder and no user folder.</summary>
    Private Shared Function ReadOne(ByVal Xml As XElement) As M.S_QuickMaterialArray
        ' Nothing is checked on the result of the read, so tests built on ReadOne judge only by
        ' what lands in Materials.
        Dim Materials As New M.S_QuickMaterialArray
        Dim Folder As String = NewFolder()
        ' The upper-case extension also exercises the rule that .xml files are picked up in any
        ' case.
        Save(Folder, "lib.XML", Xml)
        ' The user folder is passed as an empty string, so only the application folder is read.
        Read(Folder, "", Materials)
        Return Materials
    End Function

    Private Shared Function Grades(ByVal Materials As M.S_QuickMaterialArray) As String
        ' Joins Grade(0) of every entry in the QuickMaterial array, in array order. One string
        ' then checks which materials were kept and in what order. It walks the whole array rather
        ' than NumberQuickMaterials entries, so spare slots would show up as extra grades.
        Return String.Join(" ", Materials.QuickMaterial.Select(Function(q) q.Grade(0)))
    End Function

    ' Without formatting, each element follows the one before it with no whitespace between.
    <Theory>
    <InlineData(SaveOptions.None)>
    <InlineData(SaveOptions.DisableFormatting)>
    Public Sub MergesApplicationThenUserLibraries(ByVal Options As SaveOptions)
        ' Running each case with and without formatting shows that whitespace between elements
        ' does not change the result.
        Dim Application As String = NewFolder(), User As String = NewFolder()
        ' The control element sets mm and N for the whole file, and the concrete collection
        ' overrides them with m and kN.
        Save(Application, "app.xml",
            <propertyFile>
                <control lengthUnits="mm" forceUnits="N"/>
                <region name="Europe" isDefault="true">
                    <collection type="steel">
                        <standard name="EN" isDefaultSteel="true">
                            <material type="Steel" grade="S235" name="S235"><minimumYieldStress>235</minimumYieldStress></material>
                            <material type="Steel" grade="S355" name="S355" isDefault="true"><minimumYieldStress>355</minimumYieldStress></material>
                        </standard>
                    </collection>
                    <collection type="concrete" lengthUnits="m" forceUnits="kN">
                        <standard name="EC2">
                            <material type="Concrete" grade="C30" name="C30"><compressiveStrength>30000</compressiveStrength><modulusOfElasticity>3.3E7</modulusOfElasticity></material>
                        </standard>
                    </collection>
                </region>
            </propertyFile>, Options)
        ' This repeats the application entry S235 under other letter case and with its own units.
        ' The assertions below show how names that differ only in case are merged.
        Save(User, "user.xml",
            <propertyFile>
                <control lengthUnits="in" forceUnits="kip"/>
                <region name="EUROPE">
                    <collection type="steel">
                        <standard name="en">
                            <material type="steel" grade="s235" name="Own S235"><minimumYieldStress>34</minimumYieldStress></material>
                        </standard>
                    </collection>
                </region>
            </propertyFile>, Options)
        Dim Materials As New M.S_QuickMaterialArray
        ' Boxes answers any message box that opens. An empty caption list then shows that a clean
        ' read opens none.
        Using Shown As New Boxes
            Assert.True(Read(Application, User, Materials))
            Assert.Empty(Shown.Captions)
        End Using
        ' Only three entries remain. The user's s235 replaces the application's S235, because
        ' region, standard and grade match ignoring case, and it lands after all application
        ' entries. That gives S355, C30 and then s235.
        Assert.Equal(3, Materials.NumberQuickMaterials)
        Assert.Equal("S355 C30 s235", Grades(Materials))
        With Materials.QuickMaterial(0)
            Assert.Equal({"Europe", "EN", "S355"}, {.Region(0), .Standard(0), .Name(0)})
            ' mm with N gives N_mm_C.
            Assert.Equal({CInt(M.eMatType.MATERIAL_STEEL), CInt(M.eUnits.N_mm_C)}, {.Type, .Units})
            ' S355 sits in the region flagged isDefault, in the standard flagged isDefaultSteel,
            ' and carries its own isDefault, so all three flags are set.
            Assert.Equal({True, True, True}, {.IsDefaultRegion, .IsDefaultStandard, .IsDefaultMaterial})
            Assert.Equal(355.0, .SteelProps.Fy)
        End With
        With Materials.QuickMaterial(1)
            Assert.Equal(CInt(M.eUnits.kN_m_C), .Units)
            ' Fc and E come back exactly as written in the file, and the kN and m units are only
            ' recorded in Units.
            Assert.Equal({30000.0, 33000000.0}, {.ConcreteProps.Fc, .GeneralProps.e})
            ' EC2 has no concrete default flag, so only the region flag is set.
            Assert.Equal({True, False, False}, {.IsDefaultRegion, .IsDefaultStandard, .IsDefaultMaterial})
        End With
        With Materials.QuickMaterial(2)
            Assert.Equal({"EUROPE", "en", "Own S235"}, {.Region(0), .Standard(0), .Name(0)})
            ' The user file's own control units, in and kip, apply to its entries and not the
            ' application file's.
            Assert.Equal(CInt(M.eUnits.kip_in_F), .Units)
            Assert.Equal(34.0, .SteelProps.Fy)
            ' The user file flags nothing, yet its region and standard are still marked default.
            ' The flags go by the names EUROPE and en matching the application's defaults ignoring
            ' case. The material flag comes only from the entry's own isDefault.
            Assert.Equal({True, True, False}, {.IsDefaultRegion, .IsDefaultStandard, .IsDefaultMaterial})
        End With
    End Sub

    <Fact>
    Public Sub ReadsXmlFilesOfAnyCaseAndNoOthers()
        Dim Application As String = NewFolder(), User As String = NewFolder()
        ' Builds a minimal one-material file. The collection has no type attribute, and it is
        ' still read.
        Dim Library = Function(Grade As String) <propertyFile><control lengthUnits="m" forceUnits="kN"/><region name="R"><collection><standard name="S">
                                                   <material type="steel" grade=<%= Grade %>><weightDensity>1</weightDensity></material></standard></collection></region></propertyFile>
        ' a.xml in the application folder and b.XML in the user folder are read. c.xml.bak is
        ' skipped, which shows that files are chosen by their final extension, in any case.
        Save(Application, "a.xml", Library("A"))
        Save(User, "b.XML", Library("B"))
        Save(User, "c.xml.bak", Library("C"))
        Dim Materials As New M.S_QuickMaterialArray
        Assert.True(Read(Application, User, Materials))
        Assert.Equal("A B", Grades(Materials))
    End Sub

    <Fact>
    Public Sub UnitsAreInheritedAndOverriddenAtEachLevel()
        ' Traced in file order. The control sets in and kip. R1 sets mm and N, giving N_mm_C. R2
        ' sets ft and keeps kip, giving kip_ft_F. Its second collection sets lb, giving lb_ft_F.
        ' Standard T sets in, giving lb_in_F. A material setting kip gives kip_in_F, and the
        ' material after it falls back to lb_in_F. R3 sets nothing, so the control's kip_in_F
        ' applies.
        Dim Materials As M.S_QuickMaterialArray = ReadOne(
            <propertyFile>
                <control lengthUnits="in" forceUnits="kip"/>
                <region name="R1" lengthUnits="mm" forceUnits="N">
                    <collection><standard name="S"><material type="steel" grade="region1"><weightDensity>1</weightDensity></material></standard></collection>
                </region>
                <region name="R2" lengthUnits="ft">
                    <collection><standard name="S"><material type="steel" grade="region2"><weightDensity>1</weightDensity></material></standard></collection>
                    <collection forceUnits="lb">
                        <standard name="S"><material type="steel" grade="collection"><weightDensity>1</weightDensity></material></standard>
                        <standard name="T" lengthUnits="in">
                            <material type="steel" grade="standard"><weightDensity>1</weightDensity></material>
                            <material type="steel" grade="material" forceUnits="kip"><weightDensity>1</weightDensity></material>
                            <material type="steel" grade="next"><weightDensity>1</weightDensity></material>
                        </standard>
                    </collection>
                </region>
                <region name="R3">
                    <collection><standard name="S"><material type="steel" grade="control"><weightDensity>1</weightDensity></material></standard></collection>
                </region>
            </propertyFile>)
        ' The fifth and sixth values show that a material's override does not leak to its next
        ' sibling.
        Assert.Equal({M.eUnits.N_mm_C, M.eUnits.kip_ft_F, M.eUnits.lb_ft_F, M.eUnits.lb_in_F, M.eUnits.kip_in_F, M.eUnits.lb_in_F, M.eUnits.kip_in_F},
                     Materials.QuickMaterial.Select(Function(q) CType(q.Units, M.eUnits)).ToArray())
    End Sub

    <Fact>
    Public Sub UnknownUnitsOrTypeDropTheMaterial()
        ' The unknown length unit yd drops the first material and the unknown type glass drops the
        ' second. TENDON still matches its type ignoring case, so only "kept" survives.
        Dim Materials As M.S_QuickMaterialArray = ReadOne(
            <propertyFile>
                <control lengthUnits="m" forceUnits="kN"/>
                <region name="R"><collection><standard name="S">
                    <material type="steel" grade="yards" lengthUnits="yd"><weightDensity>1</weightDensity></material>
                    <material type="glass" grade="glass"><weightDensity>1</weightDensity></material>
                    <material type="TENDON" grade="kept"><weightDensity>1</weightDensity></material>
                </standard></collection></region>
            </propertyFile>)
        Assert.Equal("kept", Grades(Materials))
        Assert.Equal(CInt(M.eMatType.MATERIAL_TENDON), Materials.QuickMaterial(0).Type)
    End Sub

    <Fact>
    Public Sub AnElementFeedsTheFieldOfTheMaterialsType()
        Dim Materials As M.S_QuickMaterialArray = ReadOne(
            <propertyFile>
                <control lengthUnits="m" forceUnits="kN"/>
                <region name="R"><collection><standard name="S">
                    <material type="steel" grade="1"><minimumYieldStress>1</minimumYieldStress></material>
                    <material type="coldformed" grade="2"><minimumYieldStress>2</minimumYieldStress></material>
                    <material type="rebar" grade="3"><minimumYieldStress>3</minimumYieldStress></material>
                    <material type="tendon" grade="4"><minimumYieldStress>4</minimumYieldStress></material>
                    <material type="concrete" grade="5"><minimumYieldStress>5</minimumYieldStress></material>
                </standard></collection></region>
            </propertyFile>)
        ' minimumYieldStress goes to Fy for steel, rebar and tendon and to Fcy for cold-formed,
        ' and concrete ignores it. Every group not matching the type stays at 0.
        Dim q() As M.S_QuickMaterial = Materials.QuickMaterial
        Assert.Equal({1.0, 0, 0, 0}, {q(0).SteelProps.Fy, q(0).ColdFormedProps.Fcy, q(0).RebarProps.Fy, q(0).TendonProps.Fy})
        Assert.Equal({2.0, 0}, {q(1).ColdFormedProps.Fcy, q(1).SteelProps.Fy})
        Assert.Equal({3.0, 0}, {q(2).RebarProps.Fy, q(2).SteelProps.Fy})
        Assert.Equal({4.0, 0}, {q(3).TendonProps.Fy, q(3).SteelProps.Fy})
        Assert.Equal({0.0, 0, 0, 0}, {q(4).SteelProps.Fy, q(4).ColdFormedProps.Fcy, q(4).RebarProps.Fy, q(4).TendonProps.Fy})
    End Sub

    <Fact>
    Public Sub FirstFlaggedStandardAndGradeWinAndLastFlaggedRegion()
        ' In region A, both standards are flagged as the steel default and both g1 and g2 are
        ' flagged as default materials. Both regions are flagged as default.
        Dim Materials As M.S_QuickMaterialArray = ReadOne(
            <propertyFile>
                <control lengthUnits="m" forceUnits="kN"/>
                <region name="A" isDefault="true"><collection>
                    <standard name="S1" isDefaultSteel="true">
                        <material type="steel" grade="g1" isDefault="true"><weightDensity>1</weightDensity></material>
                        <material type="steel" grade="g2" isDefault="true"><weightDensity>1</weightDensity></material>
                    </standard>
                    <standard name="S2" isDefaultSteel="true" isDefaultRebar="true">
                        <material type="steel" grade="g3"><weightDensity>1</weightDensity></material>
                        <material type="rebar" grade="r1"><weightDensity>1</weightDensity></material>
                    </standard>
                </collection></region>
                <region name="B" isDefault="true"><collection>
                    <standard name="S3" isDefaultSteel="true">
                        <material type="steel" grade="g4"><weightDensity>1</weightDensity></material>
                    </standard>
                </collection></region>
            </propertyFile>)
        ' Encodes the region, standard and material flags as R, S and M, with "-" for an unset
        ' flag.
        Dim Flags = Function(q As M.S_QuickMaterial) If(q.IsDefaultRegion, "R", "-") & If(q.IsDefaultStandard, "S", "-") & If(q.IsDefaultMaterial, "M", "-")
        Assert.Equal("g1 g2 g3 r1 g4", Grades(Materials))
        ' Only the first steel-flagged standard in A gets S for steel, so g3 in S2 gets none,
        ' while r1 takes S2's rebar flag. Only the first flagged grade, g1, gets M. Only the last
        ' flagged region, B, gets R, and S3 is the first steel-flagged standard there.
        Assert.Equal({"-SM", "-S-", "---", "-S-", "RS-"}, Materials.QuickMaterial.Select(Flags).ToArray())
    End Sub

    <Fact>
    Public Sub AFailedFileKeepsWhatCameBeforeAndTheOthersAreRead()
        Dim Application As String = NewFolder()
        ' "during" carries an unknown element and no data. It stops the file: "before" is kept and
        ' "after" is lost.
        Save(Application, "a.xml",
            <propertyFile>
                <control lengthUnits="m" forceUnits="kN"/>
                <region name="R"><collection><standard name="S">
                    <material type="steel" grade="before"><weightDensity>1</weightDensity></material>
                    <material type="steel" grade="during"><colour>red</colour></material>
                    <material type="steel" grade="after"><weightDensity>1</weightDensity></material>
                </standard></collection></region>
            </propertyFile>)
        ' b.xml is not well formed. It is skipped without failing the whole read.
        IO.File.WriteAllText(IO.Path.Combine(Application, "b.xml"), "<propertyFile><region></propertyFile>")
        Save(Application, "c.xml", <propertyFile><control lengthUnits="m" forceUnits="kN"/><region name="R"><collection><standard name="S">
                                       <material type="steel" grade="other"><weightDensity>1</weightDensity></material></standard></collection></region></propertyFile>)
        Dim Materials As New M.S_QuickMaterialArray
        Using Shown As New Boxes
            ' A missing user folder still returns True, and c.xml is read after the two bad files.
            Assert.True(Read(Application, IO.Path.Combine(Application, "missing"), Materials))
            Assert.Equal("before other", Grades(Materials))
            ' A missing application folder returns False and resets the count to 0, so the earlier
            ' contents of Materials do not survive. Neither read opens a message box.
            Assert.False(Read(IO.Path.Combine(Application, "missing"), "", Materials))
            Assert.Equal(0, Materials.NumberQuickMaterials)
            Assert.Empty(Shown.Captions)
        End Using
    End Sub

    <Fact>
    Public Sub SchemaInTheApplicationFolderEndsAFileAtItsFirstError()
        Dim Application As String = NewFolder(), User As String = NewFolder()
        ' The schema file is copied from the test output folder into the application folder. With
        ' it present, the files are checked against the schema.
        IO.File.Copy(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ZenleLixMaterialLibrary.xsd"), IO.Path.Combine(Application, "ZenleLixMaterialLibrary.xsd"))
        Save(Application, "a.xml",
            <propertyFile xmlns="http://www.materiallibrary.example">
                <control lengthUnits="m" forceUnits="kN"/>
                <region name="R"><collection><standard name="S">
                    <material type="steel" grade="first"><weightDensity>1</weightDensity></material>
                    <material type="steel" grade="second" colour="red"><weightDensity>1</weightDensity></material>
                    <material type="steel" grade="third"><weightDensity>1</weightDensity></material>
                </standard></collection></region>
            </propertyFile>)
        Save(User, "b.xml", <propertyFile xmlns="http://www.materiallibrary.example"><control lengthUnits="m" forceUnits="kN"/><region name="R"><collection><standard name="S">
                                <material type="steel" grade="user"><weightDensity>1</weightDensity></material></standard></collection></region></propertyFile>)
        Dim Materials As New M.S_QuickMaterialArray
        Assert.True(Read(Application, User, Materials))
        Assert.Equal("first user", Grades(Materials))
    End Sub

End Class
