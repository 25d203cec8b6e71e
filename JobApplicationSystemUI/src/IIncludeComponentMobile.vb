''' <summary>
''' Combines a settable Visible flag with a parameterless SaveData routine that returns no result.
''' </summary>
Public Interface IIncludeComponentMobile


    '<0105cb5d-f26f-4146-bca7-cfa1655e6d75>
    Property Visible() As Boolean


    '<77304b25-0332-43be-a426-6cbd0fe9d9f4>
    Sub SaveData()

End Interface
