' Provides the shared base for the tag binder panels of a binding wizard. Each instance is tied to
' one tree node and edits the compositor named after that node inside a ComponentDefinition,
' creating a default compositor when the node has none. Edits go through the attribute and
' passthrough setters: each compares with the stored value, writes or removes it, and raises the
' wizard singleton's CbfIsDirty and PassthroughsHaveChanged flags. SaveBindings runs when the
' panel loses focus to anything other than Cancel or Help; it raises the passthrough-changed event
' once and clears that flag. Query helpers read and write the compositor's join queries from
' schema foreign keys. The populate routines fill combo and list boxes from linked table
' definitions or from button elements parsed out of a markup template file.
Imports GalvaVik.Designer
Imports GalvaVik.Designer.Cdf
Imports GalvaVik.Designer.Cdf.Constants
Imports GalvaVik.Designer.Definition
Imports GalvaVik.Designer.SchemaManagement
Imports BaseClasses.Utils
Imports ListItem = System.Web.UI.WebControls.ListItem
Imports GalvaVik.Designer.Cdf.ComponentDefinitionTypes
Imports GalvaVik.Designer.ImlParser

Namespace DesignerUI
    Partial Friend Class TagBinderBase

        ''' <summary>
        ''' Every instance returns the same shared wizard, so CbfIsDirty and PassthroughsHaveChanged
        ''' set by one binder are seen by every other binder and by the wizard itself.
        ''' </summary>
        Friend ReadOnly Property Binder() As BindingWizard
            Get
                Return BindingWizard.Instance
            End Get
        End Property

        ''' <summary>
        ''' Sentinel for the placeholder entry. A table or field value equal to it counts as no
        ''' selection in the populate routines and in SetTableDef and SetColumnDef.
        ''' </summary>
        Friend Const PleaseSelectValue As String = ""
        ''' <summary>
        ''' Position where PopulateDropDownList and PopulateButtonList insert the placeholder entry,
        ''' which makes it the first choice shown.
        ''' </summary>
        Friend Const PleaseSelectIndex As Integer = 0
        Friend Const NoButtonsAvailableValue As String = ""
        ''' <summary>
        ''' Key under which GetControl stores an element's prefixed tag name, and the key that the
        ''' button selection criteria and PopulateButtonList match on.
        ''' </summary>
        Friend Const ImlControlPrefixedName As String = "PrefixedName"

#Region "Tag CDF handling"
        ''' <summary>
        ''' Set only by the constructor. Every attribute and passthrough method checks that
        ''' CurrentCompositorName exists in this definition before touching CurrentCompositor.
        ''' </summary>
        Private _componentDef As ComponentDefinition
        Friend ReadOnly Property ComponentDef() As ComponentDefinition
            Get
                Return _componentDef
            End Get
        End Property


        ''' <summary>
        ''' Stays Nothing when the constructor received PleaseSelectValue as componentType or when
        ''' both default creations failed. UpdateCbfForInsideControlAndInsideItemTemplate then does
        ''' nothing.
        ''' </summary>
        Private _currentCompositor As ComponentAttributeGroup
        Friend Property CurrentCompositor() As ComponentAttributeGroup
            Get
                Return _currentCompositor
            End Get
            Set(ByVal value As ComponentAttributeGroup)
                _currentCompositor = value
            End Set
        End Property

        ''' <summary>
        ''' Taken from the node's Text and used as the key for every lookup in ComponentDef. If the
        ''' compositor is later renamed in the definition, the existence checks fail and the getters
        ''' return empty.
        ''' </summary>
        Private _currentCompositorName As String
        Friend ReadOnly Property CurrentCompositorName() As String
            Get
                Return _currentCompositorName
            End Get
        End Property

        Private _node As BinderTreeNode
        Friend ReadOnly Property Node() As BinderTreeNode
            Get
                Return _node
            End Get
        End Property
#End Region

#Region "Parent Compositors"

        ''' <summary>
        ''' Resolved once in the constructor by GetParentCompositor and not refreshed afterwards.
        ''' </summary>
        Private _parentCompositor As ComponentAttributeGroup
        Friend ReadOnly Property ParentCompositor() As ComponentAttributeGroup
            Get
                Return _parentCompositor
            End Get
        End Property

#End Region

#Region "TableDefinition"

        ''' <summary>
        ''' Set through SetTableDef. Changing it does not reset the cached CurrentQueryDef or
        ''' CurrentColumnDef.
        ''' </summary>
        Private _currentTableDef As XmlTableDefinition
        Friend Property CurrentTableDef() As XmlTableDefinition
            Get
                Return _currentTableDef
            End Get
            Set(ByVal value As XmlTableDefinition)
                _currentTableDef = value
            End Set
        End Property

        ''' <summary>
        ''' Set through SetColumnDef, which looks the field up in CurrentTableDef, so the table has
        ''' to be set first.
        ''' </summary>
        Private _currentColumnDef As ColumnDefinition
        Protected Property CurrentColumnDef() As ColumnDefinition
            Get
                Return _currentColumnDef
            End Get
            Set(ByVal value As ColumnDefinition)
                _currentColumnDef = value
            End Set
        End Property

        Private _currentQueryDef As QueryDefinition
        Friend Property CurrentQueryDef() As QueryDefinition
            Get
                ' Built on first read and then cached. For a virtual table the query definition is
                ' parsed from the table's stored XML string; for any other table it is taken from
                ' the current compositor. With no CurrentTableDef the field stays Nothing and the
                ' lookup is retried on the next read. Assigning Nothing forces a rebuild.
                If _currentQueryDef Is Nothing Then
                    If CurrentTableDef IsNot Nothing Then
                        If CurrentTableDef.Type = TABLETYPES.VIRTUAL Then
                            _currentQueryDef = Tbf.TableDefinitionRoutines.GetQueryDefinitionFromXmlStr(CurrentTableDef.GetQueryDefinition)
                        Else
                            _currentQueryDef = CurrentCompositor.GetQueryDefinition()
                        End If
                    End If
                End If
                Return _currentQueryDef
            End Get
            Set(ByVal value As QueryDefinition)
                _currentQueryDef = value
            End Set
        End Property

#End Region


#Region "Constructor"
        ''' <summary>
        ''' Builds only the designer controls. The other constructor calls this first so the
        ''' controls exist before any binding state is loaded.
        ''' </summary>
        Friend Sub New()
            MyBase.New()

            'This call is required by the Windows Form Designer.
            InitializeComponent()

            'Add any initialization after the InitializeComponent() call'

        End Sub

        ''' <summary>
        ''' Ties the panel to a tree node and loads the compositor named after the node's text. If
        ''' none exists it creates one, with componentType choosing the default compositor kind.
        ''' </summary>
        Friend Sub New(ByVal node As BinderTreeNode, ByRef cbf As ComponentDefinition, ByVal componentType As String)
            MyClass.New()
            _node = node
            _componentDef = cbf
            _currentCompositorName = node.Text
            ' ComponentDef has to be assigned before this call, because GetParentCompositor checks
            ' candidate names against it.
            _parentCompositor = GetParentCompositor(Me.Node)

            ' When componentType is PleaseSelectValue, no compositor is fetched or created, so
            ' CurrentCompositor stays Nothing.
            If componentType <> PleaseSelectValue Then
                _currentCompositorName = node.Text
                If cbf.IsCompositorExisting(CurrentCompositorName) Then
                    _currentCompositor = cbf.GetCompositor(CurrentCompositorName, False)
                Else
                    ' Since this compositor doesn't exist, create a compositor with default values
                    ' Try creating the component with the componentType first
                    ' If we get an error, try creating a FieldValue control
                    ' If we get another error, then we leave CurrentCompositor set to nothing
                    Try
                        _currentCompositor = BinderUtils.CreateDefaultCompositor(CurrentCompositorName, componentType, Binder.GetDeviceSize)
                    Catch ex1 As Exception
                        _currentCompositor = Nothing
                    End Try
                    If _currentCompositor Is Nothing Then
                        Try
                            _currentCompositor = BinderUtils.CreateDefaultCompositor(CurrentCompositorName, "FieldValue", Binder.GetDeviceSize)
                        Catch ex2 As Exception
                            ' Nothing more we can do
                        End Try
                    End If

                    ' Only a compositor that was actually created gets registered. The node-bound
                    ' event below is raised either way, so listeners can receive a node whose
                    ' compositor is still missing.
                    If _currentCompositor IsNot Nothing Then
                        cbf.AddCompositor(CurrentCompositorName, _currentCompositor)
                    End If
                    Dim bindingArgs As New BinderTreeNodeArgs(Me.Node)
                    Binder.OnNodeBound(Me, bindingArgs)
                End If
            End If

            'this doesn't hurt if component is Header/Footer; cbf won't have inside... attributes
            UpdateCbfForInsideControlAndInsideItemTemplate()
        End Sub

#End Region

#Region "Save bindings"
        ''' <summary>
        ''' Runs when the panel loses focus (see TagBinderBase_Leave). The base version does not use
        ''' deviceSize; it only refreshes the inside-control attributes and reports passthrough
        ''' changes.
        ''' </summary>
        Friend Overridable Sub SaveBindings(ByVal deviceSize As Constants.DeviceSizeEnum)

            ' This may itself change InsideControl or InsideItemTemplate through SetAttribute,
            ' which raises CbfIsDirty but not PassthroughsHaveChanged.
            UpdateCbfForInsideControlAndInsideItemTemplate()

            ' The flag lives on the shared wizard and is set by any passthrough setter or by
            ' RemovePassthrough. The event fires once per save, and clearing the flag means the
            ' next save fires only after new changes.
            If Me.Binder.PassthroughsHaveChanged Then
                'changed past through, raise component attributes changed event
                Dim bindingArgs As New BinderTreeNodeArgs(Me.Node)
                Me.Binder.OnComponentPassthroughAttributesChanged(Me, bindingArgs)
                Me.Binder.PassthroughsHaveChanged = False
            End If 'changed past through, raise component attributes changed event
        End Sub


#End Region

