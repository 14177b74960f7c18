Imports System.ComponentModel

Namespace DesignerUI.TableProperties

    ''' <summary>
    ''' Drop-down lists of the table and field property grids. The fixed ones list their choices;
    ''' the others show the shared lists FieldProperties holds, which the field dialog fills for
    ''' the field being shown.
    ''' </summary>
    Public MustInherit Class PropertyListConverter
        Inherits GalvaVik.DesignerUI.Controls.FixedListConverter

        ' An unfilled list shows an empty drop-down.
        Protected Shared Function ListValues(ByVal list As ArrayList) As ICollection
            If list Is Nothing Then Return New Object() {}
            Return list.ToArray()
        End Function
    End Class

    Public Class YesNo_ComboBox
        Inherits PropertyListConverter
        Protected Overrides Function GetValues() As ICollection
            Return New String() {"Yes", "No"}
        End Function
    End Class

    Public Class YesNo_ComboBox_VPK
        Inherits YesNo_ComboBox
    End Class

    Public Class RowNumSomersault_ComboBox
        Inherits PropertyListConverter
        Protected Overrides Function GetValues() As ICollection
            Return New String() {"RowNum", "Somersault"}
        End Function
    End Class

    Public Class OptionConverter
        Inherits PropertyListConverter
        Protected Overrides Function GetValues() As ICollection
            Return ListValues(FieldProperties.validationTypeArrayList)
        End Function
    End Class

    Public Class CaseConversionConverter
        Inherits PropertyListConverter
        Protected Overrides Function GetValues() As ICollection
            Return ListValues(FieldProperties.caseConversionArrayList)
        End Function
    End Class

    Public Class DFKAComboBox
        Inherits PropertyListConverter
        Protected Overrides Function GetValues() As ICollection
            Return ListValues(FieldProperties.displayForegionKeyAsArrayList)
        End Function
    End Class

    Public Class UseDBSequenceComboBox
        Inherits PropertyListConverter
        Protected Overrides Function GetValues() As ICollection
            Return ListValues(FieldProperties.useDBSequenceArrayList)
        End Function
    End Class

End Namespace
