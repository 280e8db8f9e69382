''' <summary>
''' Message object that carries a loaded module resource, alongside enums naming why a value changed
''' and the parts of a virtual document structure.
''' </summary>
Public Class structResourceLoadedMessage
    Public resource As classModuleResource
End Class

'********************
'support abstract xml controls system property events
Public Enum enumValueChangeReason
    loadNewFile
    treeSearch
    typeFind
    restructure
    setPositionStyle
    userSearch
    save
    toString
    getDisplayString
    displaySync
    validate
    setTextRtf
    setTargetLabelText
    setComponentText
End Enum

'******************
Public Enum enumVirtualStructure
    body
    back
    frontmatter
    section
    subsection
End Enum
