' Stand-in for the runtime library BaseClasses, which is not to be had: the interfaces that the
' application's records and tables implement or are cast to (records, user and role tables of the sign-in).
Imports BaseClasses.Data

Namespace BaseClasses

    Public Interface IRecord
        Function GetString(ByVal col As BaseColumn) As String
    End Interface

    Public Interface IPrimaryKeyRecord
        Inherits IRecord
        Sub Create()
        Function GetID() As KeyValue
        Sub SetString(ByVal value As String, ByVal col As BaseColumn)
    End Interface

    Public Interface ISingleton
    End Interface

    ''' <summary>A table that lists records by join, filter, grouping, order and page.</summary>
    Public Interface ITable
        Function GetRecordList(ByVal join As BaseFilter, ByVal where As BaseFilter, ByVal groupBy As GroupBy, ByVal orderBy As OrderBy, ByVal pageIndex As Integer, ByVal pageSize As Integer) As ArrayList
    End Interface

    Public Interface IUserTable
        ReadOnly Property UserIdColumn() As BaseColumn
        ReadOnly Property UserNameColumn() As BaseColumn
        ReadOnly Property UserPasswordColumn() As BaseColumn
        ReadOnly Property UserEmailColumn() As BaseColumn
        Function GetRecordList(ByVal userId As String, ByVal filter As BaseFilter, ByVal orderBy As OrderBy, ByVal pageNumber As Integer, ByVal batchSize As Integer, Optional ByRef totalRows As Integer = 0) As ArrayList
    End Interface

    Public Interface IUserIdentityTable
        Inherits IUserTable
        Function GetUserRoleTable() As IUserRoleTable
        Overloads Function GetRecordList(ByVal userName As String, ByVal userPassword As String, ByVal filter As BaseFilter, ByVal orderBy As OrderBy, ByVal pageNumber As Integer, ByVal batchSize As Integer, Optional ByRef totalRows As Integer = 0) As ArrayList
    End Interface

    Public Interface IUserRoleTable
        Inherits ITable
        ReadOnly Property UserIdColumn() As BaseColumn
        ReadOnly Property UserRoleColumn() As BaseColumn
        Overloads Function GetRecordList(ByVal userId As String, ByVal filter As BaseFilter, ByVal orderBy As OrderBy, ByVal pageNumber As Integer, ByVal batchSize As Integer, Optional ByRef totalRows As Integer = 0) As ArrayList
    End Interface

    Public Interface IUserIdentityRecord
        Function GetUserId() As String
        Function GetUserName() As String
        Function GetUserPassword() As String
        Function GetUserEmail() As String
        Function GetUserRoles() As String()
    End Interface

    Public Interface IUserRoleRecord
        Function GetUserId() As String
        Function GetUserRole() As String
    End Interface

End Namespace
