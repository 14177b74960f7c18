' Rebuilds the event bindings of a component so that a panel's members are bound to a table, with
' one member set for paging, one for a start and end range, and one for a search area. Each Save
' method first reads the component's current bindings and drops every one that names the panel or
' one of its dotted members. It then adds a pair in each direction between each member and the
' table, and writes the list back with setEventBindingsInSelf. Because the old panel bindings are
' dropped first, saving the same panel twice leaves one set of pairs, not two.
Imports GalvaVik.Designer.Cdf.ComponentDefinitionTypes

Namespace Designer
    Friend Class EventBindingFactory
        Friend Shared Function EventReferencesThisPanel(ByVal panelName As String, ByVal evt As ProducerConsumerPair) As Boolean
            ' The panel itself or one of its members ("Panel.") on either side of the pair. Or
            ' evaluates both sides.
            If (evt.Producer = panelName Or evt.Consumer = panelName) Then Return True
            ' The trailing '.' stops a panel named 'Grid' from matching members of another panel,
            ' such as 'GridPager.PageSize'.
            If (evt.Producer.StartsWith(panelName & ".") Or evt.Consumer.StartsWith(panelName & ".")) Then Return True
            Return False
        End Function

        ''' <summary>
        ''' Appends two pairs, one with the table first and then the control, and one with the
        ''' control first and then the table, so the binding runs both ways; nothing checks whether
        ''' either pair already exists.
        ''' </summary>
        Friend Shared Sub GenerateSymmetricEventBindings(ByVal eventList As ArrayList, ByVal panelControlName As String, ByVal tableName As String)
            eventList.Add(New ProducerConsumerPair(tableName, panelControlName))
            eventList.Add(New ProducerConsumerPair(panelControlName, tableName))
        End Sub

        ''' <summary>
        ''' Example: panel 'Pager' and table 'Orders' yield ten members and so twenty new pairs,
        ''' added after every old pair naming 'Pager' or 'Pager.x' is removed; unrelated bindings
        ''' keep their order ahead of the new ones.
        ''' </summary>
        Friend Shared Sub SavePaginationEvents(ByRef cdfComponent As GalvaVik.Designer.Cdf.ComponentDefinition, ByVal panelName As String, ByVal tableName As String)
            Dim evts As IList = cdfComponent.GetEventBindingsForSelf()
            Dim keptEvents As ArrayList = New ArrayList()
            Dim evt As ProducerConsumerPair
            ' Each item is read as a ProducerConsumerPair, so an item of any other type makes the
            ' loop throw an InvalidCastException.
            For Each evt In evts
                If (Not EventReferencesThisPanel(panelName, evt)) Then
                    keptEvents.Add(evt)
                End If
            Next

            GenerateSymmetricEventBindings(keptEvents, panelName & ".PageSize", tableName)
            GenerateSymmetricEventBindings(keptEvents, panelName & ".CurrentPage", tableName)
            GenerateSymmetricEventBindings(keptEvents, panelName & ".TotalPages", tableName)
            GenerateSymmetricEventBindings(keptEvents, panelName & ".FirstPage", tableName)
            GenerateSymmetricEventBindings(keptEvents, panelName & ".PreviousPage", tableName)
            GenerateSymmetricEventBindings(keptEvents, panelName & ".NextPage", tableName)
            GenerateSymmetricEventBindings(keptEvents, panelName & ".LastPage", tableName)
            GenerateSymmetricEventBindings(keptEvents, panelName & ".FirstItem", tableName)
            GenerateSymmetricEventBindings(keptEvents, panelName & ".LastItem", tableName)
            GenerateSymmetricEventBindings(keptEvents, panelName & ".TotalItems", tableName)

            cdfComponent.setEventBindingsInSelf(keptEvents)
        End Sub

        ''' <summary>
        ''' Same replace-then-add flow as SavePaginationEvents, with the two members StartValue and
        ''' EndValue giving four pairs.
        ''' </summary>
        Friend Shared Sub SaveRangeFilterEvents(ByRef cdfComponent As GalvaVik.Designer.Cdf.ComponentDefinition, ByVal panelName As String, ByVal tableName As String)
            Dim evts As IList = cdfComponent.GetEventBindingsForSelf()
            Dim keptEvents As ArrayList = New ArrayList()
            Dim evt As ProducerConsumerPair
            For Each evt In evts
                If (Not EventReferencesThisPanel(panelName, evt)) Then
                    keptEvents.Add(evt)
                End If
            Next

            GenerateSymmetricEventBindings(keptEvents, panelName & ".StartValue", tableName)
            GenerateSymmetricEventBindings(keptEvents, panelName & ".EndValue", tableName)

            cdfComponent.setEventBindingsInSelf(keptEvents)
        End Sub

        ''' <summary>
        ''' Same flow with only the SearchArea member, giving two pairs; any other binding that
        ''' names the panel is still removed.
        ''' </summary>
        Friend Shared Sub SaveSearchEvents(ByRef cdfComponent As GalvaVik.Designer.Cdf.ComponentDefinition, ByVal panelName As String, ByVal tableName As String)
            Dim evts As IList = cdfComponent.GetEventBindingsForSelf()
            Dim keptEvents As ArrayList = New ArrayList()
            Dim evt As ProducerConsumerPair
            For Each evt In evts
                If (Not EventReferencesThisPanel(panelName, evt)) Then
                    keptEvents.Add(evt)
                End If
            Next

            GenerateSymmetricEventBindings(keptEvents, panelName & ".SearchArea", tableName)

            cdfComponent.setEventBindingsInSelf(keptEvents)
        End Sub
    End Class
End Namespace
