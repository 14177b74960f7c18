' Holds a tree of options and option groups that XmlSerializer maps to "option" and "optiongroup"
' elements, and converts it to and from the PropertyTable and PropertySpec objects a property grid
' shows. GetPropertyTable walks the tree from the top, turning each option into a PropertySpec and
' each group into a spec with its own nested PropertyTable. UpdatePropertyOptions goes the other
' way, merging a PropertyTable into the existing tree by name. Loading, saving and Clone all go
' through XmlSerializer, and value descriptors control how stored values and display values are
' converted in each direction.
Option Explicit On 
Option Strict On

Imports System.Xml
Imports System.Xml.Serialization
Imports System.IO
Imports CAF = GalvaVik.Designer.AppInfoSettings

Public Class PropertyOptions

#Region "Public Member Declarations"
    ''' <summary>
    ''' Options at this level; this is Nothing when the XML has no option elements, so every method
    ''' that walks it checks for Nothing first.
    ''' </summary>
    Private optionField As [Option]()
    Private optiongroupField As OptionGroup()

    <XmlElement("option")> _
    Public Property [option]() As [Option]()
        Get
            Return optionField
        End Get
        Set(ByVal value As [Option]())
            optionField = value
        End Set
    End Property

    <XmlElement("optiongroup")> _
    Public Property optiongroup() As OptionGroup()
        Get
            Return optiongroupField
        End Get
        Set(ByVal value As OptionGroup())
            optiongroupField = value
        End Set
    End Property
