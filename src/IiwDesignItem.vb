' An item whose settings the designer edits in a PropertyGrid.
Friend Interface IiwDesignItem
    Event PropertyValueChanged(ByVal sender As IiwDesignItem)
    ReadOnly Property PropertyBag() As PropertyBag
    Function PropertiesCaption() As String
End Interface
