' Stand-in for the runtime library BaseClasses, which is not to be had: the interface of menu controls
' whose highlighted item a page sets.
Namespace BaseClasses
    Public Interface IMenuComponent
        ''' <summary>The name of the menu item to show highlighted.</summary>
        Property HiliteSettings() As String
    End Interface
End Namespace
