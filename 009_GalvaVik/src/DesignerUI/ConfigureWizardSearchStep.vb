' Builds the search setup of the current panel when this wizard step is validated. It turns the
' fields chosen in the base search step into at most one PageSearchControl. OnShowStep rebuilds
' the UI and records the panel style it was built for. OnValidateStep rebuilds the UI if that
' style has changed, then writes SearchControls and HasSearch onto the panel. Any failure is shown
' to the user and cancels the step.
#Region " Imports "

Imports GalvaVik.Designer
#End Region

Namespace DesignerUI
    Friend Class ConfigureWizardSearchStep
        Inherits SearchStep

#Region " Properties "

        ''' <summary>
        ''' Casts the hosting wizard, and CType throws if it is not a ConfigureWizard.
        ''' </summary>
        Private ReadOnly Property ConfigureWizard() As ConfigureWizard
            Get
                Return CType(Me.CurrentWizard, ConfigureWizard)
            End Get
        End Property
#End Region
#Region " Public Methods "

        Public Overrides Sub OnShowStep(ByVal e As TSWizards.ShowStepEventArgs)
            MyBase.OnShowStep(e)
            InitializeUI()
            ' Recorded after InitializeUI so OnValidateStep can tell whether the panel style
            ' changed after the step was shown.
            Me.LastRefreshedPanelStyle = Me.ConfigureWizard.CurrentPanelStyle
        End Sub
#End Region

#Region "Control Variables"
        ''' <summary>
        ''' Starts empty and is compared with the wizard's current panel style during validation.
        ''' </summary>
        Friend Property LastRefreshedPanelStyle() As String = ""
#End Region

#Region "Public Methods"
        Public Overrides Sub OnValidateStep(ByVal e As System.ComponentModel.CancelEventArgs)
            Try
                If Not Me.ConfigureWizard.CurrentPanelStyle = Me.LastRefreshedPanelStyle Then
                    InitializeUI()

                End If

                Me.LastRefreshedPanelStyle = Me.ConfigureWizard.CurrentPanelStyle

                Dim curPanel As PanelControl = Me.CurrentPanel
                Dim tableDef As SchemaManagement.XmlTableDefinition = Me.CurrentWizardDialog.TableDefinition
                Dim tableName As String = tableDef.TableCodeName
                Dim searchControlColl As New ArrayList

                If IsNothing(curPanel) Then
                    Exit Sub
                End If
                ' An empty search list removes search from the panel instead of storing an empty
                ' control array.
                If Me.GetSearchList.ToArray(GetType(String)).Length = 0 Then
                    curPanel.SearchControls = Nothing
                    curPanel.HasSearch = False
                    Exit Sub
                End If

                With Me.CurrentWizardDialog
                    Dim searchTextCtrl As New PageSearchControl
                    searchTextCtrl.Fields = Me.GetSearchList.ToArray(GetType(String))
                    ' The base name combines the table code name and SearchText, so a table code
                    ' name of Orders gives OrdersSearchText before GetUniqueName.
                    searchTextCtrl.Name = Me.ConfigureWizard.GetUniqueName(tableName & "SearchText", True)
                    searchTextCtrl.IsCaseSensitive = PageBuilderWizardDialog.Instance.SearchIsCaseSensitive
                    searchTextCtrl.SearchButtonName = Me.ConfigureWizard.GetUniqueName("SearchButton", True)
                    searchTextCtrl.SearchForText = Me.ConfigureWizard.GetUniqueName("SearchLabel", True)
                    searchTextCtrl.TableName = tableDef.TableName
                    searchTextCtrl.Operator = PageBuilderWizardDialog.Instance.SearchOperator
                    searchTextCtrl.ParentName = curPanel.Name
                    If searchTextCtrl.Fields.Length <> 0 Then
                        searchControlColl.Add(searchTextCtrl)
                    End If
                End With

                If searchControlColl.Count <> 0 Then
                    ' The collection holds at most the one search text control built above.
                    curPanel.SearchControls = searchControlColl.ToArray(GetType(PageSearchControl))
                    curPanel.HasSearch = True
                Else
                    curPanel.SearchControls = Nothing
                    curPanel.HasSearch = False
                End If

            Catch ex As Exception
                System.Windows.Forms.MessageBox.Show(ex.Message)
                ' Setting Cancel stops the wizard from accepting the step after the error is
                ' shown.
                e.Cancel = True
            End Try

        End Sub
#End Region

    End Class
End Namespace
