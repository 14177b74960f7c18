' Holds the state for a query editor built from rows of WHERE clauses and URL parameter rows. This
' state covers clause and parameter lists, field and operator names, table and query names, the
' binding kind, a control map, and callbacks for query rename and clause change. Pixel constants
' size and place each row's combos, buttons and labels. String constants name the generated
' controls and the binding kinds.
Namespace DesignerUI
Friend Class AAAAW

    ''' <summary>
    ''' An enum field starts at zero, so currentBindingType defaults to FieldValue (0) until it is
    ''' assigned.
    ''' </summary>
    Friend Enum BindingType
        FieldValue = 0
        Record = 1
        Table = 2
    End Enum

    ''' <summary>
    ''' The three parts of one clause, numbered 0 to 2 in left-to-right order.
    ''' </summary>
    Private Enum ClauseItemType
        LeftOperand = 0
        Comparison = 1
        RightOperand = 2
    End Enum

    ''' <summary>
    ''' Both delegates use the (sender, EventArgs) shape. A field of either type may hold Nothing,
    ''' and invoking it then throws NullReferenceException, so it must be tested before the call.
    ''' </summary>
    Friend Delegate Sub QueryRenamedHandler(ByVal sender As Object, ByVal e As EventArgs)
    Friend Delegate Sub WhereClauseChangedHandler(ByVal sender As Object, ByVal e As EventArgs)

    Friend isInitializing As Boolean
    ''' <summary>
    ''' This is an untyped ArrayList, so each item must be cast back to its row type when read.
    ''' </summary>
    Friend whereClauseRows As ArrayList
    Friend nextLocation As Point
    Friend rowCount As Integer

#Region "Constants"

    Friend Const WHERE_PANEL_WIDTH As Integer = 258
    Friend Const WHERE_PANEL_HEIGHT As Integer = 103
    Friend Const ADD_BUTTON_TEXT As String = "Add"
    Friend Const ADD_WHERE_CLAUSE_TEXT As String = "&Add WHERE Clause..."
    Friend Const ROW_HEIGHT As Integer = 30
    Friend Const ROW_SPACING As Integer = 2
    Friend Const FIELD_COMBO_WIDTH As Integer = 100
    Friend Const CONTROL_HEIGHT As Integer = 25
    Friend Const OPERATOR_COMBO_LEFT As Integer = 184
    Friend Const ADD_BUTTON_HEIGHT As Integer = 28
    Friend Const ADD_BUTTON_WIDTH As Integer = 66
    Friend Const VALUE_COMBO_WIDTH As Integer = 400
    Friend Const VALUE_COMBO_LEFT As Integer = 110
    Friend Const LEFT_MARGIN As Integer = 4
    Friend Const TOP_MARGIN As Integer = 6
    Friend Const REMOVE_BUTTON_WIDTH As Integer = 28
    Friend Const CONTROL_SPACING As Integer = 8
    Friend Const LABEL_WIDTH As Integer = 80
    Friend Const LABEL_HEIGHT As Integer = 15
    ''' <summary>
    ''' Any lookup by control Name must match these strings exactly, including case.
    ''' </summary>
    Friend Const URL_PARAM_TEXTBOX_NAME As String = "txtUrlQueryStringParamName"
    Friend Const ADD_BUTTON_NAME As String = "btnAddButton"
    Friend Const ADD_BUTTON_LABEL_NAME As String = "lblAddButtonLabel"
    ''' <summary>
    ''' At one ROW_HEIGHT plus ROW_SPACING per clause, the 10-clause cap spans 10 × (30 + 2) = 320
    ''' pixels below TOP_MARGIN 6.
    ''' </summary>
    Friend Const MAX_WHERE_CLAUSES As Integer = 10

#End Region

    Friend fieldNames As ArrayList
    Friend operatorNames As ArrayList
    Friend tableName As String
    Friend queryName As String
    Friend activeTextBox As TextBox

#Region "Parameter Layout Constants"

    Friend Const PARAM_LABEL_LEFT As Integer = 73
    Friend Const PARAM_TEXTBOX_LEFT As Integer = 105
    Friend Const PARAM_TEXTBOX_HEIGHT As Integer = 21
    Friend Const PARAM_LABEL_HEIGHT As Integer = 21
    Friend Const PARAM_TOP_MARGIN As Integer = 5
    Friend Const PARAM_TEXTBOX_WIDTH As Integer = 139
    Friend Const PARAM_BUTTON_LEFT As Integer = 72
    Friend Const PARAM_BUTTON_WIDTH As Integer = 28
    Friend Const PARAM_ROW_SPACING As Integer = 10
    Friend Const PARAM_LEFT_MARGIN As Integer = 5
    Friend Const PARAM_LABEL_WIDTH As Integer = 74
    ''' <summary>
    ''' A 21-pixel text box or label inside a 36-pixel row leaves 15 pixels spare. Adding
    ''' PARAM_ROW_SPACING 10 gives 46 pixels from one row's top to the next when rows are stacked.
    ''' </summary>
    Friend Const PARAM_ROW_HEIGHT As Integer = 36
    ''' <summary>
    ''' "GENNED_" begins with AAAAAk.GEN_PREFIX "GEN", so a StartsWith("GEN") test also matches
    ''' names such as "GENNED_Field1".
    ''' </summary>
    Friend Const GENERATED_PREFIX As String = "GENNED_"

#End Region

    Friend paramCount As Integer
    Friend selectedIndex As Integer
    Friend isDirty As Boolean
    Friend isReadOnly As Boolean
    Friend allowMultiple As Boolean
    Friend urlParamName As String

#Region "Binding Constants"

    ''' <summary>
    ''' PLEASE_SELECT_TEXT is a placeholder entry, not a binding kind. The binding kinds below are
    ''' plain text, so stored and compared values must match them exactly.
    ''' </summary>
    Friend Const PLEASE_SELECT_TEXT As String = "<Please Select>"
    Friend Const BINDING_FIELD_REFERENCE As String = "FieldReference"
    Friend Const BINDING_CONSTANT As String = "Constant"
    Friend Const BINDING_FORMULA As String = "Formula"
    Friend Const BINDING_QUERY_STRING As String = "QueryString"
    Friend Const BINDING_BUILT_IN_FUNCTION As String = "BuiltInFunction"
    Friend Const BINDING_CUSTOM_FUNCTION As String = "CustomFunction"

#End Region

    Friend currentBindingType As AAAAW.BindingType

    ''' <summary>
    ''' In a Hashtable, keys and values are Object. A missing key reads as Nothing, and Add with a
    ''' duplicate key throws ArgumentException.
    ''' </summary>
    Friend controlMap As Hashtable
    Friend urlParameters As ArrayList
    ''' <summary>
    ''' Each field can hold a chain of delegates built with Delegate.Combine; invoking the field
    ''' then calls every delegate in the chain in order.
    ''' </summary>
    Friend queryRenamedCallback As AAAAW.QueryRenamedHandler
    Friend whereClauseChangedCallback As AAAAW.WhereClauseChangedHandler

End Class

End Namespace
