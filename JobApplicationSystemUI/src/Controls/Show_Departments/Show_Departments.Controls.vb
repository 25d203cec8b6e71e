Namespace Controls.Show_Departments

''' <summary>
''' Row of the PositionsTableControl on the Show_Departments page.
''' Override members of BasePositionsTableControlRow here to customize behaviour.
''' </summary>
Public Class PositionsTableControlRow
        Inherits BasePositionsTableControlRow

End Class

''' <summary>
''' Positions table on the Show_Departments page.
''' Override members of BasePositionsTableControl here to customize behaviour.
''' </summary>
Public Class PositionsTableControl
        Inherits BasePositionsTableControl

End Class

''' <summary>
''' Department record on the Show_Departments page.
''' Override members of BaseDepartmentsRecordControl here to customize behaviour.
''' </summary>
Public Class DepartmentsRecordControl
        Inherits BaseDepartmentsRecordControl

End Class

End Namespace
