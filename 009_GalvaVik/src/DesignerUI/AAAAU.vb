' Holds two untyped lists: one of available fields and one of selected fields.
Namespace DesignerUI
Friend Class AAAAU

    Friend availableFields As ArrayList
    Friend selectedFields As ArrayList

End Class

End Namespace
