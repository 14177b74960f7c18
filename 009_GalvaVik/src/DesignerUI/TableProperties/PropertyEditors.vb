Imports System.ComponentModel
Imports System.Drawing.Design

Namespace DesignerUI.TableProperties

    ''' <summary>
    ''' The "..." of the field's Virtual foreign keys row: opens the virtual foreign key editor of
    ''' the field selected in the tree, which saves the keys itself.
    ''' </summary>
    Public Class FieldPropertiesVFK
        Inherits UITypeEditor

        Public Overrides Function GetEditStyle(ByVal context As ITypeDescriptorContext) As UITypeEditorEditStyle
            Return UITypeEditorEditStyle.Modal
        End Function

        Public Overrides Function EditValue(ByVal context As ITypeDescriptorContext, ByVal provider As IServiceProvider, ByVal value As Object) As Object
            ' Nothing means no field was selected or the first key was not created.
            If Dialogs.FieldPropertiesDialog.IntializeVirtualForeignKeysDialog() Is Nothing OrElse Dialogs.FieldPropertiesDialog.myFieldProperties Is Nothing Then
                Return value
            End If
            Return Dialogs.FieldPropertiesDialog.myFieldProperties.VirtualForegionKeys
        End Function
    End Class

    ''' <summary>
    ''' The "..." of the field's Map field to row: opens the rename dialog that maps the field to
    ''' its previous name; the table display reloads the field afterwards.
    ''' </summary>
    Public Class FieldPropertiesMapField
        Inherits UITypeEditor

        Public Overrides Function GetEditStyle(ByVal context As ITypeDescriptorContext) As UITypeEditorEditStyle
            Return UITypeEditorEditStyle.Modal
        End Function

        Public Overrides Function EditValue(ByVal context As ITypeDescriptorContext, ByVal provider As IServiceProvider, ByVal value As Object) As Object
            TablePropertiesPage.pnlTableDisplayPage.MapFieldDialog()
            Return value
        End Function
    End Class

End Namespace