#Region "Create and Popuate default values for TagBinder controls"

        ''' <summary>
        ''' Builds a default compositor for the wizard's current device size, registers it under
        ''' compositorName, raises the node-bound event and returns the new group for the caller to
        ''' fill. Unlike the constructor there is no fallback type, so a creation failure propagates
        ''' to the caller.
        ''' </summary>
        Protected Function CreateCompositor(ByVal compositorName As String, ByVal compositorType As String) As ComponentAttributeGroup
            Dim newCompositor As ComponentAttributeGroup = BinderUtils.CreateDefaultCompositor(compositorName, compositorType, Me.Binder.GetDeviceSize())

            Me.ComponentDef.AddCompositor(compositorName, newCompositor)

            Dim bindingArgs As New BinderTreeNodeArgs(Me.Node)
            Me.Binder.OnNodeBound(Me, bindingArgs)

            Return newCompositor
        End Function
#End Region

#Region "Query Abstraction"
        ''' <summary>
        ''' Reads only the first query on the compositor: the Prefix entry of its RightQueryContent
        ''' table. Returns empty when the compositor is missing or a cast fails. When there is no
        ''' query or a key is absent, the function reaches its end and returns Nothing, which the
        ''' callers' = "" comparisons treat the same as empty.
        ''' </summary>
        Private Function GetQueryRightControlName() As String
            ' Returns the control name of the right table.
            ' If a query does not exist, return neighter control name.

            If Not Me.ComponentDef.IsCompositorExisting(Me.CurrentCompositorName) Then
                Return ""
            End If

            Try
                Dim aQuerys As ArrayList = Me.CurrentCompositor.GetQuerys()
                If Not IsNothing(aQuerys) AndAlso aQuerys.Count > 0 Then
                    Dim aQuery As Hashtable = CType(aQuerys(0), Hashtable)
                    If aQuery.Contains("RightQueryContent") Then
                        Dim rightQueryContentItems As Hashtable = CType(aQuery("RightQueryContent"), Hashtable)
                        If rightQueryContentItems.Contains("Prefix") Then
                            Return rightQueryContentItems("Prefix").ToString
                        End If
                    End If
                End If
            Catch ex As Exception
                Return ""
            End Try
        End Function

        ''' <summary>
        ''' Takes ForeignKeyName from the first query only. Returns empty when the compositor is
        ''' missing or a cast fails, and Nothing when there is no query or no such key.
        ''' </summary>
        Private Function GetQueryForeignKey() As String
            ' Returns the foreign key setting.

            If Not Me.ComponentDef.IsCompositorExisting(Me.CurrentCompositorName) Then
                Return ""
            End If

            Try
                Dim aQuerys As ArrayList = Me.CurrentCompositor.GetQuerys()
                If Not IsNothing(aQuerys) AndAlso aQuerys.Count > 0 Then
                    Dim aQuery As Hashtable = CType(aQuerys(0), Hashtable)
                    If aQuery.Contains("ForeignKeyName") Then
                        Return aQuery("ForeignKeyName").ToString
                    End If
                End If
            Catch ex As Exception
                Return ""
            End Try
        End Function
        ''' <summary>
        ''' Same lookup as GetQueryRightControlName, plus an explicit check for a Prefix entry that
        ''' is present but holds Nothing; that case also yields empty.
        ''' </summary>
        Private Function GetQueryControlName() As String
            ' Returns the control name of neighter table.
            ' If a query does not exist, return empty string.

            If Not Me.ComponentDef.IsCompositorExisting(Me.CurrentCompositorName) Then
                Return ""
            End If

            Try
                Dim aQuerys As ArrayList = Me.CurrentCompositor.GetQuerys()
                If Not IsNothing(aQuerys) AndAlso aQuerys.Count > 0 Then
                    Dim aQuery As Hashtable = CType(aQuerys(0), Hashtable)
                    If aQuery.Contains("RightQueryContent") Then
                        Dim rightQueryContentItems As Hashtable = CType(aQuery("RightQueryContent"), Hashtable)
                        If rightQueryContentItems.Contains("Prefix") Then
                            If rightQueryContentItems("Prefix") Is Nothing Then
                                Return ""
                            Else
                                Return rightQueryContentItems("Prefix").ToString
                            End If
                        End If
                    End If
                End If
            Catch ex As Exception
                Return ""
            End Try
        End Function

        ''' <summary>
        ''' Returns the first query's foreign key name when that key is defined on the compositor's
        ''' own Table and every stored query joins through one of its columns; otherwise returns
        ''' empty.
        ''' </summary>
        Friend Function GetQueryParentIdField() As String
            ' Returns the foreign key setting.

            Dim strForeignKey As String = Me.GetQueryForeignKey
            If strForeignKey = "" Then Return ""

            ' If there is only one query, the field that contains the keys must be "searched" most often in the code.
            ' --------------------------------------------------------------------------------------------------------
            Dim strRightControl As String = Me.GetQueryRightControlName()
            ' A missing right-side prefix, or a compositor without a Table attribute, means there
            ' is no parent relationship to report.
            If strRightControl = "" Then Return ""
            If Not Me.CurrentCompositor.IsAttributePresent("Table") Then Return ""

            Dim strParentTableName As String = Me.CurrentCompositor.GetAttribute("Table", Nothing)

            ' Both tests are evaluated. An attribute that is present but blank stops the lookup
            ' with an exception rather than an empty result.
            If strParentTableName = "" Or strParentTableName = Nothing Then
                Throw New Exception("Table name is undefined.")
            End If

            Dim sm As SchemaManager = Common.SchemaMgr
            Dim childXmlTableDef As XmlTableDefinition = sm.GetCurrentlyLinkedTableDefinition(strParentTableName)
            Dim parentXmlTableDef As XmlTableDefinition = sm.GetCurrentlyLinkedTableDefinition(strParentTableName)
            If IsNothing(parentXmlTableDef) Then Return ""
            Dim fkChildKeys As ForeignKey = parentXmlTableDef.GetForeignKey(Me.GetQueryForeignKey())
            If IsNothing(fkChildKeys) Then Return ""

            ' Each query has to match at least one key column: its left Suffix must equal the
            ' column Name and its right Suffix the column ParentName. Example: key columns
            ' CustId→Id with one query suffixed (CustId, Id) passes; adding a second query
            ' suffixed (RegionId, Id) makes the whole result empty. Each query is expected to
            ' carry both LeftQueryContent and RightQueryContent tables.
            Dim aQuerys As ArrayList = Me.CurrentCompositor.GetQuerys()
            For Each aQuery As Hashtable In aQuerys
                Dim blnMatch As Boolean = False

                For Each fkColumn As ForeignKeyColumn In fkChildKeys.Columns
                    Dim leftQueryContentItems As Hashtable = CType(aQuery("LeftQueryContent"), Hashtable)
                    Dim rightQueryContentItems As Hashtable = CType(aQuery("RightQueryContent"), Hashtable)
                    If (leftQueryContentItems("Suffix") IsNot Nothing) AndAlso _
                       (fkColumn.Name = leftQueryContentItems("Suffix").ToString) AndAlso _
                       (rightQueryContentItems("Suffix") IsNot Nothing) AndAlso _
                       (fkColumn.ParentName = rightQueryContentItems("Suffix").ToString) Then
                        blnMatch = True
                    End If
                Next

                If blnMatch = False Then
                    Return ""
                End If
            Next
            Return Me.GetQueryForeignKey()
        End Function
        ''' <summary>
        ''' Returns the foreign key name only when three conditions hold: GetQueryParentIdField
        ''' rejected it, the right-side control has its own Table attribute, and the compositor's
        ''' table is linked and not virtual. Because of the parent check, at most one of
        ''' GetQueryParentIdField and GetQueryChildIdField is non-empty for a compositor.
        ''' </summary>
        Friend Function GetQueryChildIdField() As String
            ' Returns the child host key (!!!!!that contains foreign keys!!!!!)

            Dim strForeignKey As String = Me.GetQueryForeignKey
            If strForeignKey = "" Then Return ""
            ' A query relationship implies the tables are defined.
            ' If the value comes back as "blank", they the neighter "child key" nor "child foreign key" will be gneerated.
            If Not Me.CurrentCompositor.IsAttributePresent("Table") Then Return ""

            Dim strChildControl As String = Me.GetQueryRightControlName
            If strChildControl = "" Then Return ""
            ' The right-side prefix is looked up as a compositor name in ComponentDef and must
            ' carry a Table attribute there.
            If Not Me.ComponentDef.IsCompositorAttributeExisting(strChildControl, "Table") Then Return ""

            If Me.GetQueryParentIdField = "" Then
                Dim sm As SchemaManager = Common.SchemaMgr
                Dim strParentTableName As String = Me.CurrentCompositor.GetAttribute("Table", Nothing)
                Dim parentXmlTableDef As XmlTableDefinition = sm.GetCurrentlyLinkedTableDefinition(strParentTableName)
                If parentXmlTableDef Is Nothing OrElse parentXmlTableDef.Type = TABLETYPES.VIRTUAL Then Return ""
                Return Me.GetQueryForeignKey()
            Else
                Return ""
            End If
        End Function

        ''' <summary>
        ''' Gated on GetQueryParentIdField, then returns the first query's right-side prefix.
        ''' GetQueryChildControlName returns the same prefix under the child gate, and since the two
        ''' gates exclude each other, only one of these functions yields a name.
        ''' </summary>
        Friend Function GetQueryParentControlName() As String
            'purpose: return the name of either table in the query

            'if a query does not exist, return neighter control name
            If Me.GetQueryParentIdField() = "" Then Return ""

            Dim strRetVal As String
            strRetVal = Me.GetQueryControlName()
            Return strRetVal

        End Function

        ''' <summary>
        ''' Same prefix as GetQueryParentControlName, but gated on GetQueryChildIdField instead.
        ''' </summary>
        Friend Function GetQueryChildControlName() As String
            'purpose: return the name of either table in the query

            'if a query does not exist, return neighter control name
            If Me.GetQueryChildIdField() = "" Then Return ""

            Dim strRetVal As String
            strRetVal = Me.GetQueryControlName()
            Return strRetVal

        End Function
        ''' <summary>
        ''' Clears the queries of CurrentCompositor, which has to be set; no existence check is made
        ''' against ComponentDef here.
        ''' </summary>
        Friend Sub RemoveQuerys()
            Me.CurrentCompositor.RemoveQuerys()
        End Sub

        ''' <summary>
        ''' Adds one query per column of the foreign key named parentIdField on the compositor's
        ''' Table. Each column's Name goes with the current table and its ParentName with
        ''' parentCtrl. Example: a key with columns CustId→Id and SiteId→Site yields two queries.
        ''' The key must exist on that table, because the lookup result is enumerated directly.
        ''' </summary>
        Friend Sub AddQueryByParentControlNameAndParentIdField(ByVal parentIdField As String, ByVal parentCtrl As String)
            Dim strParentTableName As String = Me.CurrentCompositor.GetAttribute("Table", Nothing)

            Dim sm As SchemaManager = Common.SchemaMgr
            Dim parentXmlTableDef As XmlTableDefinition = sm.GetCurrentlyLinkedTableDefinition(strParentTableName)
            Dim fkChildKeys As ForeignKey = sm.GetCurrentlyLinkedTableDefinition(strParentTableName).GetForeignKey(parentIdField)
            Dim parentFkColumn As ForeignKeyColumn
            For Each parentFkColumn In fkChildKeys.Columns
                Me.CurrentCompositor.AddQuery(parentIdField, strParentTableName, parentFkColumn.Name, parentCtrl, parentFkColumn.ParentName)
            Next
        End Sub


        ''' <summary>
        ''' Mirror of the parent variant. The key named childIdField is searched across all
        ''' currently linked tables, and the first table that defines it wins. Its ParentName is
        ''' paired with the current table and its Name with childCtrl. Some linked table must define
        ''' the key, because the result is enumerated directly.
        ''' </summary>
        Friend Sub AddQueryByChildControlNameAndChildIdField(ByVal childIdField As String, ByVal childCtrl As String)
            Dim strParentTableName As String = Me.CurrentCompositor.GetAttribute("Table", Nothing)

            Dim sm As SchemaManager = Common.SchemaMgr
            Dim listXmlTableDef As List(Of XmlTableDefinition) = sm.GetCurrentlyLinkedTableDefinitions(False)
            Dim parentFkKeys As ForeignKey = Nothing
            For Each aXmlTableDef As XmlTableDefinition In listXmlTableDef
                parentFkKeys = aXmlTableDef.GetForeignKey(childIdField)
                If Not IsNothing(parentFkKeys) Then Exit For
            Next

            Dim childFkColumn As ForeignKeyColumn
            For Each childFkColumn In parentFkKeys.Columns
                Me.CurrentCompositor.AddQuery(childIdField, strParentTableName, childFkColumn.ParentName, childCtrl, childFkColumn.Name)
            Next
        End Sub
#End Region

#Region "Passthrough and Attribute abstractions"


        ''' <summary>
        ''' Reads from this panel's own definition, compositor and compositor name.
        ''' </summary>
        Friend Function GetPassthrough(ByVal attributeName As String) As String
            'purpose: returns  an attribute value; returns nothing of the attribute is not set or does not exist
            'returns: the attribute value or nothing

            Return GetPassthrough(Me.ComponentDef, Me.CurrentCompositor, Me.CurrentCompositorName, attributeName)

        End Function

        ''' <summary>
        ''' Returns the stored string value, or empty when the compositor name is not in compDef,
        ''' the property is absent, or the lookup throws. comp must be the group registered under
        ''' compName: existence is checked by name, but the value is read from comp.
        ''' </summary>
        Friend Shared Function GetPassthrough(ByVal compDef As ComponentDefinition, ByVal comp As ComponentAttributeGroup, ByVal compName As String, ByVal attributeName As String) As String
            'purpose: returns  an attribute value; returns nothing of the attribute is not set or does not exist
            'returns: the attribute value or nothing

            'temporary store for attribute value
            Dim attrValue As String

            If compDef.IsCompositorExisting(compName) Then

                Try

                    If comp.IsPropertyExists(attributeName, True) Then
                        attrValue = comp.GetProperty(attributeName, True).Value
                    Else
                        attrValue = ""
                    End If
                Catch ex As Exception
                    attrValue = ""
                End Try

            Else
                Return ""
            End If

            Return attrValue

        End Function


        ''' <summary>
        ''' Returns the whole stored value together with its type, so callers such as
        ''' SetTypedPassthrough can compare both. Nothing means a missing compositor, a missing
        ''' property or a failed lookup.
        ''' </summary>
        Friend Function GetTypedPassthrough(ByVal attributeName As String) As PassthroughValue
            Dim attrValue As PassthroughValue

            If Me.ComponentDef.IsCompositorExisting(Me.CurrentCompositorName) Then

                Try

                    If Me.CurrentCompositor.IsPropertyExists(attributeName, True) Then
                        attrValue = Me.CurrentCompositor.GetProperty(attributeName, True)
                    Else
                        attrValue = Nothing
                    End If
                Catch ex As Exception
                    attrValue = Nothing
                End Try

            Else
                Return Nothing
            End If

            Return attrValue

        End Function

        ''' <summary>
        ''' Compares against GetPassthrough, which reports a missing property as empty, so setting
        ''' an empty value on an absent property does nothing and leaves both wizard flags alone. A
        ''' changed non-empty value is created or updated, and a changed empty value removes the
        ''' property. HTMLEncode only chooses which form of
        ''' CreateOrUpdateCompositorPassthroughAttribute is called.
        ''' </summary>
        Friend Sub SetPassthrough(ByVal attributeName As String, ByVal attributeValue As String, Optional ByVal HTMLEncode As Boolean = True)
            'purpose: sets an attribute value; should not set empty strings
            '         sets component attributes changed cbf flag correctly

            If Me.ComponentDef.IsCompositorExisting(Me.CurrentCompositorName) Then

                'did the value actually change?
                If Me.GetPassthrough(attributeName) <> attributeValue Then

                    If attributeValue <> "" Then
                        If HTMLEncode Then
                            Me.ComponentDef.CreateOrUpdateCompositorPassthroughAttribute(Me.CurrentCompositorName, attributeName, attributeValue, False)
                        Else
                            Me.ComponentDef.CreateOrUpdateCompositorPassthroughAttribute(Me.CurrentCompositorName, attributeName, attributeValue, Generated.PassThroughValueType.STRING)
                        End If
                    Else
                        Me.RemovePassthrough(attributeName)
                    End If
                    'handle cbf, set cbfIsDirty flag
                    Me.Binder.CbfIsDirty = True

                    ' set flag indicating that passthrough has changed
                    Me.Binder.PassthroughsHaveChanged = True

                End If
            Else
                ' Writing to a name the definition no longer holds raises an error instead of
                ' creating the compositor.
                Throw New Exception("Compositor " & Me.CurrentCompositorName & " doesn't exist, cannot set passthrough attribute " & attributeName & "=" & attributeValue & ".")
            End If

        End Sub

        ''' <summary>
        ''' Same as SetPassthrough, except that the HTMLEncode path writes through the compositor's
        ''' own AddOrModifyProperty with a True flag instead of the definition-level update.
        ''' </summary>
        Friend Sub SetPassthroughIgnoreCase(ByVal attributeName As String, ByVal attributeValue As String, Optional ByVal HTMLEncode As Boolean = True)
            'purpose: sets an attribute value; should not set empty strings
            '         sets component attributes changed cbf flag correctly
            If Me.ComponentDef.IsCompositorExisting(Me.CurrentCompositorName) Then

                'did the value actually change?
                If Me.GetPassthrough(attributeName) <> attributeValue Then

                    If attributeValue <> "" Then
                        If HTMLEncode Then
                            Dim compAttributeGroup As ComponentAttributeGroup = Me.ComponentDef.GetCompositor(Me.CurrentCompositorName, False)
                            compAttributeGroup.AddOrModifyProperty(attributeName, attributeValue, True)
                        Else
                            Me.ComponentDef.CreateOrUpdateCompositorPassthroughAttribute(Me.CurrentCompositorName, attributeName, attributeValue, Generated.PassThroughValueType.STRING)
                        End If
                    Else
                        Me.RemovePassthrough(attributeName)
                    End If
                    'handle cbf, set cbfIsDirty flag
                    Me.Binder.CbfIsDirty = True

                    ' set flag indicating that passthrough has changed
                    Me.Binder.PassthroughsHaveChanged = True

                End If
            Else
                Throw New Exception("Compositor " & Me.CurrentCompositorName & " doesn't exist, cannot set passthrough attribute " & attributeName & "=" & attributeValue & ".")
            End If

        End Sub

        ''' <summary>
        ''' Compares both value and type with the stored PassthroughValue. Only a real change
        ''' writes, and every write or removal raises both wizard flags. The compositor must exist
        ''' even when the value is Nothing, because the existence check comes first.
        ''' </summary>
        Friend Sub SetTypedPassthrough(ByVal attributeName As String, ByVal passthroughAttributeValue As PassthroughValue)
            'purpose: sets an attribute value; should not set empty strings
            '         sets component attributes changed cbf flag correctly

            If Me.ComponentDef.IsCompositorExisting(Me.CurrentCompositorName) = False Then

                Throw New Exception("Compositor " & Me.CurrentCompositorName & " doesn't exist, cannot set passthrough attribute " & attributeName & "=" & passthroughAttributeValue.Value & "(" & passthroughAttributeValue.Type & ").")

            End If

            ' See if the passthrough value has changed. If not, we are done.
            '
            If passthroughAttributeValue Is Nothing Then Return

            Dim previousPassthroughAttributeValue As PassthroughValue = Me.GetTypedPassthrough(attributeName)

            ' An absent property set to an empty value is already in the wanted state, so nothing
            ' changes.
            If previousPassthroughAttributeValue Is Nothing AndAlso passthroughAttributeValue.Value = "" Then
                Return
            End If

            ' Example: stored ("10", STRING) and new ("10", STRING) returns here. The same text
            ' with a different Type falls through and is rewritten with the new type.
            If previousPassthroughAttributeValue IsNot Nothing AndAlso _
                previousPassthroughAttributeValue.Type = passthroughAttributeValue.Type AndAlso _
                previousPassthroughAttributeValue.Value = passthroughAttributeValue.Value Then

                ' The attribute value has not changed, so we are done.
                '
                Return
            End If

            ' A non-empty value is stored with its own type; an empty value removes the property.
            If passthroughAttributeValue IsNot Nothing AndAlso _
                passthroughAttributeValue.Value <> "" Then

                Me.ComponentDef.CreateOrUpdateCompositorPassthroughAttribute(Me.CurrentCompositorName, attributeName, passthroughAttributeValue.Value, passthroughAttributeValue.Type)
            Else
                'since the value has changed, we revise the CBF.
                '
                Me.RemovePassthrough(attributeName)
            End If

            'handle cbf, set cbfIsDirty flag
            Me.Binder.CbfIsDirty = True

            ' set flag indicating that passthrough has changed
            Me.Binder.PassthroughsHaveChanged = True
        End Sub

        ''' <summary>
        ''' Removes only a property that exists. Both wizard flags are raised only when something
        ''' was actually removed, so calling this with an absent name changes nothing.
        ''' </summary>
        Friend Sub RemovePassthrough(ByVal attributeName As String)
            If Me.ComponentDef.IsCompositorExisting(Me.CurrentCompositorName) Then
                If Me.CurrentCompositor.IsPropertyExists(attributeName, False) Then
                    Me.ComponentDef.RemoveCompositorPassthroughAttribute(Me.CurrentCompositorName, attributeName, False)
                    'handle cbf, set cbfIsDirty flag
                    Me.Binder.CbfIsDirty = True

                    ' set flag indicating that passthrough has changed
                    Me.Binder.PassthroughsHaveChanged = True
                End If
            End If
        End Sub

        ''' <summary>
        ''' Keys are gathered from the compositor's list (a copy) and removed from the compositor
        ''' afterwards. The prefix test ignores case, so
        ''' "SendEmailTo" and "sendemailfrom" both go. Unlike RemovePassthrough, this sets neither
        ''' CbfIsDirty nor PassthroughsHaveChanged.
        ''' </summary>
        Friend Sub RemoveSendEmailPassthrough()
            ' Works on the compositor fetched from ComponentDef by name rather than on
            ' CurrentCompositor.
            If Me.ComponentDef.IsCompositorExisting(Me.CurrentCompositorName) Then
                Dim comp As ComponentAttributeGroup = Me.ComponentDef.GetCompositor(Me.CurrentCompositorName, False)
                Dim passthroughList As IDictionary = comp.PassthroughList
                If passthroughList IsNot Nothing Then
                    Dim aDicEnumerator As IDictionaryEnumerator = passthroughList.GetEnumerator
                    Dim sendEmailList As New ArrayList
                    While aDicEnumerator.MoveNext
                        If aDicEnumerator.Key.ToString.StartsWith("sendemail", System.StringComparison.InvariantCultureIgnoreCase) Then
                            sendEmailList.Add(aDicEnumerator.Key.ToString)
                        End If
                    End While
                    ' The standard dictionaries do not allow removing entries while their
                    ' enumerator is in use, which is why the keys are collected first and removed
                    ' in this separate loop.
                    For Each sendEmailKey As String In sendEmailList
                        comp.RemoveProperty(sendEmailKey)
                    Next
                End If
            End If
        End Sub

        ''' <summary>
        ''' Has three outcomes: empty when the compositor name is unknown, Nothing when the
        ''' attribute is absent or the lookup throws, and otherwise the stored value. SetAttribute
        ''' turns Nothing into empty before comparing.
        ''' </summary>
        Friend Function GetAttribute(ByVal attributeName As String) As String

            ''temporary store for attribute value
            Dim attrValue As String

            Try
                'If passing an empty component name just return the blank attribute value
                If Me.ComponentDef.IsCompositorExisting(Me.CurrentCompositorName) Then
                    If Me.CurrentCompositor.IsAttributePresent(attributeName) Then
                        attrValue = Me.CurrentCompositor.GetAttribute(attributeName, Nothing)
                    Else
                        attrValue = Nothing
                    End If
                Else
                    Return ""
                End If
            Catch ex As System.Exception
                attrValue = Nothing
            End Try

            Return attrValue

        End Function

        ''' <summary>
        ''' Only a real change marks the definition dirty, and only CbfIsDirty is raised. Attribute
        ''' edits never set PassthroughsHaveChanged, so SaveBindings fires no passthrough event for
        ''' them. Example: stored Orders and new Orders does nothing; new Customers updates it; an
        ''' empty value removes the attribute.
        ''' </summary>
        Friend Sub SetAttribute(ByVal attributeName As String, ByVal attributeValue As String)
            'purpose: sets an attribute value; should not set empty strings
            '         sets component attributes changed cbf flag correctly
            If Me.ComponentDef.IsCompositorExisting(Me.CurrentCompositorName) Then
                Dim currentAttrvalue As String

                ' Existence is checked at the definition level before reading, so an absent
                ' attribute compares as empty, and setting an empty value on it does nothing.
                If Me.ComponentDef.IsCompositorAttributeExisting(Me.CurrentCompositorName, attributeName) Then
                    currentAttrvalue = Me.GetAttribute(attributeName)
                Else
                    currentAttrvalue = ""
                End If

                If currentAttrvalue Is Nothing Then
                    currentAttrvalue = ""
                End If

                'did the value actually change?
                If currentAttrvalue <> attributeValue Then
                    If attributeValue <> "" Then
                        Me.ComponentDef.CreateOrUpdateCompositorAttribute(Me.CurrentCompositorName, attributeName, attributeValue)
                    Else
                        RemoveAttribute(attributeName)
                    End If
                    'handle cbf, set cbfIsDirty flag
                    Me.Binder.CbfIsDirty = True

                End If
            Else
                Throw New Exception("Compositor " & Me.CurrentCompositorName & " doesn't exist, cannot set " & attributeName & "=" & attributeValue & ".")
            End If

        End Sub

        ''' <summary>
        ''' Raises CbfIsDirty only when the attribute was present and got removed.
        ''' </summary>
        Friend Sub RemoveAttribute(ByVal attributeName As String)
            If Me.ComponentDef.IsCompositorExisting(Me.CurrentCompositorName) Then
                If Me.CurrentCompositor.IsAttributePresent(attributeName) Then
                    Me.ComponentDef.RemoveCompositorAttribute(Me.CurrentCompositorName, attributeName)
                    'handle cbf, set cbfIsDirty flag
                    Me.Binder.CbfIsDirty = True
                End If
            End If
        End Sub