#End Region


    Public Function Clone() As PropertyOptions
        ' Deep copy made by serializing to XML text and reading it back, so the copy shares no
        ' objects with this instance.
        Return PropertyOptions.GetFromString(PropertyOptions.SaveToXMLstring(Me))
    End Function

    ''' <summary>
    ''' Removes groups by a path of names. A one-element path drops every group with that name at
    ''' this level, and a longer path descends into each group named by the first element. Example:
    ''' {"a","b"} leaves the top array as it is and removes the groups named "b" inside every group
    ''' named "a".
    ''' </summary>
    Public Shared Sub RemoveOptionGroup(ByVal path() As String, ByRef currOptionGroups() As OptionGroup)
        If currOptionGroups Is Nothing Then
            Return
        End If

        Dim newoptiongrp As New Collections.ArrayList
        For Each ogroup As OptionGroup In currOptionGroups
            If path.Length = 1 Then
                If Not ogroup.name = path(0) Then
                    newoptiongrp.Add(ogroup)
                Else
                    'don't add it, remove it
                End If
            Else
                If ogroup.name = path(0) Then
                    Dim parr As New Collections.ArrayList(path)
                    parr.RemoveAt(0)
                    ' ogroup.optiongroup is a property passed ByRef, so VB copies it in and then
                    ' writes the possibly rebuilt array back through the setter after the call.
                    RemoveOptionGroup(CType(parr.ToArray(GetType(String)), String()), ogroup.optiongroup)
                End If
            End If
        Next
        ' Only the last level of the path rebuilds the array; if every group matched, the result
        ' is an empty array, not Nothing.
        If path.Length = 1 Then
            currOptionGroups = CType(newoptiongrp.ToArray(GetType(OptionGroup)), OptionGroup())
        End If
    End Sub


    Public Shared Function GetFromXML(ByVal path As System.IO.FileInfo) As PropertyOptions
        Dim serializer As New XmlSerializer(GetType(PropertyOptions))
        Dim rpageoption As PropertyOptions = Nothing
        Dim reader As System.IO.StreamReader = Nothing
        Try
            reader = New StreamReader(path.FullName)
            rpageoption = CType(serializer.Deserialize(reader), PropertyOptions)
        Finally
            ' The reader is closed even when deserialization throws, and the exception still
            ' reaches the caller.
            If Not IsNothing(reader) Then
                reader.Close()
            End If
            reader = Nothing
        End Try
        Return rpageoption
    End Function

    Public Shared Function GetFromString(ByVal str As String) As PropertyOptions
        Dim serializer As New XmlSerializer(GetType(PropertyOptions))
        Dim reader As StringReader = New StringReader(str)
        ' Text that is not a valid PropertyOptions document makes Deserialize throw.
        Dim thisPageOption As PropertyOptions = CType(serializer.Deserialize(reader), PropertyOptions)
        reader.Close()
        Return thisPageOption
    End Function

    Public Shared Function SaveToXML(ByVal path As String, ByVal myPage As PropertyOptions) As Boolean
        ' A clone is serialized instead of myPage itself; True is returned on every path that does
        ' not throw.
        Dim serializationcopy As PropertyOptions = myPage.Clone()
        Dim _pagetype As Type = GetType(PropertyOptions)
        Dim serializer As XmlSerializer  'serializer for entire page
        serializer = New XmlSerializer(_pagetype)
        Dim writer As New StreamWriter(path)
        serializer.Serialize(writer, serializationcopy)
        writer.Close()
        Return True
    End Function

    Public Shared Function SaveToXMLstring(ByVal myPage As PropertyOptions) As String
        Dim _pagetype As Type = GetType(PropertyOptions)
        Dim serializer As XmlSerializer  'serializer for entire page
        serializer = New XmlSerializer(_pagetype)
        Dim sWriter As New System.IO.StringWriter()
        ' Because the text comes from a StringWriter, its XML declaration names utf-16.
        serializer.Serialize(sWriter, myPage)
        Dim result As String = sWriter.ToString
        sWriter.Close()
        Return result
    End Function

    ''' <summary>
    ''' Merges a PropertyTable into this tree. Nested PropertyTable values become option groups and
    ''' other properties become options, each matched by name against existing entries. Matching
    ''' entries are updated in place, new ones are appended, and entries with no matching property
    ''' are kept.
    ''' </summary>
    Public Sub UpdatePropertyOptions(ByVal pt As PropertyTable)
        Dim newoption As ArrayList
        Dim newoptiongrp As ArrayList

        ' The working lists start from the current arrays, so nothing already stored is dropped.
        If (IsNothing([option])) Then
            newoption = New ArrayList
        Else
            newoption = New ArrayList([option])
        End If
        If (IsNothing(optiongroup)) Then
            newoptiongrp = New ArrayList
        Else
            newoptiongrp = New ArrayList(optiongroup)
        End If

        Dim prop As PropertySpec
        For Each prop In pt.Properties
            If TypeOf (prop.Value) Is PropertyTable Then
                AddOrUpdateTableToGroup(prop, newoptiongrp, "")
            Else
                AddOrUpdatePropertyToOption(prop, newoption, "")
            End If
        Next
        ' Arrays are replaced only when the lists are not empty, so an empty table leaves Nothing
        ' arrays as Nothing.
        If newoption.Count > 0 Then
            Dim opts(newoption.Count - 1) As [Option]
            For i As Integer = 0 To newoption.Count - 1
                opts(i) = CType(newoption(i), [Option])
            Next
            [option] = opts
        End If
        If newoptiongrp.Count > 0 Then
            Dim opts(newoptiongrp.Count - 1) As OptionGroup
            For i As Integer = 0 To newoptiongrp.Count - 1
                opts(i) = CType(newoptiongrp(i), OptionGroup)
            Next
            optiongroup = opts
        End If
    End Sub

    ''' <summary>
    ''' Linear search that returns the first entry whose name matches, or Nothing; the group version
    ''' below works the same way.
    ''' </summary>
    Private Function GetNamedOption(ByVal pname As String, ByVal lst As ArrayList) As [Option]
        For Each obj As Object In lst
            Dim opt As [Option] = CType(obj, [Option])
            If pname = opt.name Then
                Return opt
            End If
        Next
        Return Nothing
    End Function

    Private Function GetNamedOptionGroup(ByVal pname As String, ByVal lst As ArrayList) As OptionGroup
        For Each obj As Object In lst
            Dim opt As OptionGroup = CType(obj, OptionGroup)
            If pname = opt.name Then
                Return opt
            End If
        Next
        Return Nothing
    End Function

    Private Sub AddOrUpdatePropertyToOption(ByVal ps As PropertySpec, ByRef lst As ArrayList, ByVal optionPath As String)
        Dim opt As [Option] = GetNamedOption(ps.Name, lst)
        If IsNothing(opt) Then
            opt = New [Option]
            opt.name = ps.Name
            lst.Add(opt)
        End If
        If Not optionPath = "" Then
            optionPath &= "/"
        End If
        optionPath &= opt.name
        opt.converter = ps.ConverterTypeName
        opt.valuedescriptor = ps.ValueDescriptor
        ' Any TypeName that is not a String is stored through ToString, and an empty result falls
        ' back to System.String.
        If TypeOf ps.TypeName Is String Then
            opt.datatype = ps.TypeName
        Else
            opt.datatype = ps.TypeName.ToString()
        End If
        If IsNothing(opt.datatype) OrElse opt.datatype = "" Then
            opt.datatype = GetType(String).FullName
        End If
        If Not IsNothing(ps.DefaultValue) Then

            ' Default and value are stored after passing through GetRealFromDisplayValue with the
            ' option's value descriptor; AddOptionToTable applies GetDisplayFromRealValue when
            ' reading them back.
            opt.defaultvalue = CAF.GetRealFromDisplayValue(ps.DefaultValue.ToString(), opt.valuedescriptor)

        End If
        opt.description = ps.Description
        opt.displayname = ps.DisplayName
        ' An unset order, read-only flag, default or value leaves the old field as it was;
        ' description, display name and feature are always overwritten.
        If Not IsNothing(ps.PropertyOrder) Then
            opt.displayorder = ps.PropertyOrder.ToString()
        End If

        opt.feature = ps.FeatureKey
        If Not IsNothing(ps.ReadOnlyProperty) Then
            opt.readonly = ps.ReadOnlyProperty.ToString()
        End If
        If Not IsNothing(ps.Value) Then
            opt.value = CAF.GetRealFromDisplayValue(ps.Value.ToString(), opt.valuedescriptor)
        End If

    End Sub
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    'This function adds an optiongroup to lst;  currOptionGroup
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Private Sub AddOrUpdateTableToGroup(ByVal prop As PropertySpec, ByRef lst As ArrayList, ByVal optionPath As String)
        ' Groups are matched by name just like options, and the group's children are merged by
        ' recursion into copies of its own arrays.
        Dim ogrp As OptionGroup = GetNamedOptionGroup(prop.Name, lst)
        If IsNothing(ogrp) Then
            ogrp = New OptionGroup
            ogrp.name = prop.Name
            lst.Add(ogrp)
        End If
        If Not optionPath = "" Then
            optionPath &= "/"
        End If
        optionPath &= ogrp.name
        ogrp.description = prop.Description
        ogrp.displayname = prop.DisplayName
        If Not IsNothing(prop.PropertyOrder) Then
            ogrp.displayorder = prop.PropertyOrder.ToString()
        End If
        ogrp.feature = prop.FeatureKey
        Dim newoption As ArrayList
        Dim newoptiongrp As ArrayList
        If IsNothing(ogrp.option) Then
            newoption = New ArrayList
        Else
            newoption = New ArrayList(ogrp.option)
        End If
        If IsNothing(ogrp.optiongroup) Then
            newoptiongrp = New ArrayList
        Else
            newoptiongrp = New ArrayList(ogrp.optiongroup)
        End If

        Dim pt As PropertyTable
        pt = CType(prop.Value, PropertyTable)
        Dim aprop As PropertySpec
        For Each aprop In pt.Properties
            If TypeOf (aprop.Value) Is PropertyTable Then
                ' Nested tables recurse with the extended path, so groups can nest to any depth.
                AddOrUpdateTableToGroup(aprop, newoptiongrp, optionPath)
            Else
                AddOrUpdatePropertyToOption(aprop, newoption, optionPath)
            End If
        Next

        If newoption.Count > 0 Then
            Dim opts(newoption.Count - 1) As [Option]
            For i As Integer = 0 To newoption.Count - 1
                opts(i) = CType(newoption(i), [Option])
            Next
            ogrp.option = opts
        End If
        If newoptiongrp.Count > 0 Then
            Dim opts(newoptiongrp.Count - 1) As OptionGroup
            For i As Integer = 0 To newoptiongrp.Count - 1
                opts(i) = CType(newoptiongrp(i), OptionGroup)
            Next
            ogrp.optiongroup = opts
        End If
    End Sub

    ''' <summary>
    ''' Builds a new PropertyTable from the tree. Any option or group whose name is in filterList is
    ''' skipped at every depth, and skipping a group also hides all its children.
    ''' </summary>
    Public Function GetPropertyTable(Optional ByVal filterList As System.Collections.ArrayList = Nothing) As PropertyTable
        Dim pt As New PropertyTable
        If Not IsNothing([option]) Then
            For Each opt As [Option] In [option]
                If IsNothing(filterList) OrElse Not filterList.Contains(opt.name) Then
                    AddOptionToTable(opt, pt, "")
                End If
            Next
        End If
        If Not IsNothing(optiongroup) Then
            For Each optgrp As OptionGroup In optiongroup
                If IsNothing(filterList) OrElse Not filterList.Contains(optgrp.name) Then
                    AddGroupToTable(optgrp, pt, "", filterList)
                End If
            Next
        End If
        Return pt
    End Function

    Private Sub AddOptionToTable(ByVal opt As [Option], ByRef pt As PropertyTable, ByVal optionPath As String)

        If IsNothing(opt) Then Exit Sub
        'Grab the option raw data
        Dim pcname As String = opt.name
        'check option path
        If optionPath <> "" Then
            optionPath &= "/"
        End If
        optionPath &= pcname

        Dim converter As String = opt.converter
        Dim ps As PropertySpec
        Dim ptype As String = opt.datatype
        ' A missing datatype falls back to System.String, the same default used when saving.
        If IsNothing(ptype) OrElse ptype = "" Then
            ptype = GetType(String).FullName
        End If
        Dim pdefault As Object = opt.defaultvalue
        Dim pdescrip As String = opt.description
        Dim pdisplayname As String = opt.displayname
        Dim porder As String = opt.displayorder
        Dim pfeaturekey As String = opt.feature
        Dim preadonly As String = opt.readonly
        Dim pvalue As Object = opt.value

        'if valuedescriptor is declared, then type is string and converter is PropertySpecDropDownListConverter
        Dim valdesc As ValueDescriptor = opt.valuedescriptor
        ' A value descriptor overrides the stored type and converter: the property becomes a
        ' string edited through PropertySpecDropDownListConverter.
        If Not IsNothing(valdesc) Then
            ptype = GetType(String).FullName
            converter = GetType(PropertySpecDropDownListConverter).FullName
        End If
        ' UInt32 options need real UInt32 objects rather than strings, so both the default and the
        ' value must be present and parse here.
        If ptype.ToLower = GetType(UInt32).FullName.ToLower Then
            pdefault = UInt32.Parse(pdefault.ToString())
            pvalue = UInt32.Parse(pvalue.ToString())
        End If

        If IsNothing(porder) OrElse porder = "" Then
            ps = New PropertySpec(pcname, ptype, "", pdescrip, pdefault, pvalue, Nothing, converter, pfeaturekey)
        Else
            ' Val reads the leading number of the text, so "3" and "3x" both give 3 and text with
            ' no digits gives 0; a negative order such as "-1" hides the property.
            Dim pOrderVal As Integer = CInt(Val(opt.displayorder))
            ps = New PropertySpec(pcname, ptype, "", pdescrip, pdefault, pvalue, Nothing, converter, pOrderVal, pfeaturekey)
            If pOrderVal < 0 Then
                ps.Browsable = False
            End If
        End If
        'Now we override the default value(pdefault) Value(pvalue) and valuelist s
        If Not IsNothing(valdesc) Then
            If Not IsNothing(ps.DefaultValue) Then
                ' Stored values are mapped to display text before the drop-down list is built.
                ps.DefaultValue = CAF.GetDisplayFromRealValue(ps.DefaultValue.ToString(), valdesc)
            End If
            If Not IsNothing(ps.Value) Then
                ps.Value = CAF.GetDisplayFromRealValue(ps.Value.ToString(), valdesc)
            End If
            ps.ValueDescriptor = valdesc
            Dim vallist As New ArrayList
            Dim toolTipText As String

            ' For a ValueList, every item's display name goes into the list, and a value whose
            ' text equals an item's value is replaced by that item's display name.
            If TypeOf (valdesc.Item) Is ValueList Then
                Dim vals() As OptnListItem = CType(valdesc.Item, ValueList).optionitem
                For Each valitem As OptnListItem In vals
                    Dim valstr As String = valitem.value
                    If valstr = CType((ps.Value), String) Then
                        ps.Value = valitem.displayname
                    End If
                    toolTipText = valitem.description
                    vallist.Add(valitem.displayname)
                Next
            Else
                ' A ValueRange adds no entries, so the list assigned below stays empty.
                Dim myvalANDdesc As ValueRange = CType(valdesc.Item, ValueRange)
                Dim _max, _min As Double
                _min = myvalANDdesc.min
                _max = myvalANDdesc.max
                toolTipText = myvalANDdesc.description

            End If
            ps.ValueList = vallist

        End If
        ps.DisplayName = pdisplayname
        If Not IsNothing(ps) Then
            pt.Add(ps)
        End If

    End Sub

    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''\
    '''	' This method add groups to the table
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''\
    Private Sub AddGroupToTable(ByVal optgrp As OptionGroup, ByRef pt As PropertyTable, ByVal optionPath As String, Optional ByVal filterList As System.Collections.ArrayList = Nothing)
        ' Each group becomes a single PropertySpec of type PropertyTable, built with a new inner
        ' table and PropertyBagTypeConverter; a missing displayorder gives order 0.
        If IsNothing(optgrp) Then Exit Sub
        Dim pname As String = optgrp.name
        Dim pdescrip As String = optgrp.description
        Dim pdisplayname As String = optgrp.displayname
        Dim porder As Integer = 0
        If Not IsNothing(optgrp.displayorder) Then
            porder = CInt(Val(optgrp.displayorder))
        End If
        Dim pfeaturekey As String = optgrp.feature

        'Check option path
        If optionPath <> "" Then
            optionPath &= "/"
        End If
        optionPath &= pname
        Dim pinnertable As New PropertyTable
        Dim ps As PropertySpec = Nothing
        ps = New PropertySpec(pname, GetType(PropertyTable), "", pdescrip, pinnertable, Nothing, "", GetType(PropertyBagTypeConverter))
        ps.DisplayName = pdisplayname
        ps.PropertyOrder = porder
        ' The spec is added first, and the inner table that was handed to its constructor is
        ' filled afterwards with the group's options and subgroups.
        pt.Add(ps)
        'add options inside this OptionGroup

        If Not IsNothing(optgrp.option) Then
            For Each opt As [Option] In optgrp.option
                If IsNothing(filterList) OrElse Not filterList.Contains(opt.name) Then
                    AddOptionToTable(opt, pinnertable, optionPath)
                End If
            Next
        End If
        'add option groups inside this OptionGroup
        If Not IsNothing(optgrp.optiongroup) Then
            For Each ogrp As OptionGroup In optgrp.optiongroup
                If IsNothing(filterList) OrElse Not filterList.Contains(ogrp.name) Then
                    AddGroupToTable(ogrp, pinnertable, optionPath, filterList)
                End If
            Next
        End If
    End Sub

End Class
