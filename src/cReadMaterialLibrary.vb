' Loads structural material definitions from XML library files into an array of S_QuickMaterial
' records, then settles which region, standard and grade count as defaults. ReadFile scans the
' application folder and then the user folder, validating each .xml file against a schema when one
' is present. It walks the nested control, region, collection, standard and material elements, and
' a level that omits length or force units takes them from the level above. Each completed
' material replaces any earlier entry with the same region, type, standard and grade, so later
' files override earlier ones. After all files are read, ManageDefaults uses the three SetDefault
' helpers to make the default flags consistent across the whole merged array.
Option Strict On
Option Explicit On

Imports System.Xml
Imports System.Xml.Schema

''' <summary>
''' Exposed to COM with an automatically generated dual class interface, so its public members and
''' nested types are also what COM callers see.
''' </summary>
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)> Public Class cReadMaterialLibrary

    ''' <summary>
    ''' Path of the XML file being read. It is set before each file is opened and quoted in the
    ''' exceptions thrown while that file is parsed or validated.
    ''' </summary>
    Private _FileName As String
    ''' <summary>
    ''' Folder scanned on the second pass; its files can replace materials read from the application
    ''' folder.
    ''' </summary>
    Private _UserFilePath As String
    ''' <summary>
    ''' Folder scanned on the first pass. It is also the only place the validation schema is looked
    ''' for, whichever folder the XML file came from.
    ''' </summary>
    Private _ApplicationFilePath As String
    Private _ProgramName As String

    ''' <summary>
    ''' Count of schema validation errors for the file being read. It is reset to zero before each
    ''' file, so after ReadFile returns it reflects only the last file processed.
    ''' </summary>
    Private NumberErrors As Integer
    ''' <summary>
    ''' Validation messages are stored from index 1 upward. Index 0 stays empty because the array is
    ''' resized to NumberErrors and each message is then stored at that same index.
    ''' </summary>
    Private ErrorMsg() As String
    ''' <summary>
    ''' Unit pairs a material can carry, numbered 1 to 16 in declaration order. ReadFile stores the
    ''' number in S_QuickMaterial.Units and uses 0 for an unrecognized pair, which causes that
    ''' material to be dropped.
    ''' </summary>
    Public Enum eUnits
        lb_in_F = 1
        lb_ft_F
        kip_in_F
        kip_ft_F
        kN_mm_C
        kN_m_C
        kgf_mm_C
        kgf_m_C
        N_mm_C
        N_m_C
        Ton_mm_C
        Ton_m_C
        kN_cm_C
        kgf_cm_C
        N_cm_C
        Ton_cm_C
    End Enum
    ''' <summary>
    ''' Read at the start of the first folder pass and each time a schema set is built, so it must
    ''' be set before ReadFile is called.
    ''' </summary>
    Public Property ApplicationFilePath() As String
        Get
            Return _ApplicationFilePath
        End Get
        Set(ByVal value As String)
            _ApplicationFilePath = value
        End Set
    End Property
    ''' <summary>
    ''' Scanned on the second pass; a folder that does not exist is skipped without error.
    ''' </summary>
    Public Property UserFilePath() As String
        Get
            Return _UserFilePath
        End Get
        Set(ByVal value As String)
            _UserFilePath = value
        End Set
    End Property
    Public Property ProgramName() As String
        Get
            Return _ProgramName
        End Get
        Set(ByVal value As String)
            _ProgramName = value
        End Set
    End Property

    ''' <summary>
    ''' Fills OutMaterialsArray with every material that ends up with a stored type other than
    ''' MATERIAL_DELETE and a recognized unit pair, and returns True when at least one was loaded.
    ''' The array is replaced whole, so anything it held before is lost. An error inside a file
    ''' abandons only the rest of that file: materials already completed from it stay in the result,
    ''' and later files are still read.
    ''' </summary>
    Public Function ReadFile(ByRef OutMaterialsArray As S_QuickMaterialArray) As Boolean

        ' Working list of completed materials across both folders. It is declared outside the
        ' per-file Try so that a failing file does not discard what earlier files produced.
        Dim TheMaterialsList As New ArrayList
        ' Reused for every material. Its arrays stay Nothing until Initialize runs at the start of
        ' each file, which must happen before Grade(0), Name(0) and the like are assigned.
        Dim QuickMaterial As New S_QuickMaterial
        Dim NewFileAdded As Boolean

        ' XSD Validation
        Dim SchemaSet As XmlSchemaSet = New XmlSchemaSet()

        NewFileAdded = False

        'Read the materials library
        Dim FolderPass As Integer = 0
        ' Units at each nesting level. A level with no lengthUnits or forceUnits takes the value
        ' of the level above it, so a material resolves to the nearest enclosing level that names
        ' them. Example: control gives kip and in, and nothing below names units, so the material
        ' resolves to the pair kip in.
        Dim ControlUnits, ControlForceUnits, RegionName, RegionUnits, RegionForceUnits, CollectionUnits, CollectionForceUnits, StandardName, StandardUnits, StandardForceUnits, MaterialUnits, MaterialForceUnits As String
        Dim SU As String
        ' Per-type default flags of the current standard, copied onto a material as its type
        ' attribute is read.
        Dim IsDefaultRegion, IsDefaultSteel, IsDefaultConcrete, IsDefaultOther, IsDefaultAluminum, IsDefaultColdFormed, IsDefaultRebar, IsDefaultTendon As Boolean
        Dim IsDefaultMaterial As Boolean = False
        ' Pass 0 reads the application folder and pass 1 the user folder. A duplicate is replaced
        ' by the later entry, so a user library file overrides a matching application material.
        For FolderPass = 0 To 1
            Dim FileFolder As String
            If FolderPass = 0 Then
                FileFolder = Me.ApplicationFilePath
            Else
                FileFolder = Me.UserFilePath
            End If
            ' A folder that does not exist is skipped silently, and ReadFile still finishes
            ' normally.
            If IO.Directory.Exists(FileFolder) Then
                Dim StrArray() As String
                ' A pattern such as "*.XML" is case-sensitive under Mono, so every file is
                ' listed and the names ending in .xml, in any case, are kept below.
                StrArray = IO.Directory.GetFiles(FileFolder)
                Dim FileList As New ArrayList
                Dim fileName As String
                For Each fileName In StrArray
                    If fileName.ToLower.EndsWith(".xml") Then
                        FileList.Add(fileName)
                    End If
                Next
                StrArray = DirectCast(FileList.ToArray(GetType(String)), String())

                ' Sorting by full path fixes the load order within a folder. That order matters
                ' because the last file to define a duplicate material wins.
                Array.Sort(StrArray)
                For Each File_XML As String In StrArray

                    ' Stored in a field so that ValidationCallBackThrows and the invalid-node
                    ' exception can name the file.
                    Me._FileName = File_XML

                    Try

                        ' Discards any half-built material left when the previous file ended
                        ' early, and allocates the single-element string arrays.
                        QuickMaterial.Initialize()

                        ' Every inherited name, unit and flag is cleared so that nothing from the
                        ' previous file leaks into this one.
                        RegionName = ""
                        StandardName = ""
                        ControlUnits = ""
                        RegionUnits = ""
                        CollectionUnits = ""
                        StandardUnits = ""
                        MaterialUnits = ""
                        ControlForceUnits = ""
                        RegionForceUnits = ""
                        CollectionForceUnits = ""
                        StandardForceUnits = ""
                        MaterialForceUnits = ""
                        IsDefaultRegion = False
                        IsDefaultSteel = False
                        IsDefaultConcrete = False
                        IsDefaultOther = False
                        IsDefaultAluminum = False
                        IsDefaultColdFormed = False
                        IsDefaultRebar = False
                        IsDefaultTendon = False
                        IsDefaultMaterial = False

                        ' Resets the error tally per file. ReDim with upper bound 0 leaves a
                        ' single empty slot at index 0.
                        Me.NumberErrors = 0
                        ReDim Me.ErrorMsg(Me.NumberErrors)

                        ' A fresh schema set is built for each file. The schema is taken only from
                        ' the application folder and only if that file exists; otherwise the set
                        ' stays empty.
                        SchemaSet = New XmlSchemaSet()
                        If IO.File.Exists(IO.Path.Combine(Me._ApplicationFilePath, "ZenleLixMaterialLibrary.xsd")) = True Then SchemaSet.Add("http://www.materiallibrary.example", IO.Path.Combine(Me._ApplicationFilePath, "ZenleLixMaterialLibrary.xsd"))

                        Dim readerSettings As New XmlReaderSettings()
                        ' Schema validation uses a handler that throws, so the first reported
                        ' error ends the reading of this file through the Catch below.
                        readerSettings.ValidationType = ValidationType.Schema
                        readerSettings.Schemas = SchemaSet
                        AddHandler readerSettings.ValidationEventHandler, AddressOf ValidationCallBackThrows

                        ' The Using block closes the file even when an exception leaves the loop
                        ' early.
                        Using materialLibraryReader As Xml.XmlReader = Xml.XmlReader.Create(Me._FileName, readerSettings)

                            Dim Handled As String = ""
                            ' The loop runs while ReadNextNode returns True, and each pass handles
                            ' the node the reader is positioned on.
                            While ReadNextNode(materialLibraryReader, Handled)

                                'Pass XMLReader on to the next node until it comes to a node that is an Element (not whitespace etc.)
                                materialLibraryReader.MoveToContent()

                                'Check if an Element has been reached
                                If materialLibraryReader.NodeType = Xml.XmlNodeType.Element Then

                                    ' Element names are compared case-insensitively. propertyFile,
                                    ' fileID, fileVersion and fileDescription are accepted and
                                    ' ignored, while any name not listed in this chain throws.
                                    If StrComp("propertyFile", materialLibraryReader.Name.ToLower, CompareMethod.Text) = 0 Then

                                    ElseIf StrComp("control", materialLibraryReader.Name.ToLower, CompareMethod.Text) = 0 Then

                                        ' Only the two unit attributes are taken from control;
                                        ' they are the last fallback for every region.
                                        If materialLibraryReader.HasAttributes() Then
                                            While materialLibraryReader.MoveToNextAttribute()

                                                If StrComp("lengthUnits", materialLibraryReader.Name.ToLower, CompareMethod.Text) = 0 Then
                                                    ControlUnits = materialLibraryReader.ReadContentAsString

                                                ElseIf StrComp("forceUnits", materialLibraryReader.Name.ToLower, CompareMethod.Text) = 0 Then
                                                    ControlForceUnits = materialLibraryReader.ReadContentAsString

                                                End If

                                            End While
                                        End If

                                    ElseIf StrComp("fileID", materialLibraryReader.Name.ToLower, CompareMethod.Text) = 0 Then

                                    ElseIf StrComp("fileVersion", materialLibraryReader.Name.ToLower, CompareMethod.Text) = 0 Then

                                    ElseIf StrComp("fileDescription", materialLibraryReader.Name.ToLower, CompareMethod.Text) = 0 Then


                                    ElseIf StrComp("region", materialLibraryReader.Name.ToLower, CompareMethod.Text) = 0 Then

                                        ' The region name becomes part of each material's
                                        ' duplicate key. isdefault is parsed as an XML boolean,
                                        ' and a value that cannot be parsed throws and ends the
                                        ' file.
                                        If materialLibraryReader.HasAttributes() Then
                                            While materialLibraryReader.MoveToNextAttribute()

                                                If StrComp("name", materialLibraryReader.Name.ToLower, CompareMethod.Text) = 0 Then
                                                    RegionName = materialLibraryReader.ReadContentAsString

                                                ElseIf StrComp("lengthUnits", materialLibraryReader.Name.ToLower, CompareMethod.Text) = 0 Then
                                                    RegionUnits = materialLibraryReader.ReadContentAsString

                                                ElseIf StrComp("forceUnits", materialLibraryReader.Name.ToLower, CompareMethod.Text) = 0 Then
                                                    RegionForceUnits = materialLibraryReader.ReadContentAsString

                                                ElseIf StrComp("isdefault", materialLibraryReader.Name.ToLower, CompareMethod.Text) = 0 Then
                                                    IsDefaultRegion = materialLibraryReader.ReadContentAsBoolean

                                                End If

                                            End While
                                        End If

                                        'Set Units to control units if not supplied
                                        If RegionUnits.Length = 0 Then RegionUnits = ControlUnits
                                        If RegionForceUnits.Length = 0 Then RegionForceUnits = ControlForceUnits

                                    ElseIf StrComp("collection", materialLibraryReader.Name.ToLower, CompareMethod.Text) = 0 Then

                                        ' The type attribute of a collection is matched but its
                                        ' value is not stored. Material types come only from each
                                        ' material's own type attribute.
                                        If materialLibraryReader.HasAttributes() Then
                                            While materialLibraryReader.MoveToNextAttribute()

                                                If StrComp("type", materialLibraryReader.Name.ToLower, CompareMethod.Text) = 0 Then

                                                ElseIf StrComp("lengthUnits", materialLibraryReader.Name.ToLower, CompareMethod.Text) = 0 Then
                                                    CollectionUnits = materialLibraryReader.ReadContentAsString

                                                ElseIf StrComp("forceUnits", materialLibraryReader.Name.ToLower, CompareMethod.Text) = 0 Then
                                                    CollectionForceUnits = materialLibraryReader.ReadContentAsString


                                                End If

                                            End While
                                        End If
                                        ' Falls back to the region units, which were already
                                        ' resolved from the control units.
                                        If CollectionUnits.Length = 0 Then CollectionUnits = RegionUnits
                                        If CollectionForceUnits.Length = 0 Then CollectionForceUnits = RegionForceUnits

                                    ElseIf StrComp("standard", materialLibraryReader.Name.ToLower, CompareMethod.Text) = 0 Then

                                        ' Besides a name and units, a standard carries one default
                                        ' flag per material type, marking it as the default
                                        ' standard for that type within its region.
                                        If materialLibraryReader.HasAttributes() Then
                                            While materialLibraryReader.MoveToNextAttribute()

                                                If StrComp("name", materialLibraryReader.Name.ToLower, CompareMethod.Text) = 0 Then
                                                    ' The standard name becomes part of each material's
                                                    ' duplicate key and of the grouping used when
                                                    ' defaults are chosen.
                                                    StandardName = materialLibraryReader.ReadContentAsString

                                                ElseIf StrComp("lengthUnits", materialLibraryReader.Name.ToLower, CompareMethod.Text) = 0 Then
                                                    StandardUnits = materialLibraryReader.ReadContentAsString

                                                ElseIf StrComp("forceUnits", materialLibraryReader.Name.ToLower, CompareMethod.Text) = 0 Then
                                                    StandardForceUnits = materialLibraryReader.ReadContentAsString

                                                ElseIf StrComp("isDefaultSteel", materialLibraryReader.Name.ToLower, CompareMethod.Text) = 0 Then
                                                    IsDefaultSteel = materialLibraryReader.ReadContentAsBoolean()

                                                ElseIf StrComp("isDefaultConcrete", materialLibraryReader.Name.ToLower, CompareMethod.Text) = 0 Then
                                                    IsDefaultConcrete = materialLibraryReader.ReadContentAsBoolean()

                                                ElseIf StrComp("isDefaultOther", materialLibraryReader.Name.ToLower, CompareMethod.Text) = 0 Then
                                                    IsDefaultOther = materialLibraryReader.ReadContentAsBoolean()

                                                ElseIf StrComp("isDefaultAluminum", materialLibraryReader.Name.ToLower, CompareMethod.Text) = 0 Then
                                                    IsDefaultAluminum = materialLibraryReader.ReadContentAsBoolean()

                                                ElseIf StrComp("isDefaultColdformed", materialLibraryReader.Name.ToLower, CompareMethod.Text) = 0 Then
                                                    IsDefaultColdFormed = materialLibraryReader.ReadContentAsBoolean()

                                                ElseIf StrComp("isDefaultRebar", materialLibraryReader.Name.ToLower, CompareMethod.Text) = 0 Then
                                                    IsDefaultRebar = materialLibraryReader.ReadContentAsBoolean()

                                                ElseIf StrComp("isDefaultTendon", materialLibraryReader.Name.ToLower, CompareMethod.Text) = 0 Then
                                                    IsDefaultTendon = materialLibraryReader.ReadContentAsBoolean()

                                                End If

                                            End While
                                        End If

                                        ' Example: a standard with no units inside a collection
                                        ' that gave kN and mm resolves to kN and mm here.
                                        If StandardUnits.Length = 0 Then StandardUnits = CollectionUnits
                                        If StandardForceUnits.Length = 0 Then StandardForceUnits = CollectionForceUnits

                                    ElseIf StrComp("material", materialLibraryReader.Name.ToLower, CompareMethod.Text) = 0 Then

                                        ' Attributes are read when the material start element is
                                        ' reached, before any child property element, so Type is
                                        ' already set when the property branches below test it.
                                        If materialLibraryReader.HasAttributes() Then
                                            While materialLibraryReader.MoveToNextAttribute()

                                                If StrComp("type", materialLibraryReader.Name.ToLower, CompareMethod.Text) = 0 Then
                                                    ' Type values are matched in lower case. An
                                                    ' unrecognized value sets MATERIAL_DELETE, so the
                                                    ' type-specific property branches below store
                                                    ' nothing and the material is dropped at its end
                                                    ' tag.
                                                    Select Case materialLibraryReader.ReadContentAsString.ToLower
                                                        Case "steel"
                                                            QuickMaterial.Type = eMatType.MATERIAL_STEEL
                                                            ' The material is marked as belonging to the default
                                                            ' standard only when the enclosing standard set the
                                                            ' flag for this same type.
                                                            If IsDefaultSteel = True Then QuickMaterial.IsDefaultStandard = True
                                                        Case "concrete"
                                                            QuickMaterial.Type = eMatType.MATERIAL_CONCRETE
                                                            If IsDefaultConcrete = True Then QuickMaterial.IsDefaultStandard = True
                                                        Case "other"
                                                            QuickMaterial.Type = eMatType.MATERIAL_NODESIGN
                                                            If IsDefaultOther = True Then QuickMaterial.IsDefaultStandard = True
                                                        Case "aluminum"
                                                            QuickMaterial.Type = eMatType.MATERIAL_ALUMINUM
                                                            If IsDefaultAluminum = True Then QuickMaterial.IsDefaultStandard = True
                                                        Case "coldformed"
                                                            QuickMaterial.Type = eMatType.MATERIAL_COLDFORMED
                                                            If IsDefaultColdFormed = True Then QuickMaterial.IsDefaultStandard = True
                                                        Case "rebar"
                                                            QuickMaterial.Type = eMatType.MATERIAL_REBAR
                                                            If IsDefaultRebar = True Then QuickMaterial.IsDefaultStandard = True
                                                        Case "tendon"
                                                            QuickMaterial.Type = eMatType.MATERIAL_TENDON
                                                            If IsDefaultTendon = True Then QuickMaterial.IsDefaultStandard = True
                                                        Case Else
                                                            QuickMaterial.Type = eMatType.MATERIAL_DELETE
                                                    End Select
                                                ElseIf StrComp("grade", materialLibraryReader.Name.ToLower, CompareMethod.Text) = 0 Then
                                                    ' Grade is the key used together with region, type
                                                    ' and standard, both when duplicates are detected
                                                    ' and when the default material is chosen.
                                                    QuickMaterial.Grade(0) = materialLibraryReader.ReadContentAsString

                                                ElseIf StrComp("name", materialLibraryReader.Name.ToLower, CompareMethod.Text) = 0 Then
                                                    ' Name is stored but plays no part in duplicate
                                                    ' detection or default selection.
                                                    QuickMaterial.Name(0) = materialLibraryReader.ReadContentAsString

                                                ElseIf StrComp("lengthUnits", materialLibraryReader.Name.ToLower, CompareMethod.Text) = 0 Then
                                                    MaterialUnits = materialLibraryReader.ReadContentAsString

                                                ElseIf StrComp("forceUnits", materialLibraryReader.Name.ToLower, CompareMethod.Text) = 0 Then
                                                    MaterialForceUnits = materialLibraryReader.ReadContentAsString

                                                ElseIf StrComp("isDefault", materialLibraryReader.Name.ToLower, CompareMethod.Text) = 0 Then
                                                    ' Material-level default flag. It is reset after
                                                    ' each material's end tag so it does not carry over
                                                    ' to the next material.
                                                    IsDefaultMaterial = materialLibraryReader.ReadContentAsBoolean

                                                End If

                                            End While
                                        End If 'HasAttributes

                                        'Set Units to standard units if not supplied
                                        If MaterialUnits.Length = 0 Then MaterialUnits = StandardUnits
                                        If MaterialForceUnits.Length = 0 Then MaterialForceUnits = StandardForceUnits

                                        ' Force unit first, then length unit, both lower-cased and
                                        ' joined by one space. Example: forceUnits kN and
                                        ' lengthUnits mm give kn mm, which maps to kN_mm_C and is
                                        ' stored as 5.
                                        SU = MaterialForceUnits.ToLower & " " & MaterialUnits.ToLower
                                        Select Case SU
                                            Case "lb in"
                                                QuickMaterial.Units = eUnits.lb_in_F
                                            Case "lb ft"
                                                QuickMaterial.Units = eUnits.lb_ft_F
                                            Case "kip in"
                                                QuickMaterial.Units = eUnits.kip_in_F
                                            Case "kip ft"
                                                QuickMaterial.Units = eUnits.kip_ft_F
                                            Case "kn mm"
                                                QuickMaterial.Units = eUnits.kN_mm_C
                                            Case "kn m"
                                                QuickMaterial.Units = eUnits.kN_m_C
                                            Case "kgf mm"
                                                QuickMaterial.Units = eUnits.kgf_mm_C
                                            Case "kgf m"
                                                QuickMaterial.Units = eUnits.kgf_m_C
                                            Case "n mm"
                                                QuickMaterial.Units = eUnits.N_mm_C
                                            Case "n m"
                                                QuickMaterial.Units = eUnits.N_m_C
                                            Case "tonf mm"
                                                QuickMaterial.Units = eUnits.Ton_mm_C
                                            Case "tonf m"
                                                QuickMaterial.Units = eUnits.Ton_m_C
                                            Case "kn cm"
                                                QuickMaterial.Units = eUnits.kN_cm_C
                                            Case "kgf cm"
                                                QuickMaterial.Units = eUnits.kgf_cm_C
                                            Case "n cm"
                                                QuickMaterial.Units = eUnits.N_cm_C
                                            Case "tonf cm"
                                                QuickMaterial.Units = eUnits.Ton_cm_C
                                            Case Else
                                                ' 0 lies outside eUnits and marks the pair as
                                                ' unrecognized; a material with this value is not
                                                ' stored.
                                                QuickMaterial.Units = 0
                                        End Select

                                    ElseIf StrComp("weightDensity", materialLibraryReader.Name.ToLower, CompareMethod.Text) = 0 Then
                                        ' ReadElementContentAsDouble consumes the element's text
                                        ' and its end tag. A value that is not a valid double
                                        ' throws and ends the file.
                                        QuickMaterial.GeneralProps.w = materialLibraryReader.ReadElementContentAsDouble

                                    ElseIf StrComp("massDensity", materialLibraryReader.Name.ToLower, CompareMethod.Text) = 0 Then
                                        QuickMaterial.GeneralProps.m = materialLibraryReader.ReadElementContentAsDouble

                                    ElseIf StrComp("modulusOfElasticity", materialLibraryReader.Name.ToLower, CompareMethod.Text) = 0 Then
                                        QuickMaterial.GeneralProps.e = materialLibraryReader.ReadElementContentAsDouble

                                    ElseIf StrComp("poissonsRatio", materialLibraryReader.Name.ToLower, CompareMethod.Text) = 0 Then
                                        QuickMaterial.GeneralProps.u = materialLibraryReader.ReadElementContentAsDouble

                                    ElseIf StrComp("coefficientOfThermalExpansion", materialLibraryReader.Name.ToLower, CompareMethod.Text) = 0 Then
                                        QuickMaterial.GeneralProps.a = materialLibraryReader.ReadElementContentAsDouble

                                        '------------------------------------------------------------Steel Props-----------------------------------------

                                    ElseIf StrComp("minimumYieldStress", materialLibraryReader.Name.ToLower, CompareMethod.Text) = 0 Then
                                        ' One element name feeds different fields depending on the
                                        ' type read earlier. For concrete, aluminum and other, the
                                        ' element matches no branch and its content is not read.
                                        If QuickMaterial.Type = eMatType.MATERIAL_STEEL Then
                                            QuickMaterial.SteelProps.Fy = materialLibraryReader.ReadElementContentAsDouble

                                        ElseIf QuickMaterial.Type = eMatType.MATERIAL_COLDFORMED Then
                                            QuickMaterial.ColdFormedProps.Fcy = materialLibraryReader.ReadElementContentAsDouble
                                        ElseIf QuickMaterial.Type = eMatType.MATERIAL_REBAR Then
                                            QuickMaterial.RebarProps.Fy = materialLibraryReader.ReadElementContentAsDouble
                                        ElseIf QuickMaterial.Type = eMatType.MATERIAL_TENDON Then
                                            QuickMaterial.TendonProps.Fy = materialLibraryReader.ReadElementContentAsDouble
                                        End If


                                    ElseIf StrComp("minimumTensileStress", materialLibraryReader.Name.ToLower, CompareMethod.Text) = 0 Then
                                        If QuickMaterial.Type = eMatType.MATERIAL_STEEL Then
                                            QuickMaterial.SteelProps.Fu = materialLibraryReader.ReadElementContentAsDouble
                                        ElseIf QuickMaterial.Type = eMatType.MATERIAL_COLDFORMED Then
                                            QuickMaterial.ColdFormedProps.Fty = materialLibraryReader.ReadElementContentAsDouble
                                        ElseIf QuickMaterial.Type = eMatType.MATERIAL_REBAR Then
                                            QuickMaterial.RebarProps.Fu = materialLibraryReader.ReadElementContentAsDouble
                                        ElseIf QuickMaterial.Type = eMatType.MATERIAL_TENDON Then
                                            QuickMaterial.TendonProps.Fu = materialLibraryReader.ReadElementContentAsDouble
                                        End If

                                    ElseIf StrComp("effectiveYieldStress", materialLibraryReader.Name.ToLower, CompareMethod.Text) = 0 Then
                                        ' Effective stresses are kept only for steel. Rebar takes
                                        ' its corresponding values from expectedYieldStress and
                                        ' expectedTensileStress instead.
                                        If QuickMaterial.Type = eMatType.MATERIAL_STEEL Then QuickMaterial.SteelProps.efy = materialLibraryReader.ReadElementContentAsDouble

                                    ElseIf StrComp("effectiveTensileStress", materialLibraryReader.Name.ToLower, CompareMethod.Text) = 0 Then
                                        If QuickMaterial.Type = eMatType.MATERIAL_STEEL Then QuickMaterial.SteelProps.efu = materialLibraryReader.ReadElementContentAsDouble

                                    ElseIf StrComp("strainAtHardening", materialLibraryReader.Name.ToLower, CompareMethod.Text) = 0 Then
                                        ' Shared by steel and rebar; every other type ignores it.
                                        If QuickMaterial.Type = eMatType.MATERIAL_STEEL Then
                                            QuickMaterial.SteelProps.StrainAtHardening = materialLibraryReader.ReadElementContentAsDouble
                                        ElseIf QuickMaterial.Type = eMatType.MATERIAL_REBAR Then
                                            QuickMaterial.RebarProps.StrainAtHardening = materialLibraryReader.ReadElementContentAsDouble
                                        End If


                                    ElseIf StrComp("strainAtMaxStress", materialLibraryReader.Name.ToLower, CompareMethod.Text) = 0 Then
                                        If QuickMaterial.Type = eMatType.MATERIAL_STEEL Then QuickMaterial.SteelProps.StrainAtMaxStress = materialLibraryReader.ReadElementContentAsDouble

                                    ElseIf StrComp("strainAtRupture", materialLibraryReader.Name.ToLower, CompareMethod.Text) = 0 Then
                                        If QuickMaterial.Type = eMatType.MATERIAL_STEEL Then QuickMaterial.SteelProps.StrainAtRupture = materialLibraryReader.ReadElementContentAsDouble

                                        '--------------------------------------------Concrete Properties------------------------------

                                    ElseIf StrComp("compressiveStrength", materialLibraryReader.Name.ToLower, CompareMethod.Text) = 0 Then
                                        ' Concrete-only value; for any other type the element is
                                        ' left unread.
                                        If QuickMaterial.Type = eMatType.MATERIAL_CONCRETE Then QuickMaterial.ConcreteProps.Fc = materialLibraryReader.ReadElementContentAsDouble


                                    ElseIf StrComp("strainAtfc", materialLibraryReader.Name.ToLower, CompareMethod.Text) = 0 Then
                                        If QuickMaterial.Type = eMatType.MATERIAL_CONCRETE Then QuickMaterial.ConcreteProps.StrainAtfc = materialLibraryReader.ReadElementContentAsDouble


                                    ElseIf StrComp("strainAtUltimate", materialLibraryReader.Name.ToLower, CompareMethod.Text) = 0 Then
                                        ' Ultimate strain applies to both concrete and rebar.
                                        If QuickMaterial.Type = eMatType.MATERIAL_CONCRETE Then
                                            QuickMaterial.ConcreteProps.strainUltimate = materialLibraryReader.ReadElementContentAsDouble
                                        ElseIf QuickMaterial.Type = eMatType.MATERIAL_REBAR Then
                                            QuickMaterial.RebarProps.strainUltimate = materialLibraryReader.ReadElementContentAsDouble
                                        End If


                                    ElseIf StrComp("isLightWeight", materialLibraryReader.Name.ToLower, CompareMethod.Text) = 0 Then
                                        ' Read as an XML boolean, so true, false, 1 and 0 are
                                        ' accepted.
                                        If QuickMaterial.Type = eMatType.MATERIAL_CONCRETE Then QuickMaterial.ConcreteProps.IsLightweight = materialLibraryReader.ReadElementContentAsBoolean


                                    ElseIf StrComp("shearStrengthReductionFactor", materialLibraryReader.Name.ToLower, CompareMethod.Text) = 0 Then
                                        If QuickMaterial.Type = eMatType.MATERIAL_CONCRETE Then QuickMaterial.ConcreteProps.fcsfactor = materialLibraryReader.ReadElementContentAsDouble

                                        'Aluminum Properties-----------------------------------------------------------------

                                    ElseIf StrComp("compressiveYieldStrength", materialLibraryReader.Name.ToLower, CompareMethod.Text) = 0 Then
                                        If QuickMaterial.Type = eMatType.MATERIAL_ALUMINUM Then QuickMaterial.AluminumProps.Fcy = materialLibraryReader.ReadElementContentAsDouble


                                    ElseIf StrComp("tensileYieldStrength", materialLibraryReader.Name.ToLower, CompareMethod.Text) = 0 Then
                                        If QuickMaterial.Type = eMatType.MATERIAL_ALUMINUM Then QuickMaterial.AluminumProps.Fty = materialLibraryReader.ReadElementContentAsDouble


                                    ElseIf StrComp("tensileUltimateStrength", materialLibraryReader.Name.ToLower, CompareMethod.Text) = 0 Then
                                        If QuickMaterial.Type = eMatType.MATERIAL_ALUMINUM Then QuickMaterial.AluminumProps.Ftu = materialLibraryReader.ReadElementContentAsDouble


                                    ElseIf StrComp("shearUltimateStrength", materialLibraryReader.Name.ToLower, CompareMethod.Text) = 0 Then
                                        If QuickMaterial.Type = eMatType.MATERIAL_ALUMINUM Then QuickMaterial.AluminumProps.Fsu = materialLibraryReader.ReadElementContentAsDouble


                                    ElseIf StrComp("aluminumType", materialLibraryReader.Name.ToLower, CompareMethod.Text) = 0 Then
                                        ' Read as an integer and stored unchanged; when the
                                        ' element is absent, the value stays at the 1 set by
                                        ' Initialize.
                                        If QuickMaterial.Type = eMatType.MATERIAL_ALUMINUM Then QuickMaterial.AluminumProps.Type = materialLibraryReader.ReadElementContentAsInt


                                    ElseIf StrComp("aluminumAlloy", materialLibraryReader.Name.ToLower, CompareMethod.Text) = 0 Then
                                        ' Alloy and the two temper strings go into element 0 of
                                        ' the single-element arrays allocated by Initialize.
                                        If QuickMaterial.Type = eMatType.MATERIAL_ALUMINUM Then QuickMaterial.AluminumProps.Alloy(0) = materialLibraryReader.ReadElementContentAsString


                                    ElseIf StrComp("temperDesignationAlpha", materialLibraryReader.Name.ToLower, CompareMethod.Text) = 0 Then
                                        If QuickMaterial.Type = eMatType.MATERIAL_ALUMINUM Then QuickMaterial.AluminumProps.Temperalpha(0) = materialLibraryReader.ReadElementContentAsString


                                    ElseIf StrComp("temperDesignationNumeric", materialLibraryReader.Name.ToLower, CompareMethod.Text) = 0 Then
                                        If QuickMaterial.Type = eMatType.MATERIAL_ALUMINUM Then QuickMaterial.AluminumProps.Tempernumeric(0) = materialLibraryReader.ReadElementContentAsString

                                        '-------------------------------------------- Rebar Properties -----------------------------------------
                                    ElseIf StrComp("expectedYieldStress", materialLibraryReader.Name.ToLower, CompareMethod.Text) = 0 Then
                                        If QuickMaterial.Type = eMatType.MATERIAL_REBAR Then QuickMaterial.RebarProps.efy = materialLibraryReader.ReadElementContentAsDouble

                                    ElseIf StrComp("expectedTensileStress", materialLibraryReader.Name.ToLower, CompareMethod.Text) = 0 Then
                                        If QuickMaterial.Type = eMatType.MATERIAL_REBAR Then QuickMaterial.RebarProps.efu = materialLibraryReader.ReadElementContentAsDouble

                                        '--------------------------------------------------Tendon Properties----------------------------------------

                                    ElseIf StrComp("tendonStressStrainCurveType", materialLibraryReader.Name.ToLower, CompareMethod.Text) = 0 Then
                                        ' Tendon curve type as an integer; when the element is
                                        ' absent, it stays at the 1 set by Initialize.
                                        If QuickMaterial.Type = eMatType.MATERIAL_TENDON Then QuickMaterial.TendonProps.sstype = materialLibraryReader.ReadElementContentAsInt

                                    Else
                                        ' Any element name not matched above is treated as an
                                        ' error. The exception is caught below, so the rest of
                                        ' this file is skipped while earlier files and this file's
                                        ' earlier materials remain.
                                        Throw New XmlException("Invalid node, " & materialLibraryReader.Name.ToLower() & " , in XML file: " & _FileName)

                                    End If

                                ElseIf materialLibraryReader.NodeType = Xml.XmlNodeType.EndElement Then

                                    ' A material is committed only when its end tag is reached. A
                                    ' material written as an empty element produces no EndElement
                                    ' node and is therefore not stored.
                                    If StrComp("material", materialLibraryReader.Name.ToLower, CompareMethod.Text) = 0 Then
                                        ' Both a type other than MATERIAL_DELETE and a recognized
                                        ' unit pair are required; otherwise the material is
                                        ' discarded without any message.
                                        If (QuickMaterial.Type <> eMatType.MATERIAL_DELETE) AndAlso (QuickMaterial.Units > 0) Then

                                            ' Region and standard names and the region and
                                            ' material default flags are copied from the enclosing
                                            ' state only now, at the material's end.
                                            QuickMaterial.Region(0) = RegionName
                                            QuickMaterial.IsDefaultRegion = IsDefaultRegion
                                            QuickMaterial.Standard(0) = StandardName
                                            QuickMaterial.IsDefaultMaterial = IsDefaultMaterial

                                            'Search for a duplicate material in all material properties of a strength grade classification
                                            'OR a duplicate material of the same grade name:
                                            Dim MaterialDeleteList As New ArrayList
                                            ' A match needs equal type codes plus case-insensitive
                                            ' equality of region, standard and grade. Example: an
                                            ' application file and a user file that both define
                                            ' steel grade A in the same region and standard leave
                                            ' only the user file's entry, which is appended at the
                                            ' end of the list.
                                            Dim MaterialIsDuplicateIndex As Integer
                                            For MaterialIsDuplicateIndex = 0 To TheMaterialsList.Count - 1
                                                If (StrComp(DirectCast(TheMaterialsList.Item(MaterialIsDuplicateIndex), S_QuickMaterial).Region(0), QuickMaterial.Region(0), CompareMethod.Text) = 0) AndAlso _
                                                 (DirectCast(TheMaterialsList.Item(MaterialIsDuplicateIndex), S_QuickMaterial).Type = QuickMaterial.Type) AndAlso _
                                                (StrComp(DirectCast(TheMaterialsList.Item(MaterialIsDuplicateIndex), S_QuickMaterial).Standard(0), QuickMaterial.Standard(0), CompareMethod.Text) = 0) AndAlso _
                                                (StrComp(DirectCast(TheMaterialsList.Item(MaterialIsDuplicateIndex), S_QuickMaterial).Grade(0), QuickMaterial.Grade(0), CompareMethod.Text) = 0) Then
                                                    'IF THE COMPARISON IS ONLY BASED ON "Properties.grade" BELOW ONE WOULD BE NOTICE THAT
                                                    'MANY OF THE MATERIALS IN FOREIGN LIBRARIES ARE DUPLICATES AND REPEATS. Hence, ALL significant
                                                    'string varibales are used
                                                    MaterialDeleteList.Add(MaterialIsDuplicateIndex)
                                                End If
                                            Next
                                            ' Matched entries are removed before the new material
                                            ' is appended.
                                            For MaterialIsDuplicateIndex = 0 To MaterialDeleteList.Count - 1
                                                TheMaterialsList.RemoveAt(CInt(MaterialDeleteList.Item(MaterialIsDuplicateIndex)))
                                            Next
                                            ' Add stores a boxed copy of the structure, but its
                                            ' array fields still refer to the same arrays as
                                            ' QuickMaterial until those arrays are replaced.
                                            TheMaterialsList.Add(QuickMaterial)
                                        End If
                                        ' Initialize must run after Add. Its ReDim statements give
                                        ' QuickMaterial new arrays, so writing Grade(0) or Name(0)
                                        ' for the next material leaves the stored copy unchanged.
                                        QuickMaterial.Initialize()
                                        ' Material units are cleared so the next material falls
                                        ' back to its standard's units again.
                                        MaterialUnits = ""
                                        MaterialForceUnits = ""
                                        IsDefaultMaterial = False

                                    ElseIf StrComp("standard", materialLibraryReader.Name.ToLower, CompareMethod.Text) = 0 Then
                                        ' At the end of a standard, its units and the per-type
                                        ' default flags are cleared, so a following standard
                                        ' with no attributes inherits from its own collection.
                                        StandardUnits = ""
                                        StandardForceUnits = ""
                                        IsDefaultSteel = False
                                        IsDefaultConcrete = False
                                        IsDefaultOther = False
                                        IsDefaultAluminum = False
                                        IsDefaultColdFormed = False
                                        IsDefaultRebar = False
                                        IsDefaultTendon = False

                                    ElseIf StrComp("collection", materialLibraryReader.Name.ToLower, CompareMethod.Text) = 0 Then
                                        ' At the end of a collection, its units are cleared so
                                        ' the next collection inherits from its own region.
                                        CollectionUnits = ""
                                        CollectionForceUnits = ""

                                    ElseIf StrComp("region", materialLibraryReader.Name.ToLower, CompareMethod.Text) = 0 Then
                                        ' At the end of a region, its units and the region
                                        ' default flag are cleared, so the next region inherits
                                        ' the control units.
                                        RegionUnits = ""
                                        RegionForceUnits = ""
                                        IsDefaultRegion = False

                                    End If

                                End If

                            End While 'materialLibraryReader.Read

                        End Using 'Xml.XmlReader.Create(Me._FileName, readerSettings)

                    Catch E As Exception

                    End Try 'Read the materials library XML file

                Next 'Loop through Library collections in library file location

            End If 'Does library file location exist?

        Next

        ' The list becomes a typed array and the count is taken from that array, so
        ' NumberQuickMaterials matches the array length on return.
        OutMaterialsArray.QuickMaterial = DirectCast(TheMaterialsList.ToArray(GetType(S_QuickMaterial)), S_QuickMaterial())
        OutMaterialsArray.NumberQuickMaterials = OutMaterialsArray.QuickMaterial.Count
        ' Defaults are settled only after every file has been merged, because a flag in one file
        ' can affect materials read from another.
        ManageDefaults(OutMaterialsArray)
        ' An empty result, including the case where neither folder exists, leaves the return value
        ' False.
        If OutMaterialsArray.NumberQuickMaterials > 0 Then NewFileAdded = True

        If Me.NumberErrors > 0 Then

        End If

        Return (NewFileAdded)

    End Function

    ''' <summary>
    ''' Walks the merged array once. For each entry still flagged as default standard or default
    ''' material, it makes that choice exclusive within its group. Each call clears the flag on
    ''' competing entries, so the first flagged entry in array order wins for a region and type, or
    ''' for a region, standard and type. The default region works differently: the variable is
    ''' overwritten each time, so the last flagged entry wins, and it is applied once after the
    ''' loop.
    ''' </summary>
    Private Sub ManageDefaults(ByRef OutMaterialsArray As S_QuickMaterialArray)

        ' Every name is lower-cased before being passed on, and the helpers lower-case the array
        ' side too, so all matching ignores case.
        Dim DefaultRegion As String = "" : Dim DefaultStandard As String = "" : Dim DefaultMaterialForCurrentType As String = "" : Dim CurrentMaterialTypeCode As Integer = 0 : Dim CurrentStandard As String = "" : Dim CurrentRegion As String = ""

        Dim I As Integer
        For I = 0 To OutMaterialsArray.NumberQuickMaterials - 1
            ' The IsDefaultRegion flags are only read inside the loop, never written, so every
            ' flagged entry is seen before SetDefaultRegion overwrites them.
            If OutMaterialsArray.QuickMaterial(I).IsDefaultRegion = True Then DefaultRegion = OutMaterialsArray.QuickMaterial(I).Region(0).ToLower
            If OutMaterialsArray.QuickMaterial(I).IsDefaultStandard = True Then
                CurrentMaterialTypeCode = OutMaterialsArray.QuickMaterial(I).Type
                CurrentRegion = OutMaterialsArray.QuickMaterial(I).Region(0).ToLower
                DefaultStandard = OutMaterialsArray.QuickMaterial(I).Standard(0).ToLower
                SetDefaultStandardForRegionAndType(OutMaterialsArray, CurrentRegion, CurrentMaterialTypeCode, DefaultStandard)
            End If
            If OutMaterialsArray.QuickMaterial(I).IsDefaultMaterial = True Then
                CurrentMaterialTypeCode = OutMaterialsArray.QuickMaterial(I).Type
                CurrentRegion = OutMaterialsArray.QuickMaterial(I).Region(0).ToLower
                CurrentStandard = OutMaterialsArray.QuickMaterial(I).Standard(0).ToLower
                DefaultMaterialForCurrentType = OutMaterialsArray.QuickMaterial(I).Grade(0).ToLower
                SetDefaultMaterialForTypeInStandard(OutMaterialsArray, CurrentRegion, CurrentStandard, CurrentMaterialTypeCode, DefaultMaterialForCurrentType)
            End If
        Next I

        ' Applied after the loop so that the region choice does not change which entries the loop
        ' saw as flagged.
        SetDefaultRegion(OutMaterialsArray, DefaultRegion)

    End Sub

    ''' <summary>
    ''' Sets IsDefaultRegion True on every material whose region matches, ignoring case, and False
    ''' on all others. If no entry matches, every flag ends up False.
    ''' </summary>
    Private Sub SetDefaultRegion(ByRef OutMaterialsArray As S_QuickMaterialArray, ByVal defaultRegion As String)

        Dim I As Integer
        For I = 0 To OutMaterialsArray.NumberQuickMaterials - 1
            If StrComp(defaultRegion, OutMaterialsArray.QuickMaterial(I).Region(0).ToLower, CompareMethod.Text) = 0 Then
                OutMaterialsArray.QuickMaterial(I).IsDefaultRegion = True
            Else
                OutMaterialsArray.QuickMaterial(I).IsDefaultRegion = False
            End If
        Next I

    End Sub

    ''' <summary>
    ''' Within one region and type, marks entries of the given standard True and the rest False;
    ''' entries of other regions or types are left untouched. Example: for region r, type 1 and
    ''' standard s, a steel entry of r under standard t becomes False, while a concrete entry of r
    ''' is not changed.
    ''' </summary>
    Private Sub SetDefaultStandardForRegionAndType(ByRef OutMaterialsArray As S_QuickMaterialArray, ByVal region As String, ByVal materialType As Integer, ByVal defaultStandardForRegion As String)

        Dim I As Integer
        For I = 0 To OutMaterialsArray.NumberQuickMaterials - 1
            If StrComp(region, OutMaterialsArray.QuickMaterial(I).Region(0).ToLower, CompareMethod.Text) = 0 AndAlso OutMaterialsArray.QuickMaterial(I).Type = materialType Then
                If StrComp(defaultStandardForRegion, OutMaterialsArray.QuickMaterial(I).Standard(0).ToLower, CompareMethod.Text) = 0 Then
                    OutMaterialsArray.QuickMaterial(I).IsDefaultStandard = True
                Else
                    OutMaterialsArray.QuickMaterial(I).IsDefaultStandard = False
                End If
            End If
        Next I

    End Sub

    ''' <summary>
    ''' Within one region, standard and type, sets IsDefaultMaterial True on the entries whose grade
    ''' matches and False on the rest; every other entry keeps its flag. The grade test uses = on
    ''' lower-cased text, so the caller passes a lower-cased grade, as ManageDefaults does.
    ''' </summary>
    Private Sub SetDefaultMaterialForTypeInStandard(ByRef OutMaterialsArray As S_QuickMaterialArray, ByVal region As String, ByVal standard As String, ByVal materialType As Integer, ByVal defaultMaterialForType As String)

        Dim I As Integer
        For I = 0 To OutMaterialsArray.NumberQuickMaterials - 1
            If StrComp(region, OutMaterialsArray.QuickMaterial(I).Region(0).ToLower, CompareMethod.Text) = 0 AndAlso StrComp(standard, OutMaterialsArray.QuickMaterial(I).Standard(0).ToLower, CompareMethod.Text) = 0 AndAlso OutMaterialsArray.QuickMaterial(I).Type = materialType Then
                If OutMaterialsArray.QuickMaterial(I).Grade(0).ToLower = defaultMaterialForType Then
                    OutMaterialsArray.QuickMaterial(I).IsDefaultMaterial = True
                Else
                    OutMaterialsArray.QuickMaterial(I).IsDefaultMaterial = False
                End If
            End If
        Next I

    End Sub

    ''' <summary>
    ''' Copies the array into an ArrayList, removes one entry and writes a new array back, so
    ''' entries after the index move down by one. An index outside the array makes RemoveAt throw
    ''' ArgumentOutOfRangeException.
    ''' </summary>
    Private Sub RemoveBadMaterial(ByRef OutMaterialsArray As S_QuickMaterialArray, ByVal indexToBeRemoved As Integer)

        Dim MaterialsList As New ArrayList(OutMaterialsArray.QuickMaterial)
        MaterialsList.RemoveAt(indexToBeRemoved)
        OutMaterialsArray.QuickMaterial = DirectCast(MaterialsList.ToArray(GetType(S_QuickMaterial)), S_QuickMaterial())

    End Sub

    ''' <summary>
    ''' Records a validation message without stopping the read. The array grows to the new count and
    ''' the message is stored at that index, so after three errors the messages sit at indexes 1 to
    ''' 3.
    ''' </summary>
    Private Sub ValidationCallBack(ByVal sender As Object, ByVal e As System.Xml.Schema.ValidationEventArgs)

        Me.NumberErrors += 1
        ReDim Preserve Me.ErrorMsg(Me.NumberErrors)
        Me.ErrorMsg(Me.NumberErrors) = e.Message

    End Sub

    ''' <summary>
    ''' Records the message the same way and then throws, which ends the current file through the
    ''' Catch in ReadFile. The message stays in ErrorMsg until the next file resets the tally.
    ''' </summary>
    Private Sub ValidationCallBackThrows(ByVal sender As Object, ByVal e As System.Xml.Schema.ValidationEventArgs)

        Me.NumberErrors += 1
        ReDim Preserve Me.ErrorMsg(Me.NumberErrors)
        Me.ErrorMsg(Me.NumberErrors) = e.Message
        Throw New XmlException("A validation error occurred in XML file: " & _FileName)

    End Sub

    ''' <summary>
    ''' General properties read for every material type: weightDensity into w, massDensity into m,
    ''' modulusOfElasticity into e, poissonsRatio into u and coefficientOfThermalExpansion into a.
    ''' </summary>
    Public Structure S_GenMatProps

        Dim w, m, e, u, a As Double

        Public Sub Initialize()

            w = 0.0
            m = 0.0
            e = 0.0
            u = 0.0
            a = 0.0

        End Sub
    End Structure

    ''' <summary>
    ''' Steel fields: minimumYieldStress fills Fy, minimumTensileStress fills Fu,
    ''' effectiveYieldStress fills efy and effectiveTensileStress fills efu, plus the three strain
    ''' points read from their same-named elements.
    ''' </summary>
    Public Structure S_SteelProps

        Dim Fy, Fu, efy, efu, StrainAtHardening, StrainAtMaxStress, StrainAtRupture As Double

        Public Sub Initialize()

            Fy = 0.0
            Fu = 0.0
            efy = 0.0
            efu = 0.0
            StrainAtHardening = 0.0
            StrainAtMaxStress = 0.0
            StrainAtRupture = 0.0

        End Sub

    End Structure

    ''' <summary>
    ''' Concrete fields: compressiveStrength fills Fc, strainAtUltimate fills strainUltimate and
    ''' shearStrengthReductionFactor fills fcsfactor, while strainAtfc and isLightWeight fill their
    ''' same-named fields.
    ''' </summary>
    Public Structure S_ConcreteProps

        Dim Fc, StrainAtfc, strainUltimate As Double
        Dim IsLightweight As Boolean
        Dim fcsfactor As Double

        Public Sub Initialize()

            Fc = 0.0
            StrainAtfc = 0.0
            strainUltimate = 0.0
            IsLightweight = False
            fcsfactor = 0.0

        End Sub

    End Structure

    ''' <summary>
    ''' Aluminum fields: compressiveYieldStrength fills Fcy, tensileYieldStrength fills Fty,
    ''' tensileUltimateStrength fills Ftu and shearUltimateStrength fills Fsu. The three strings are
    ''' held in single-element arrays.
    ''' </summary>
    Public Structure S_AluminumProps

        Dim Fcy, Fty, Ftu, Fsu As Double

        Dim Type As Integer

        Dim Alloy(), Temperalpha(), Tempernumeric() As String

        ''' <summary>
        ''' Each array is reallocated with one element so ReadFile can write index 0. Type starts at
        ''' 1, not 0.
        ''' </summary>
        Public Sub Initialize()

            Fcy = 0.0
            Fty = 0.0
            Ftu = 0.0
            Fsu = 0.0
            Type = 1
            ReDim Alloy(0)
            ReDim Temperalpha(0)
            ReDim Tempernumeric(0)

        End Sub

    End Structure

    ''' <summary>
    ''' Cold-formed fields: minimumYieldStress fills Fcy and minimumTensileStress fills Fty.
    ''' </summary>
    Public Structure S_ColdFormedProps

        Dim Fcy As Double
        Dim Fty As Double

        Public Sub Initialize()

            Fcy = 0.0
            Fty = 0.0

        End Sub

    End Structure

    ''' <summary>
    ''' Rebar fields: minimumYieldStress and minimumTensileStress fill Fy and Fu,
    ''' expectedYieldStress and expectedTensileStress fill efy and efu, and strainAtHardening and
    ''' strainAtUltimate fill the two strains.
    ''' </summary>
    Public Structure S_RebarProps

        Dim Fy, Fu, efy, efu, StrainAtHardening, strainUltimate As Double

        Public Sub Initialize()

            Fy = 0.0
            Fu = 0.0
            efy = 0.0
            efu = 0.0
            StrainAtHardening = 0.0
            strainUltimate = 0.0

        End Sub

    End Structure

    ''' <summary>
    ''' Tendon fields: minimumYieldStress fills Fy, minimumTensileStress fills Fu and
    ''' tendonStressStrainCurveType fills sstype.
    ''' </summary>
    Public Structure S_TendonProps

        Dim Fy, Fu As Double
        Dim sstype As Integer

        Public Sub Initialize()

            Fy = 0.0
            Fu = 0.0
            sstype = 1

        End Sub

    End Structure

    ''' <summary>
    ''' Type codes stored in S_QuickMaterial.Type as an Integer. Initialize sets Type to 0, which
    ''' matches no member, so a material with no type attribute is still stored if its units are
    ''' recognized, but no type-specific property is read for it.
    ''' </summary>
    Public Enum eMatType
        MATERIAL_STEEL = 1
        MATERIAL_CONCRETE = 2
        MATERIAL_NODESIGN = 3
        MATERIAL_ALUMINUM = 4
        MATERIAL_COLDFORMED = 5
        MATERIAL_REBAR = 6
        MATERIAL_TENDON = 7
        MATERIAL_DELETE = 8
    End Enum

    ''' <summary>
    ''' One material record. Region, Standard, Grade and Name are single-element arrays holding
    ''' their value in element 0, and they are Nothing until Initialize runs. Units holds an eUnits
    ''' value, or 0 when the pair is unknown.
    ''' </summary>
    Public Structure S_QuickMaterial

        Dim Units As Integer
        Dim Region() As String
        Dim IsDefaultRegion As Boolean

        Dim Type As Integer
        Dim Standard() As String
        Dim IsDefaultStandard As Boolean

        Dim Grade() As String
        Dim Name() As String
        Dim IsDefaultMaterial As Boolean
        Dim GeneralProps As S_GenMatProps
        Dim SteelProps As S_SteelProps
        Dim ConcreteProps As S_ConcreteProps
        Dim AluminumProps As S_AluminumProps
        Dim ColdFormedProps As S_ColdFormedProps

        Dim RebarProps As S_RebarProps
        Dim TendonProps As S_TendonProps

        ''' <summary>
        ''' Resets every field and allocates new arrays. Because ReDim creates new arrays rather
        ''' than clearing the old ones, copies made before the call keep their values.
        ''' </summary>
        Public Sub Initialize()

            Me.Units = 0
            ReDim Me.Region(0)
            Me.IsDefaultRegion = False

            Me.Type = 0
            ReDim Me.Standard(0)
            Me.IsDefaultStandard = False

            ReDim Me.Grade(0)
            ReDim Me.Name(0)
            Me.IsDefaultMaterial = False


            Me.GeneralProps.Initialize()
            Me.SteelProps.Initialize()
            Me.ConcreteProps.Initialize()
            Me.AluminumProps.Initialize()
            Me.ColdFormedProps.Initialize()
            Me.RebarProps.Initialize()
            Me.TendonProps.Initialize()

        End Sub

    End Structure

    ''' <summary>
    ''' Result of ReadFile: the merged materials and their count, which ReadFile sets from the array
    ''' length.
    ''' </summary>
    Public Structure S_QuickMaterialArray

        Dim NumberQuickMaterials As Integer

        Dim QuickMaterial() As S_QuickMaterial

        ''' <summary>
        ''' ReDim with upper bound -1 gives an empty array rather than Nothing, so the array's
        ''' length can be read right away.
        ''' </summary>
        Public Sub Initialize()

            Me.NumberQuickMaterials = 0
            ReDim Me.QuickMaterial(Me.NumberQuickMaterials - 1)

        End Sub

    End Structure

End Class
