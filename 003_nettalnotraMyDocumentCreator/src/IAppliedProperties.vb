' Contract for objects that push their editable property items into a PropertyList.
Imports net.talnotra.MyDocumentCreator.Forms

Public Interface IAppliedProperties

    Sub ApplyProperties(ByRef propertylist As PropertyList)

End Interface
