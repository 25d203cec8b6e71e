Imports BaseClasses
Imports BaseClasses.Data
Imports JobApplicationSystem.Business
Imports Xunit

''' <summary>
''' The business rules the pages rest on, through JobApplicationSystemBusiness's table and record classes on a scratch copy
''' of the sample database (admin/admin is Ada Admin, role 1; three applications Smith, Jones, Brown).
''' </summary>
Public Class BusinessTests
    Public Sub New()
        ScratchDatabase.EnsureCreated()
    End Sub

    ' The applications list as its table control asks for it: a filter, an order and a page.
    <Fact>
    Public Sub ApplicationsListIsFilteredOrderedAndPaged()
        Dim wc As New WhereClause()
        wc.iAND(ApplicationsTable.LastName, BaseFilter.ComparisonOperator.Contains, "o", False, False)
        Dim orderBy As New OrderBy(False, False)
        orderBy.Add(ApplicationsTable.LastName, OrderByItem.OrderDir.Asc)

        Assert.Equal(2, ApplicationsTable.GetRecordCount(Nothing, wc))
        Dim secondPage As ApplicationsRecord() = ApplicationsTable.GetRecords(Nothing, wc, orderBy, 1, 1)
        Assert.Equal("Jones", Assert.Single(secondPage).LastName)
    End Sub

    ' Add, edit and delete of a department, as the Add, Edit and Show pages do them.
    <Fact>
    Public Sub DepartmentIsInsertedWithItsIdentityThenUpdatedAndDeleted()
        Dim added As New DepartmentsRecord()
        added.Name = "Research"
        added.Save()
        Assert.True(added.ID0 > 3)

        Dim edited As DepartmentsRecord = DepartmentsTable.GetRecord(added.GetID().ToXmlString(), True)
        Assert.Equal("Research", edited.Name)
        edited.Name = "Research and Development"
        edited.Save()
        Assert.Equal("Research and Development", DepartmentsTable.GetRecord(added.GetID(), False).Name)

        DepartmentsTable.DeleteRecord(added.GetID())
        Assert.False(DepartmentsTable.DoesRecordExist(added.GetID()))
    End Sub

    ' A user role shows its user through the foreign key's display formula "= Lastname + ", " + Firstname".
    <Fact>
    Public Sub UserRoleShowsItsUserAsLastnameCommaFirstname()
        Dim wc As New WhereClause()
        wc.iAND(UserRoleTable.RoleID, BaseFilter.ComparisonOperator.EqualsTo, "1")
        Dim administrator As UserRoleRecord = Assert.Single(UserRoleTable.GetRecords(wc, Nothing, 0, 10))
        Assert.Equal("Admin, Ada", UserRoleTable.GetDFKA(administrator.UserId0.ToString(), UserRoleTable.UserId0, Nothing))
    End Sub

    ' A role without its required name is not saved.
    <Fact>
    Public Sub RoleWithoutNameIsRefused()
        Dim role As New RoleRecord()
        Assert.ThrowsAny(Of Exception)(Sub() role.Save())
        Assert.Equal(2, RoleTable.GetRecordCount(""))
    End Sub

    ' Sign-in looks the user up by name and password and reads its roles; a wrong password finds no one.
    <Fact>
    Public Sub UserIsFoundByNameAndPasswordWithRolesAndRefusedWithWrongPassword()
        Dim users As IUserIdentityTable = UserTable.Instance
        Dim found As ArrayList = users.GetRecordList("admin", "admin", Nothing, Nothing, 0, 10)
        Assert.Equal({"1"}, CType(Assert.Single(found), IUserIdentityRecord).GetUserRoles())
        Assert.Empty(users.GetRecordList("admin", "wrong", Nothing, Nothing, 0, 10))
    End Sub
End Class
