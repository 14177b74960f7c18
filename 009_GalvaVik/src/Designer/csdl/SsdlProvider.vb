Imports System
Imports GalvaVik.Designer
Imports GalvaVik.Designer.EdmxDom

Namespace Designer.csdl
    Public Interface ISsdlProvider
        ''' <summary>
        ''' Gets the current Ssdl for the mapped data
        ''' </summary>
        ReadOnly Property Ssdl() As TStoreSchema
        Event RefreshRequired(ByVal sender As Object, ByVal e As System.EventArgs)
        Event SsdlChanged(ByVal sender As Object, ByVal e As ProviderChangedEventArgs)
        Sub Initialize()
        Sub Close()

        ''' <summary>
        ''' Retrieves an SSDL Entity Set from the current CSDL by name.
        ''' </summary>
        ''' <param name="setName">The EntitySet name.</param>
        Function GetEntitySet(ByVal setName As String) As TEntitySet

        ''' <summary>
        ''' Retrieves an SSDL Association Set from the current CSDL by name.
        ''' </summary>
        ''' <param name="setName">The AssociationSet name.</param>
        Function GetAssociationSet(ByVal setName As String) As TAssociationSet

        ''' <summary>
        ''' Retrieves an SSDL Entity Type from the current CSDL by name.
        ''' </summary>
        ''' <param name="typeName">The Type name.</param>
        Function GetEntityType(ByVal typeName As String) As TEntityType

        ''' <summary>
        ''' Retrieves an SSDL Association Type from the current CSDL by name.
        ''' </summary>
        ''' <param name="typeName">The Type name.</param>
        Function GetAssociationType(ByVal typeName As String) As TAssociationType

        ''' <summary>
        ''' Retrieves an SSDL Association Type from the current CSDL referred to by the specified role name.
        ''' </summary>
        ''' <param name="roleName">The roleName.</param>
        Function GetAssociationTypeForRole(ByVal roleName As String) As TAssociationType

    End Interface

    Public Class SsdlDataProvider
        Implements ISsdlProvider, IDisposable

        Protected _ssdl As TStoreSchema
        Protected _isDisposed As Boolean = False

        Public Event RefreshRequired(ByVal sender As Object, ByVal e As System.EventArgs) Implements ISsdlProvider.RefreshRequired
        Public Event SsdlChanged(ByVal sender As Object, ByVal e As ProviderChangedEventArgs) Implements ISsdlProvider.SsdlChanged

        Public Sub Initialize() Implements ISsdlProvider.Initialize
            ' This clears the closed flag so a closed provider can be initialized again. The
            ' loaded schema is left as it was.
            _isDisposed = False
        End Sub

        ''' <summary>
        ''' Gets the current saved Informational meta data
        ''' </summary>
        Public ReadOnly Property Ssdl() As TStoreSchema Implements ISsdlProvider.Ssdl
            Get
                Return _ssdl
            End Get
        End Property

        Public Function GetAssociationSet(ByVal setName As String) As TAssociationSet Implements ISsdlProvider.GetAssociationSet
            ' Only the first entity container is searched, so a set declared in any later
            ' container is never found. A missing or empty container list returns Nothing.
            If _ssdl IsNot Nothing AndAlso _ssdl.EntityContainer IsNot Nothing AndAlso _ssdl.EntityContainer.Count > 0 AndAlso _
                _ssdl.EntityContainer(0).AssociationSet IsNot Nothing Then
                ' When several sets share a name, the first one in list order is returned.
                For Each associationSet As TAssociationSet In _ssdl.EntityContainer(0).AssociationSet
                    If associationSet.Name = setName Then
                        Return associationSet
                    End If
                Next
            End If

            ' Nothing covers both a missing schema and a name that matches nothing, so callers
            ' cannot tell the two cases apart.
            Return Nothing
        End Function

        Public Function GetEntitySet(ByVal setName As String) As TEntitySet Implements ISsdlProvider.GetEntitySet
            ' As with association sets, only the first entity container is searched.
            If _ssdl IsNot Nothing AndAlso _ssdl.EntityContainer IsNot Nothing AndAlso _ssdl.EntityContainer.Count > 0 AndAlso _
                _ssdl.EntityContainer(0).EntitySet IsNot Nothing Then
                For Each entitySet As TEntitySet In _ssdl.EntityContainer(0).EntitySet
                    If entitySet.Name = setName Then
                        Return entitySet
                    End If
                Next
            End If

            Return Nothing
        End Function

        Public Function GetEntityType(ByVal typeName As String) As TEntityType Implements ISsdlProvider.GetEntityType
            If _ssdl IsNot Nothing AndAlso _ssdl.EntityType IsNot Nothing Then
                For Each entityType As TEntityType In _ssdl.EntityType
                    ' This lookup ignores case under the current culture, unlike the other lookups
                    ' here, which use the = operator. A changed type name that differs only in
                    ' case still matches.
                    If String.Compare(entityType.Name, typeName, StringComparison.CurrentCultureIgnoreCase) = 0 Then
                        Return entityType
                    End If
                Next
            End If

            Return Nothing
        End Function

        Public Function GetAssociationType(ByVal typeName As String) As TAssociationType Implements ISsdlProvider.GetAssociationType
            If _ssdl IsNot Nothing AndAlso _ssdl.AssociationType IsNot Nothing Then
                For Each associationType As TAssociationType In _ssdl.AssociationType
                    If associationType.Name = typeName Then
                        Return associationType
                    End If
                Next
            End If

            Return Nothing
        End Function

        Public Function GetAssociationTypeForRole(ByVal roleName As String) As TAssociationType Implements ISsdlProvider.GetAssociationTypeForRole
            If _ssdl IsNot Nothing AndAlso _ssdl.AssociationType IsNot Nothing Then
                ' Every end of every association type is tested, and the first type with a
                ' matching role wins. If two types share a role name, list order decides which one
                ' is returned.
                For Each associationType As TAssociationType In _ssdl.AssociationType
                    For Each end1 As TAssociationEnd In associationType.End
                        If end1.Role = roleName Then
                            Return associationType
                        End If
                    Next
                Next
            End If

            Return Nothing
        End Function

        Public Sub Close() Implements ISsdlProvider.Close
            CleanupOnClose()
        End Sub

        ''' <summary>
        ''' Performs any cleanup work on close without making any event calls.
        ''' </summary>
        Protected Overridable Sub CleanupOnClose()
            ' Subclasses that override this should still call the base version so the closed flag
            ' is set.
            _isDisposed = True
        End Sub

#Region "IDisposable Members"

        Public Overloads Sub Dispose() Implements System.IDisposable.Dispose
            ' Close sets the disposed flag but is not guarded by it, so calling Dispose twice runs
            ' CleanupOnClose twice.
            Close()
            GC.SuppressFinalize(Me)
        End Sub

        Protected Overloads Sub Dispose(ByVal disposing As Boolean)
            ' If Close has already run, the flag is set and this overload does nothing.
            If _isDisposed = False Then
                If disposing Then
                    ' Dispose managed resources.
                    Close()
                End If

                _isDisposed = True
            End If
        End Sub

#End Region
    End Class
End Namespace