#End Region

#Region "Populate lists"
        ''' <summary>
        ''' Fills the combo box with every linked non-virtual table name, used as both text and
        ''' value, and sorts the items by the item type's own comparison. PopulateDropDownList then
        ''' adds the optional placeholder and selects initialTableValue.
        ''' </summary>
        Friend Sub PopulateNonVirtualTableList(ByVal initialTableValue As String, ByRef tableDropDownList As ComboBox, Optional ByVal clearList As Boolean = True, Optional ByVal insertPleaseSelect As Boolean = True)

            If tableDropDownList Is Nothing Then
                Throw New ArgumentNullException("tableDropDownList")
            End If

            Dim tableItems As New ArrayList(50)

            ' Get the table definitions from schema manager (only linked tables)
            Dim availableTables As List(Of XmlTableDefinition) = Designer.ApplicationFunctions.GetLinkedNonVirtualTables(True)

            ' Convert table definitions to DropDownListItemPropertiesclass
            Dim index As Integer = 0
            ' index advances in step with i, so each table is read once, in list order.
            For i As Integer = 0 To availableTables.Count - 1

                ' Create a new DropDownListItemProperties item from the table definition
                Dim tableDefinition As XmlTableDefinition = availableTables.Item(index)
                Dim tableItem As New DropDownListItemProperties(tableDefinition.TableName, tableDefinition.TableName)

                ' Add this item to the arraylist.
                tableItems.Add(tableItem)
                index += 1
            Next

            tableItems.Sort()
            PopulateDropDownList(initialTableValue, tableItems, tableDropDownList, clearList, insertPleaseSelect, False)
        End Sub

        ''' <summary>
        ''' Same as PopulateNonVirtualTableList, but shared and limited to tables whose
        ''' ConnectionName equals databaseConnectionName. A connection name that matches no table
        ''' gives an empty list, which shows the disabled none-available entry when
        ''' insertPleaseSelect is set.
        ''' </summary>
        Friend Shared Sub PopulateNonVirtualTableListFromSpecificDatabase(ByVal databaseConnectionName As String, ByVal initialTableValue As String, ByRef tableDropDownList As ComboBox, Optional ByVal clearList As Boolean = True, Optional ByVal insertPleaseSelect As Boolean = True)

            If tableDropDownList Is Nothing Then
                Throw New ArgumentNullException("tableDropDownList")
            End If

            Dim tableItems As New ArrayList(50)

            ' Get the table definitions from schema manager
            Dim availableTables As List(Of XmlTableDefinition) = Designer.ApplicationFunctions.GetLinkedNonVirtualTables(True)

            ' Convert table definitions to DropDownListItemPropertiesclass
            For i As Integer = 0 To availableTables.Count - 1

                ' Create a new DropDownListItemProperties item from the table definition
                Dim tableDefinition As XmlTableDefinition = availableTables.Item(i)

                If tableDefinition.ConnectionName = databaseConnectionName Then
                    Dim tableItem As New DropDownListItemProperties(tableDefinition.TableName, tableDefinition.TableName)

                    ' Add this item to the arraylist.
                    tableItems.Add(tableItem)
                End If
            Next

            tableItems.Sort()
            PopulateDropDownList(initialTableValue, tableItems, tableDropDownList, clearList, insertPleaseSelect, False)
        End Sub

        ''' <summary>
        ''' Draws from GetLinkedTables instead of the non-virtual list, and passes disableTableList
        ''' through so a filled list can still be shown disabled.
        ''' </summary>
        Friend Sub PopulateTableList(ByVal initialTableValue As String, ByRef tableDropDownList As ComboBox, Optional ByVal clearList As Boolean = True, Optional ByVal insertPleaseSelect As Boolean = True, Optional ByVal disableTableList As Boolean = False)

            If tableDropDownList Is Nothing Then
                Throw New ArgumentNullException("tableDropDownList")
            End If

            Dim tableItems As New ArrayList(50)

            ' Get the table definitions from schema manager
            Dim availableTables As List(Of XmlTableDefinition) = Designer.ApplicationFunctions.GetLinkedTables(True, True)

            ' Convert table definitions to DropDownListItemPropertiesclass
            Dim index As Integer = 0
            For i As Integer = 0 To availableTables.Count - 1
                ' Create a new DropDownListItemProperties item from the table definition
                Dim tableDefinition As XmlTableDefinition = availableTables.Item(index)
                Dim tableItem As New DropDownListItemProperties(tableDefinition.TableName, tableDefinition.TableName)

                ' Add this item to the arraylist.
                tableItems.Add(tableItem)
                index += 1
            Next

            tableItems.Sort()
            PopulateDropDownList(initialTableValue, tableItems, tableDropDownList, clearList, insertPleaseSelect, disableTableList)
        End Sub

        ''' <summary>
        ''' Lists the columns of initialTableValue, filtered by componentType: FieldStatistic keeps
        ''' numeric types, FieldFilter keeps filterable types, and any other type keeps every
        ''' column. For a virtual table each column is listed as alias.DisplayName (alias Ord and
        ''' column Amount give Ord.Amount), so equal display names under different aliases stay
        ''' apart. A placeholder or unknown table gives an empty list.
        ''' </summary>
        Friend Shared Sub PopulateFieldList(ByVal initialFieldValue As String, ByVal initialTableValue As String, ByRef fieldDropDownList As ComboBox, ByVal componentType As String, _
        Optional ByVal clearList As Boolean = True, Optional ByVal insertPleaseSelect As Boolean = True)
            Dim isVirtualTable As Boolean = False
            If fieldDropDownList Is Nothing Then
                Throw New ArgumentNullException("fieldDropDownList")
            End If

            Dim fieldItems As New ArrayList(50)

            If initialTableValue <> PleaseSelectValue Then
                ' Get the column definitions from schema manager
                Dim availableColumns As ColumnDefinition() = Nothing

                Dim xmlCurrentTableDef As XmlTableDefinition
                xmlCurrentTableDef = Designer.SchemaManagement.Common.SchemaMgr.GetCurrentlyLinkedTableDefinition(initialTableValue)
                If Not xmlCurrentTableDef Is Nothing AndAlso xmlCurrentTableDef.GetTableType = Definition.TABLETYPES.VIRTUAL.ToString() Then
                    isVirtualTable = True
                Else
                    isVirtualTable = False
                End If

                If Not xmlCurrentTableDef Is Nothing Then
                    availableColumns = xmlCurrentTableDef.GetColumns()

                    ' Convert column definitions to DropDownListItemPropertiesclass
                    For Each columnDefinition As ColumnDefinition In availableColumns

                        If componentType.Equals("FieldStatistic") AndAlso Not AppWizardUtils.isNumber(columnDefinition.Type) Then Continue For

                        If componentType.Equals("FieldFilter") AndAlso Not AppWizardUtils.isFilterable(columnDefinition.Type) Then Continue For

                        ' Create a new DropDownListItemProperties item from the column definition.
                        Dim columnItem As DropDownListItemProperties
                        If isVirtualTable Then
                            columnItem = New DropDownListItemProperties(columnDefinition.TableAliasName & "." & columnDefinition.DisplayName, columnDefinition.TableAliasName & "." & columnDefinition.DisplayName)
                        Else
                            columnItem = New DropDownListItemProperties(columnDefinition.DisplayName, columnDefinition.DisplayName)
                        End If
                        fieldItems.Add(columnItem)
                    Next
                End If
            End If

            fieldItems.Sort()

            PopulateDropDownList(initialFieldValue, fieldItems, fieldDropDownList, clearList, insertPleaseSelect, False)
        End Sub

        ''' <summary>
        ''' Keeps only string or very large string columns that have no explicit foreign key; for
        ''' FieldStatistic a column must also be numeric. initialTableValue must name a currently
        ''' linked table, because the definition is used without a null check.
        ''' </summary>
        Friend Shared Sub PopulateCompanionFieldList(ByVal initialFieldValue As String, ByVal initialTableValue As String, ByRef fieldDropDownList As ComboBox, ByVal componentType As String, Optional ByVal clearList As Boolean = True, Optional ByVal insertPleaseSelect As Boolean = True)
            Dim isVirtualTable As Boolean = False
            If fieldDropDownList Is Nothing Then
                Throw New ArgumentNullException("fieldDropDownList")
            End If

            Dim fieldItems As New ArrayList(50)

            If initialTableValue <> PleaseSelectValue Then
                ' Get the column definitions from schema manager
                Dim xmlCurrentTableDef As XmlTableDefinition
                Dim sm As SchemaManager = Common.SchemaMgr
                xmlCurrentTableDef = sm.GetCurrentlyLinkedTableDefinition(initialTableValue)
                If Not xmlCurrentTableDef Is Nothing AndAlso xmlCurrentTableDef.GetTableType = Definition.TABLETYPES.VIRTUAL.ToString() Then
                    isVirtualTable = True
                Else
                    isVirtualTable = False
                End If

                Dim availableColumns As ColumnDefinition() = xmlCurrentTableDef.GetColumns()

                ' Convert column definitions to DropDownListItemPropertiesclass
                For Each columnDefinition As ColumnDefinition In availableColumns
                    If componentType.Equals("FieldStatistic") AndAlso Not AppWizardUtils.isNumber(columnDefinition.Type) Then Continue For
                    If columnDefinition.GetForeignKeys(False, ForeignKey.ForeignKeyType.Explicit).Count = 0 _
                       AndAlso AppWizardUtils.isStringOrVeryLargeString(columnDefinition.Type) Then
                        ' Create a new DropDownListItemProperties item from the metadataColumn.
                        Dim columnItem As DropDownListItemProperties
                        If isVirtualTable Then
                            columnItem = New DropDownListItemProperties(columnDefinition.TableAliasName & "." & columnDefinition.DisplayName, columnDefinition.TableAliasName & "." & columnDefinition.DisplayName)
                        Else
                            columnItem = New DropDownListItemProperties(columnDefinition.DisplayName, columnDefinition.DisplayName)
                        End If

                        fieldItems.Add(columnItem)
                    End If
                Next
            End If

            fieldItems.Sort()

            PopulateDropDownList(initialFieldValue, fieldItems, fieldDropDownList, clearList, insertPleaseSelect, False)
        End Sub

        ''' <summary>
        ''' Resolves the table through ApplicationFunctions.GetTableData rather than the schema
        ''' manager, and keeps only sortable column types. An unresolved table shows a message box
        ''' and leaves the list empty, which then shows the disabled none-available entry if
        ''' insertPleaseSelect is set.
        ''' </summary>
        Friend Sub PopulateSortableFieldList(ByVal initialFieldValue As String, ByVal initialTableValue As String, ByRef fieldDropDownList As ComboBox, ByVal componentType As String, Optional ByVal clearList As Boolean = True, Optional ByVal insertPleaseSelect As Boolean = True)
            Dim isVirtualTable As Boolean = False
            If fieldDropDownList Is Nothing Then
                Throw New ArgumentNullException("fieldDropDownList")
            End If

            Dim fieldItems As New ArrayList(50)

            If initialTableValue <> PleaseSelectValue Then
                ' Get the column definitions from schema manager.
                Dim xmlCurrentTableDef As XmlTableDefinition = ApplicationFunctions.GetTableData(initialTableValue, False)

                If Not xmlCurrentTableDef Is Nothing Then
                    If xmlCurrentTableDef.GetTableType = Definition.TABLETYPES.VIRTUAL.ToString() Then
                        isVirtualTable = True
                    Else
                        isVirtualTable = False
                    End If

                    Dim availableColumns As ColumnDefinition() = xmlCurrentTableDef.GetColumns()

                    ' Convert column definitions to DropDownListItemPropertiesclass
                    For Each columnDefinition As ColumnDefinition In availableColumns
                        If componentType.Equals("FieldStatistic") AndAlso Not AppWizardUtils.isNumber(columnDefinition.Type) Then Continue For
                        If AppWizardUtils.isSortable(columnDefinition.Type) Then
                            ' Create a new DropDownListItemProperties item from the metadataColumn.
                            Dim columnItem As DropDownListItemProperties
                            If isVirtualTable Then
                                columnItem = New DropDownListItemProperties(columnDefinition.TableAliasName & "." & columnDefinition.DisplayName, columnDefinition.TableAliasName & "." & columnDefinition.DisplayName)
                            Else
                                columnItem = New DropDownListItemProperties(columnDefinition.DisplayName, columnDefinition.DisplayName)
                            End If
                            fieldItems.Add(columnItem)
                        End If
                    Next
                Else
                    System.Windows.Forms.MessageBox.Show("Cannot retrieve table information for """ & initialTableValue & """.  Please make sure this table is defined within your application.", "Table Data Not Found", MessageBoxButtons.OK)
                End If
            End If
            fieldItems.Sort()

            PopulateDropDownList(initialFieldValue, fieldItems, fieldDropDownList, clearList, insertPleaseSelect, False)
        End Sub

        ''' <summary>
        ''' Fills a list box with columns that are searchable or marked full-text. For SearchFilter
        ''' it also drops columns whose Type string is exactly Boolean or Date. No placeholder is
        ''' inserted, because PopulateListBox adds only the items it is given.
        ''' </summary>
        Friend Sub PopulateSearchableFieldList(ByVal initialFieldValue As String, ByVal initialTableValue As String, ByRef fieldListBox As ListBox, ByVal componentType As String, Optional ByVal clearList As Boolean = True, Optional ByVal insertPleaseSelect As Boolean = True)
            Dim isVirtualTable As Boolean = False
            If fieldListBox Is Nothing Then
                Throw New ArgumentNullException("fieldListBox")
            End If

            Dim fieldItems As New ArrayList(50)

            If initialTableValue <> PleaseSelectValue Then
                Dim xmlCurrentTableDef As XmlTableDefinition = Designer.SchemaManagement.Common.SchemaMgr.GetCurrentlyLinkedTableDefinition(initialTableValue)

                If xmlCurrentTableDef IsNot Nothing Then
                If xmlCurrentTableDef.GetTableType = Definition.TABLETYPES.VIRTUAL.ToString() Then
                    isVirtualTable = True
                Else
                    isVirtualTable = False
                End If

                Dim availableColumns As ColumnDefinition() = xmlCurrentTableDef.GetColumns()

                ' Convert column definitions to DropDownListItemPropertiesclass
                For Each columnDefinition As ColumnDefinition In availableColumns
                    If componentType.Equals("FieldStatistic") AndAlso Not AppWizardUtils.isNumber(columnDefinition.Type) Then
                        Continue For
                    End If
                    If componentType.Equals("SearchFilter") AndAlso (columnDefinition.Type = "Boolean" OrElse columnDefinition.Type = "Date") Then
                        Continue For
                    End If
                    If AppWizardUtils.isSearchable(columnDefinition.Type) Or columnDefinition.FullText Then
                        ' Create a new DropDownListItemProperties item from the metadataColumn.
                        Dim columnItem As DropDownListItemProperties
                        If isVirtualTable Then
                            columnItem = New DropDownListItemProperties(columnDefinition.TableAliasName & "." & columnDefinition.DisplayName, columnDefinition.TableAliasName & "." & columnDefinition.DisplayName)
                        Else
                            columnItem = New DropDownListItemProperties(columnDefinition.DisplayName, columnDefinition.DisplayName)
                        End If
                        fieldItems.Add(columnItem)
                    End If
                Next
                End If
            End If

            fieldItems.Sort()

            PopulateListBox(initialFieldValue, fieldItems, fieldListBox, clearList)
        End Sub

        ''' <summary>
        ''' Inserts the placeholder at PleaseSelectIndex of the caller's own ArrayList, so items is
        ''' changed in place. With no items the placeholder reads None available and the list is
        ''' disabled; otherwise it reads Please Select and the list is enabled. disableDropDownList
        ''' then forces the list disabled. The entry whose value equals initialValue is selected by
        ''' its text, and index 0 is used when none matches.
        ''' </summary>
        Friend Shared Sub PopulateDropDownList(ByVal initialValue As String, ByVal items As ArrayList, ByRef list As ComboBox, ByVal clearList As Boolean, ByVal insertPleaseSelect As Boolean, Optional ByVal disableDropDownList As Boolean = False)
            ' Accepts an arraylist of DropDownListItemPropertieselements and populates a dropdown list.
            '

            Try
                list.SuspendLayout()

                If clearList Then
                    list.Items.Clear()
                End If

                If insertPleaseSelect Then
                    Dim pleaseSelectOption As DropDownListItemProperties
                    If items.Count = 0 Then
                        ' if the dropdownlist is empty, it will become disabled and show <None Available>
                        pleaseSelectOption = New DropDownListItemProperties("<None available>", PleaseSelectValue)
                        list.Enabled = False
                    Else
                        ' we need to show <Please Select> if the dropdownlist is not empty
                        pleaseSelectOption = New DropDownListItemProperties("<Please Select>", PleaseSelectValue)
                        list.Enabled = True
                    End If
                    If disableDropDownList Then
                        list.Enabled = False
                    End If
                    items.Insert(PleaseSelectIndex, pleaseSelectOption)
                End If

                Dim item As DropDownListItemProperties
                Dim selectedText As String
                For Each item In items
                    ' The placeholder is added with PleaseSelectValue as its initial value, so its
                    ' own item is always flagged Selected. Other items are flagged when their
                    ' value equals initialValue.
                    If item.Value = PleaseSelectValue AndAlso insertPleaseSelect Then
                        AddItemToDropDownList(PleaseSelectValue, item.Text, item.Value, list)
                    Else
                        AddItemToDropDownList(initialValue, item.Text, item.Value, list)
                    End If

                    ' When several items share initialValue, the text of the last one is kept.
                    If item.Value = initialValue Then
                        selectedText = item.Text
                    End If
                Next

                If list.Items.Count > 0 Then
                    If selectedText IsNot Nothing Then
                        ' Fixes 4695, 5612. Get the index of the selection based on visible text, rather than value.
                        ' E.g., many text boxes will have value = "GEN:MAINCONTENT.TEXTBOX1" for both Form.IML and MasterPage.IML.
                        ' We do not want to select the wrong text box with the 2 same values, so get the appropriate index based on the text visible to the developer.
                        list.SelectedIndex = list.FindStringExact(selectedText)
                    Else
                        ' No item matched initialValue, so the first entry is selected; that is
                        ' the placeholder whenever one was inserted.
                        list.SelectedIndex = 0
                    End If
                End If
            Finally
                ' ResumeLayout runs even if adding an item throws, so the combo box does not stay
                ' with its layout suspended.
                list.ResumeLayout()
            End Try

        End Sub

        ''' <summary>
        ''' Nothing arguments are first turned into empty strings so that componentType.Equals and
        ''' the later comparisons do not throw. Unlike the combo-box overloads, a table value equal
        ''' to PleaseSelectValue leaves the list box untouched instead of clearing it, because the
        ''' populate call sits inside that check.
        ''' </summary>
        Friend Sub PopulateFieldList(ByVal initialFieldValue As String, ByVal initialTableValue As String, ByRef fieldListBox As ListBox, ByVal componentType As String)
            ' Need to group the table/field names by tableAliasName for a virtual table
            Dim isVirtualTable As Boolean = False

            If fieldListBox Is Nothing Then
                Throw New ArgumentNullException("fieldDropDownList")
            End If

            Dim fieldItems As New ArrayList(50)

            If initialFieldValue Is Nothing Then
                initialFieldValue = ""
            End If

            If initialTableValue Is Nothing Then
                initialTableValue = ""
            End If

            If componentType Is Nothing Then
                componentType = ""
            End If

            If initialTableValue <> PleaseSelectValue Then
                ' Get the column definitions from schema manager

                Dim typeName As String = Nothing

                Dim xmlCurrentTableDef As XmlTableDefinition = Designer.SchemaManagement.Common.SchemaMgr.GetCurrentlyLinkedTableDefinition(initialTableValue)

                If Not xmlCurrentTableDef Is Nothing Then
                    If Not xmlCurrentTableDef.GetTableType Is Nothing Then
                        If xmlCurrentTableDef.GetTableType = Definition.TABLETYPES.VIRTUAL.ToString() Then
                            isVirtualTable = True
                        Else
                            isVirtualTable = False
                        End If
                    Else
                        isVirtualTable = False
                    End If

                    If Not xmlCurrentTableDef.GetColumns Is Nothing Then
                        Dim fieldDef As ColumnDefinition
                        For Each fieldDef In xmlCurrentTableDef.GetColumns
                            If componentType.Equals("FieldStatistic") AndAlso Not AppWizardUtils.isNumber(fieldDef.Type) Then Continue For
                            ' Create a new DropDownListItemProperties item from the metadataColumn.
                            Dim fieldItem As DropDownListItemProperties
                            If isVirtualTable Then
                                fieldItem = New DropDownListItemProperties(fieldDef.TableAliasName & "." & fieldDef.DisplayName, fieldDef.TableAliasName & "." & fieldDef.DisplayName)
                            Else
                                fieldItem = New DropDownListItemProperties(fieldDef.DisplayName, fieldDef.DisplayName)
                            End If
                            fieldItems.Add(fieldItem)
                        Next
                    End If
                End If

                fieldItems.Sort()

                PopulateListBox(initialFieldValue, fieldItems, fieldListBox, True)
            End If
        End Sub

        ''' <summary>
        ''' Never inserts a placeholder. FindStringExact matches initialValue against display text,
        ''' which works for the callers here because each field item's text equals its value. No
        ''' match returns -1, which leaves nothing selected.
        ''' </summary>
        Friend Sub PopulateListBox(ByVal initialValue As String, ByVal items As ArrayList, ByRef list As ListBox, ByVal clearList As Boolean)
            ' Accepts an arraylist of DropDownListItemPropertiesand populates a dropdown list.

            If clearList Then
                list.Items.Clear()
            End If

            For Each item As DropDownListItemProperties In items
                If item.Value = PleaseSelectValue Then
                    AddItemToListBox(PleaseSelectValue, item.Text, PleaseSelectValue, list)
                Else
                    AddItemToListBox(initialValue, item.Text, item.Value, list)
                End If
            Next

            list.SelectedIndex = list.FindStringExact(initialValue)
        End Sub

        ''' <summary>
        ''' The ListItem itself is stored in the combo box, which displays the item's ToString, that
        ''' is, its Text. Selected is only a flag on the item and does not set the combo box
        ''' selection; PopulateDropDownList sets that afterwards.
        ''' </summary>
        Private Shared Sub AddItemToDropDownList(ByVal initialValue As String, ByVal text As String, ByVal value As String, ByVal list As ComboBox)
            Dim controlItem As New ListItem(text, value)

            If (Not initialValue Is Nothing) AndAlso initialValue.Equals(value) Then
                controlItem.Selected = True
            End If

            list.Items.Add(controlItem)
        End Sub

        ''' <summary>
        ''' List-box counterpart of AddItemToDropDownList. The list box selection is set afterwards
        ''' by PopulateListBox.
        ''' </summary>
        Private Sub AddItemToListBox(ByVal initialValue As String, ByVal text As String, ByVal value As String, ByVal list As ListBox)
            Dim controlItem As New ListItem(text, value)

            If initialValue IsNot Nothing AndAlso initialValue.Equals(value) Then
                controlItem.Selected = True
            End If

            list.Items.Add(controlItem)
        End Sub

        ''' <summary>
        ''' Builds a fixed four-entry operator list in this order, unsorted and without a
        ''' placeholder. Display text differs from the stored value (starts with is stored as
        ''' Starts_With), so initialOperatorValue must be a stored value. An unmatched value selects
        ''' the first entry, is equal to.
        ''' </summary>
        Protected Sub PopulateSearchFilterOperatorList(ByVal initialOperatorValue As String, ByVal operatorList As ComboBox)
            ' Accepts an arraylist of operatorItems elements and populates a dropdown list.
            '
            Dim aOperatorItem As New ArrayList(50)

            aOperatorItem.Add(New DropDownListItemProperties("is equal to", "Equals"))
            aOperatorItem.Add(New DropDownListItemProperties("contains", "Contains"))
            aOperatorItem.Add(New DropDownListItemProperties("starts with", "Starts_With"))
            aOperatorItem.Add(New DropDownListItemProperties("ends with", "Ends_With"))

            PopulateDropDownList(initialOperatorValue, aOperatorItem, operatorList, True, False)
        End Sub

        ''' <summary>
        ''' True when the wizard's active control has the same name as its Cancel button, compared
        ''' case-insensitively. TagBinderBase_Leave uses this to skip saving.
        ''' </summary>
        Private Function IsCancelButtonClicked() As Boolean
            Dim activeControl As Control
            Dim blnRetVal As Boolean = False

            activeControl = Nothing
            If Not IsNothing(Binder) Then
                activeControl = Binder.ActiveControl
            End If

            If Not IsNothing(activeControl) Then
                Dim strActiveCtrlName As String = ""
                strActiveCtrlName = activeControl.Name
                If StringUtils.InvariantUCase(strActiveCtrlName).Equals(StringUtils.InvariantUCase(Binder.btnCancel.Name)) Then
                    blnRetVal = True
                End If
            End If

            Return blnRetVal
        End Function

        ''' <summary>
        ''' Same test as IsCancelButtonClicked, made against the wizard's Help button.
        ''' </summary>
        Private Function IsHelpButtonClicked() As Boolean
            Dim activeControl As Control
            Dim blnRetVal As Boolean = False

            activeControl = Nothing
            If Not IsNothing(Binder) Then
                activeControl = Binder.ActiveControl
            End If

            If Not IsNothing(activeControl) Then
                Dim strActiveCtrlName As String = ""
                strActiveCtrlName = activeControl.Name
                If StringUtils.InvariantUCase(strActiveCtrlName).Equals(StringUtils.InvariantUCase(Binder.btnHelp.Name)) Then
                    blnRetVal = True
                End If
            End If

            Return blnRetVal
        End Function

        ''' <summary>
        ''' Leaving the panel commits its bindings unless the wizard's active control is Cancel or
        ''' Help, so those two buttons do not trigger SaveBindings.
        ''' </summary>
        Private Sub TagBinderBase_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Leave
            If Not IsCancelButtonClicked() AndAlso Not IsHelpButtonClicked() Then
                SaveBindings(Binder.GetDeviceSize)
            End If
        End Sub

#End Region

#Region "Set onItemTemplate and Inside Attribute"

        ''' <summary>
        ''' Writes InsideControl as the nearest enclosing Table or Record node's name, and
        ''' InsideItemTemplate as the Boolean text lowercased to true or false. When no such
        ''' ancestor is found, both attributes are left as they were. Goes through SetAttribute, so
        ''' only a real change marks the definition dirty.
        ''' </summary>
        Private Sub UpdateCbfForInsideControlAndInsideItemTemplate()
            If IsNothing(Me.CurrentCompositor) Then
                Return
            End If
            Dim strParentControlName As String = ""
            Dim isInsideItemTemplate As Boolean = False
            GetParentControlAndIsInsideItemTemplate(strParentControlName, isInsideItemTemplate)

            If strParentControlName <> "" Then
                SetAttribute("InsideControl", strParentControlName)
                SetAttribute("InsideItemTemplate", StringUtils.InvariantLCase(isInsideItemTemplate.ToString))
            End If
        End Sub

        ''' <summary>
        ''' Works from the wizard tree's selected node, not from Node; when nothing is selected,
        ''' both ByRef arguments keep the caller's values. Example: an item-row node under a Record
        ''' node whose NameParam is OrderRec, itself under a Table node, yields OrderRec and True,
        ''' because the walk stops at the first match.
        ''' </summary>
        Private Sub GetParentControlAndIsInsideItemTemplate(ByRef parentControlName As String, ByRef isInsideItemTemplate As Boolean)

            Dim treeNode As BinderTreeNode = CType(Binder.treeBinderMain.SelectedNode, BinderTreeNode)
            If Not IsNothing(treeNode) Then
                isInsideItemTemplate = False
                If treeNode.RowType = RowSectionType.ItemRow Then
                    isInsideItemTemplate = True
                End If

                Dim foundTableOrRecord As Boolean = False
                Dim parentNode As BinderTreeNode = CType(treeNode.Parent(), BinderTreeNode)
                parentControlName = ""

                While Not IsNothing(parentNode)
                    If StringUtils.InvariantUCase(parentNode.TagType).Equals(StringUtils.InvariantUCase("Table")) OrElse _
                        StringUtils.InvariantUCase(parentNode.TagType).Equals(StringUtils.InvariantUCase("Record")) Then
                        ' If there are multiple parent tables or records select the closest one.
                        If Not foundTableOrRecord Then
                            foundTableOrRecord = True
                            parentControlName = parentNode.NameParam
                        End If
                    End If
                    If foundTableOrRecord Then
                        Exit While
                    End If
                    parentNode = CType(parentNode.Parent(), BinderTreeNode)
                End While
            End If

        End Sub

        ''' <summary>
        ''' Appends, without clearing, the name of each compositor whose Type attribute is Table, in
        ''' the definition's enumeration order.
        ''' </summary>
        Friend Sub FindTableControls(ByRef ddList As ComboBox)
            Dim aComps As IDictionary = ComponentDef.GetAttributeGroups()
            Dim dictEntry As DictionaryEntry
            Dim aComp As ComponentAttributeGroup
            For Each dictEntry In aComps
                aComp = CType(dictEntry.Value, ComponentAttributeGroup)
                If aComp.GetAttribute("Type", Nothing) = "Table" Then
                    ddList.Items.Add(New ListItem(aComp.GetAttribute("Name", Nothing)))
                End If

            Next
        End Sub

        ''' <summary>
        ''' Walks up the tree, skipping ancestors whose TagType ends with TEMPLATE or equals GROUP
        ''' or PANEL (ignoring case). It takes the first other ancestor's Text as a compositor name
        ''' and returns that compositor if ComponentDef has it. Example: node → ItemTemplate → a
        ''' Table node with Text OrdersTbl returns the OrdersTbl compositor. A top-level node, or a
        ''' name missing from the definition, gives Nothing without looking further up.
        ''' </summary>
        Friend Function GetParentCompositor(ByVal currentNode As BinderTreeNode) As ComponentAttributeGroup
            Dim retValue As String
            If Not currentNode.Parent Is Nothing Then
                If Not StringUtils.InvariantUCase(CType(currentNode.Parent, BinderTreeNode).TagType).EndsWith(StringUtils.InvariantUCase("TEMPLATE")) AndAlso _
                   StringUtils.InvariantUCase(CType(currentNode.Parent, BinderTreeNode).TagType) <> StringUtils.InvariantUCase("GROUP") AndAlso _
                   StringUtils.InvariantUCase(CType(currentNode.Parent, BinderTreeNode).TagType) <> StringUtils.InvariantUCase("PANEL") Then
                    'return parent
                    retValue = currentNode.Parent.Text
                Else
                    'If parent is a template, group or panel, ignore it and return parents parent
                    Return GetParentCompositor(CType(currentNode.Parent, BinderTreeNode))
                End If
            Else
                'if currentNode is top level node (has no parent) set that the current Node has no parent, i.e. parent == ""
                retValue = ""
            End If

            'there is a parent compositor in the CBF: return it
            If (retValue <> "") Then
                'In some cases, retValue is the name of a compositor not longer existing (or renamed by the user)
                If (Me.ComponentDef.IsCompositorExisting(retValue)) Then
                    Return Me.ComponentDef.GetCompositor(retValue, False)
                End If
            End If

            'if we didn't just return a parent compositor, return no parent compositor
            Return Nothing
        End Function

        ''' <summary>
        ''' Resolves the table through ApplicationFunctions with the given connection;
        ''' PleaseSelectValue clears it. CurrentQueryDef and CurrentColumnDef are not reset here.
        ''' </summary>
        Friend Sub SetTableDef(ByVal tableName As String, ByVal connection As BaseClasses.Configuration.DatabaseConnection)

            If tableName <> PleaseSelectValue Then
                CurrentTableDef = Designer.ApplicationFunctions.GetTableDefinition(tableName, connection, False)
            Else
                CurrentTableDef = Nothing
            End If
        End Sub

        ''' <summary>
        ''' Resolves the table through the schema manager's currently linked tables instead of
        ''' through a connection.
        ''' </summary>
        Friend Sub SetTableDef(ByVal tableName As String)
            If tableName <> PleaseSelectValue Then
                CurrentTableDef = Designer.SchemaManagement.Common.SchemaMgr.GetCurrentlyLinkedTableDefinition(tableName)
            Else
                CurrentTableDef = Nothing
            End If
        End Sub

        ''' <summary>
        ''' Needs CurrentTableDef set first. Without it, or for PleaseSelectValue, the column is
        ''' cleared; otherwise GetColumnByAnyName does the lookup.
        ''' </summary>
        Friend Sub SetColumnDef(ByVal fieldName As String)
            If fieldName <> PleaseSelectValue AndAlso Not CurrentTableDef Is Nothing Then
                Me.CurrentColumnDef = CurrentTableDef.GetColumnByAnyName(fieldName)
            Else
                Me.CurrentColumnDef = Nothing
            End If
        End Sub
#End Region

#Region "PopulateButtonList"

        ''' <summary>
        ''' Lists the button elements found in the template file, always shown by their bare Name.
        ''' GEN:USE and GEN:BUTTON entries store the name with .Button appended (btnSave is stored
        ''' as btnSave.Button), while image, link and push buttons store the bare name.
        ''' </summary>
        Protected Sub PopulateButtonList(ByVal initialValue As String, ByVal templateFilePath As String, ByVal buttonList As ComboBox)

            Dim buttons As ArrayList = GetButtonsFromIml(templateFilePath)

            Dim control As Specialized.NameValueCollection
            Dim buttonItems As New ArrayList(50)

            For Each control In buttons

                ' GEN:USE elements only reach this list when their Type attribute is Button,
                ' because GetButtonsFromIml's criteria require that.
                Dim controlName As String = control.Item(ImlControlPrefixedName)

                If controlName = "GEN:USE" OrElse _
                    controlName = "GEN:BUTTON" Then
                    Dim buttonName As String = control.Item("Name")
                    Dim buttonItem As DropDownListItemProperties = New DropDownListItemProperties(buttonName, buttonName & ".Button")
                    buttonItems.Add(buttonItem)
                ElseIf controlName = "GEN:IMAGEBUTTON" OrElse _
                       controlName = "GEN:LINKBUTTON" OrElse _
                       controlName = "GEN:PUSHBUTTON" Then
                    Dim buttonName As String = control.Item("Name")
                    Dim buttonItem As DropDownListItemProperties = New DropDownListItemProperties(buttonName, buttonName)
                    buttonItems.Add(buttonItem)
                End If
            Next

            ' With no buttons, a single None available entry is inserted here without the
            ' automatic placeholder, and the list is disabled. Otherwise PopulateDropDownList adds
            ' Please Select itself.
            If buttonItems.Count = 0 Then
                buttonItems.Sort()
                Dim buttonItem As DropDownListItemProperties = New DropDownListItemProperties("<None available>", PleaseSelectValue)
                buttonItems.Insert(PleaseSelectIndex, buttonItem)
                PopulateDropDownList(Nothing, buttonItems, buttonList, True, False)
                buttonList.Enabled = False
            Else
                PopulateDropDownList(initialValue, buttonItems, buttonList, True, True)
            End If

        End Sub

        ''' <summary>
        ''' Builds five alternative criteria sets. An element is selected when it matches every key
        ''' of any one set, so only GEN:USE also needs a Type of Button.
        ''' </summary>
        Private Function GetButtonsFromIml(ByVal templateFilePath As String) As ArrayList
            Dim buttons As New ArrayList(10)
            Dim selectionCriteriaList As New ArrayList
            Dim selectionCriteria As Specialized.NameValueCollection

            'criteria for <GEN:USE Type="Button" Name="btnXYZ" />
            selectionCriteria = New Specialized.NameValueCollection
            selectionCriteria.Add(ImlControlPrefixedName, "GEN:USE")
            selectionCriteria.Add("Type", "Button")
            selectionCriteriaList.Add(selectionCriteria)

            'criteria for <GEN:BUTTON  Name="btn xyz" ..>
            selectionCriteria = New Specialized.NameValueCollection
            selectionCriteria.Add(ImlControlPrefixedName, "GEN:BUTTON")
            selectionCriteriaList.Add(selectionCriteria)

            'criteria for <GEN:IMAGEBUTTON  Name="btn xyz" ..>
            selectionCriteria = New Specialized.NameValueCollection
            selectionCriteria.Add(ImlControlPrefixedName, "GEN:IMAGEBUTTON")
            selectionCriteriaList.Add(selectionCriteria)

            'criteria for <GEN:LINKBUTTON  Name="btn xyz" ..>
            selectionCriteria = New Specialized.NameValueCollection
            selectionCriteria.Add(ImlControlPrefixedName, "GEN:LINKBUTTON")
            selectionCriteriaList.Add(selectionCriteria)

            'criteria for <GEN:PUSHBUTTON  Name="btn xyz" ..>
            selectionCriteria = New Specialized.NameValueCollection
            selectionCriteria.Add(ImlControlPrefixedName, "GEN:PUSHBUTTON")
            selectionCriteriaList.Add(selectionCriteria)

            buttons = GetControlsFromIml(selectionCriteriaList, templateFilePath)

            Return buttons
        End Function

        ''' <summary>
        ''' Parses the file with a new parser and searches downward from each top-level markup
        ''' element. Results come in document order, each element before its children. Parse errors
        ''' propagate to the caller.
        ''' </summary>
        Private Function GetControlsFromIml(ByVal selectionCriteriaList As ArrayList, ByVal imlFilePath As String) As ArrayList
            Dim imlControls As New ArrayList(10)
            Dim lanrodexParser As New GalvaVik.Designer.ImlParser.FastImlParser()

            ' Parse the Page IML
            '
            Dim imlDoc As GalvaVik.Designer.ImlParser.LanrodexRootElement = lanrodexParser.ParseFile(imlFilePath)

            ' Get all the top level markup elements
            '
            Dim topLevelElements As System.Collections.IList = imlDoc.GetTopLevelElements()

            ' Iterate through each top level item. 
            ' All the starting tags and non starting tags are at the top level.
            ' The ending tags are contained as immediate in the starting markup element.
            '
            For Each aElem As LanrodexElement In topLevelElements

                ' GetType() Is checks the exact type, so elements of a subclass of
                ' LanrodexMarkupElement are not searched.
                If aElem.GetType() Is GetType(LanrodexMarkupElement) Then

                    GetControlsFromImlRecursively(CType(aElem, LanrodexMarkupElement), selectionCriteriaList, imlControls)

                End If
            Next

            Return imlControls
        End Function

        ''' <summary>
        ''' Walks depth-first in pre-order: tests the element against the criteria, appends its
        ''' collection on a match, then recurses into children of exactly the markup element type.
        ''' imlControls collects results for the whole walk.
        ''' </summary>
        Friend Sub GetControlsFromImlRecursively(ByVal oMarkupElement As LanrodexMarkupElement, ByVal selectionCriteriaList As ArrayList, ByVal imlControls As ArrayList)
            Dim oControlNV As Specialized.NameValueCollection

            ' Process the current container control
            '
            oControlNV = GetControl(oMarkupElement)

            ' If it matches the selection criteria then add it to the file
            '
            If IsControlInSelectionCriteriaList(oControlNV, selectionCriteriaList) Then
                imlControls.Add(oControlNV)
            End If

            ' Iterate over all the child controls
            '
            Dim aChildControls As ArrayList = CType(oMarkupElement.GetImmediateChildren(), ArrayList)
            For Each aChildElem As LanrodexElement In aChildControls

                ' If the child control is a container control then
                ' recursively call the function again
                '
                If aChildElem.GetType() Is GetType(LanrodexMarkupElement) Then

                    GetControlsFromImlRecursively(CType(aChildElem, LanrodexMarkupElement), selectionCriteriaList, imlControls)

                End If
            Next

        End Sub

        ''' <summary>
        ''' Flattens an element into a NameValueCollection: its prefixed name under
        ''' ImlControlPrefixedName, plus each attribute, with Nothing keys or values stored as empty
        ''' strings. The collection matches keys ignoring case and joins repeated keys with commas.
        ''' An attribute whose key collides with ImlControlPrefixedName or an earlier attribute
        ''' therefore changes the value that Item returns.
        ''' </summary>
        Private Function GetControl(ByVal oMarkupElement As LanrodexMarkupElement) As Specialized.NameValueCollection
            Dim oNameValue As New Specialized.NameValueCollection

            oNameValue.Add(ImlControlPrefixedName, oMarkupElement.GetPrefixedName())

            Dim aAttribDictEntry As DictionaryEntry
            For Each aAttribDictEntry In oMarkupElement.GetAttributes()
                Dim strName As String = ""
                Dim strValue As String = ""

                If Not IsNothing(aAttribDictEntry.Key) Then
                    strName = aAttribDictEntry.Key.ToString()
                End If
                If Not IsNothing(aAttribDictEntry.Value) Then
                    strValue = aAttribDictEntry.Value.ToString()
                End If

                oNameValue.Add(strName, strValue)
            Next
            Return oNameValue
        End Function

        ''' <summary>
        ''' Returns True when some criteria set has every key present in control with an equal
        ''' value, using case-sensitive String.Equals. A set with no keys never matches, because its
        ''' flag starts False. Example: PrefixedName GEN:USE with Type Image fails the first set on
        ''' Type and every other set on PrefixedName.
        ''' </summary>
        Private Function IsControlInSelectionCriteriaList(ByVal control As Specialized.NameValueCollection, ByVal selectionCriteriaList As ArrayList) As Boolean
            Dim selectionCriteria As Specialized.NameValueCollection
            For Each selectionCriteria In selectionCriteriaList

                Dim allSelectionCriteriaAttributesMatch As Boolean = False
                For Each key As String In selectionCriteria.AllKeys
                    Dim attributeInCriteriaMatches As Boolean = False

                    Dim valueFromControl As String
                    valueFromControl = control.Item(key)
                    If Not IsNothing(valueFromControl) AndAlso _
                        valueFromControl.Equals(selectionCriteria.Item(key)) Then
                        attributeInCriteriaMatches = True
                    End If

                    If attributeInCriteriaMatches Then
                        allSelectionCriteriaAttributesMatch = True
                    Else
                        allSelectionCriteriaAttributesMatch = False
                        Exit For
                    End If

                Next

                If allSelectionCriteriaAttributesMatch Then
                    Return True
                End If
            Next

            Return False

        End Function

#End Region

        ''' <summary>
        ''' Repeats the constructor's inside-attribute update once the panel has loaded; the update
        ''' reads the wizard tree's selection at that moment.
        ''' </summary>
        Private Sub TagBinderBase_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
            'Load event is good for debugging utility replacements after form has been instantiaed, but before drawn
            'this doesn't hurt if component is Header/Footer; cbf won't have inside... attributes
            UpdateCbfForInsideControlAndInsideItemTemplate()
        End Sub

    End Class
End Namespace
