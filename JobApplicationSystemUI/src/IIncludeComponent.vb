''' <summary>
''' Pairs a settable Visible flag with a parameterless SaveData operation that returns nothing.
''' </summary>
Public Interface IIncludeComponent


    '<332c68f0-7700-4e97-b33e-a64ac5f29731>
    Property Visible() As Boolean


    '<83c9d6c2-e5f5-4b44-ac98-e95ff44619c4>
    Sub SaveData()

End Interface
