' Builds an XML description of the UserRole table and caches it, so callers get one fixed string.
' It describes two required integer columns, UserID and RoleID, each a foreign key into another
' business table, followed by table-level settings. GetXMLString builds the text with a
' StringBuilder on its first call and stores it in the shared field. Later calls return the stored
' string. The IsRoleTable, RoleRoleID and RoleUserID elements at the end mark this table as the
' one linking users to roles and name the column that holds each id.
Imports System.Text

Namespace Business
Public Class UserRoleDefinition
    ''' <summary>
    ''' Holds the built XML once GetXMLString has run. It is Shared, so one copy serves every
    ''' caller. Until it is assigned, it keeps its initial value, which GetXMLString tests to decide
    ''' whether to build.
    ''' </summary>
    Private Shared _DefinitionString As String = ""

    ''' <summary>
    ''' Returns the same fixed XML text on every call. Only the first call, or any call made while
    ''' the cache still has its initial value, pays for building it.
    ''' </summary>
    Public Shared Function GetXMLString() As String
        ' After the assignment at the end of this block, later calls skip straight to the Return.
        If _DefinitionString = "" Then
            Dim sb As New StringBuilder()
            sb.Append("<XMLDefinition Generator=""Iron Speed Designer"" Version=""12.0"" Type=""USER"">")
            sb.Append("<ColumnDefinition>")
            ' First column, UserID. Of the two columns, only this one is flagged as indexed,
            ' unique and primary key. Both columns are required and not null, and neither is an
            ' identity column.
            sb.Append("<Column InternalName=""0"" Priority=""1"" ColumnNum=""0"">")
            sb.Append("<columnName>UserID</columnName>")
            sb.Append("<columnUIName>User</columnUIName>")
            sb.Append("<columnType>Number</columnType>")
            sb.Append("<columnDBType>int</columnDBType>")
            sb.Append("<columnLengthSet>10.0</columnLengthSet>")
            sb.Append("<columnDefault></columnDefault>")
            sb.Append("<columnDBDefault></columnDBDefault>")
            sb.Append("<columnIndex>Y</columnIndex>")
            sb.Append("<columnUnique>Y</columnUnique>")
            sb.Append("<columnFunction></columnFunction>")
            sb.Append("<columnDBFormat></columnDBFormat>")
            sb.Append("<columnPK>Y</columnPK>")
            sb.Append("<columnPermanent>N</columnPermanent>")
            sb.Append("<columnComputed>N</columnComputed>")
            sb.Append("<columnIdentity>N</columnIdentity>")
            sb.Append("<columnReadOnly>N</columnReadOnly>")
            sb.Append("<columnRequired>Y</columnRequired>")
            sb.Append("<columnNotNull>Y</columnNotNull>")
            sb.Append("<columnCaseSensitive>N</columnCaseSensitive>")
            sb.Append("<columnCollation></columnCollation>")
            sb.Append("<columnFullText>N</columnFullText>")
            sb.Append("<columnVisibleWidth>%ISD_DEFAULT%</columnVisibleWidth>")
            sb.Append("<columnTableAliasName></columnTableAliasName>")
            sb.Append("<applyLabelText>Y</applyLabelText>")
            ' Ties UserID to the UserID column of the table type named by columnFKTable. That
            ' value is an assembly-qualified name: the type name, a comma, then the assembly name.
            sb.Append("<foreignKey>")
            sb.Append("<columnFKName>UserUserRole</columnFKName>")
            sb.Append("<columnFKTable>JobApplicationSystem.Business.UserTable, JobApplicationSystem.Business</columnFKTable>")
            sb.Append("<columnFKOwner></columnFKOwner>")
            sb.Append("<columnFKColumn>UserID</columnFKColumn>")
            ' &quot; is the XML escape for a double quote, so once parsed this reads = Lastname +
            ' ", " + Firstname. A Lastname of A and a Firstname of B would show as "A, B".
            sb.Append("<columnFKColumnDisplay>= Lastname + &quot;, &quot; + Firstname</columnFKColumnDisplay>")
            sb.Append("<foreignKeyType>Explicit</foreignKeyType>")
            sb.Append("</foreignKey>")
            ' Of the apply flags, only applyDFKA is Y, and every formula element that follows is
            ' empty. So this column has no initialize, validate or default formula.
            sb.Append("<applyDFKA>Y</applyDFKA>")
            sb.Append("<applyInitializeInsertingRecord>N</applyInitializeInsertingRecord>")
            sb.Append("<applyInitializeReadingRecord>N</applyInitializeReadingRecord>")
            sb.Append("<applyInitializeUpdatingRecord>N</applyInitializeUpdatingRecord>")
            sb.Append("<applyValidateInsertingRecord>N</applyValidateInsertingRecord>")
            sb.Append("<applyValidateUpdatingRecord>N</applyValidateUpdatingRecord>")
            sb.Append("<applyDefaultValue>N</applyDefaultValue>")
            sb.Append("<insertingRecordFormula></insertingRecordFormula>")
            sb.Append("<readingRecordFormula></readingRecordFormula>")
            sb.Append("<updatingRecordFormula></updatingRecordFormula>")
            sb.Append("<insertingFormula></insertingFormula>")
            sb.Append("<updatingFormula></updatingFormula>")
            sb.Append("</Column>")
            ' Second column, RoleID. It has the same type, length and required/not-null settings
            ' as UserID, but its index, unique and primary-key flags are N.
            sb.Append("<Column InternalName=""1"" Priority=""2"" ColumnNum=""1"">")
            sb.Append("<columnName>RoleID</columnName>")
            sb.Append("<columnUIName>Role</columnUIName>")
            sb.Append("<columnType>Number</columnType>")
            sb.Append("<columnDBType>int</columnDBType>")
            sb.Append("<columnLengthSet>10.0</columnLengthSet>")
            sb.Append("<columnDefault></columnDefault>")
            sb.Append("<columnDBDefault></columnDBDefault>")
            sb.Append("<columnIndex>N</columnIndex>")
            sb.Append("<columnUnique>N</columnUnique>")
            sb.Append("<columnFunction></columnFunction>")
            sb.Append("<columnDBFormat></columnDBFormat>")
            sb.Append("<columnPK>N</columnPK>")
            sb.Append("<columnPermanent>N</columnPermanent>")
            sb.Append("<columnComputed>N</columnComputed>")
            sb.Append("<columnIdentity>N</columnIdentity>")
            sb.Append("<columnReadOnly>N</columnReadOnly>")
            sb.Append("<columnRequired>Y</columnRequired>")
            sb.Append("<columnNotNull>Y</columnNotNull>")
            sb.Append("<columnCaseSensitive>N</columnCaseSensitive>")
            sb.Append("<columnCollation></columnCollation>")
            sb.Append("<columnFullText>N</columnFullText>")
            sb.Append("<columnVisibleWidth>%ISD_DEFAULT%</columnVisibleWidth>")
            sb.Append("<columnTableAliasName></columnTableAliasName>")
            sb.Append("<applyLabelText>Y</applyLabelText>")
            sb.Append("<foreignKey>")
            sb.Append("<columnFKName>RoleUserRole</columnFKName>")
            sb.Append("<columnFKTable>JobApplicationSystem.Business.RoleTable, JobApplicationSystem.Business</columnFKTable>")
            sb.Append("<columnFKOwner></columnFKOwner>")
            sb.Append("<columnFKColumn>RoleID</columnFKColumn>")
            ' Unlike UserID's computed display expression, a role is shown by the plain RoleName
            ' column of the referenced table.
            sb.Append("<columnFKColumnDisplay>RoleName</columnFKColumnDisplay>")
            sb.Append("<foreignKeyType>Explicit</foreignKeyType>")
            sb.Append("</foreignKey>")
            sb.Append("<applyDFKA>Y</applyDFKA>")
            sb.Append("<applyInitializeInsertingRecord>N</applyInitializeInsertingRecord>")
            sb.Append("<applyInitializeReadingRecord>N</applyInitializeReadingRecord>")
            sb.Append("<applyInitializeUpdatingRecord>N</applyInitializeUpdatingRecord>")
            sb.Append("<applyValidateInsertingRecord>N</applyValidateInsertingRecord>")
            sb.Append("<applyValidateUpdatingRecord>N</applyValidateUpdatingRecord>")
            sb.Append("<applyDefaultValue>N</applyDefaultValue>")
            sb.Append("<insertingRecordFormula></insertingRecordFormula>")
            sb.Append("<readingRecordFormula></readingRecordFormula>")
            sb.Append("<updatingRecordFormula></updatingRecordFormula>")
            sb.Append("<insertingFormula></insertingFormula>")
            sb.Append("<updatingFormula></updatingFormula>")
            sb.Append("</Column>")
            ' The column list closes here, and table-level settings follow.
            sb.Append("</ColumnDefinition>")
            sb.Append("<TableName>UserRole</TableName>")
            sb.Append("<Version>1</Version>")
            sb.Append("<Owner></Owner>")
            sb.Append("<TableAliasName>UserRole_</TableAliasName>")
            sb.Append("<ConnectionName>DatabaseJobApplication.sdf</ConnectionName>")
            ' Create, edit, delete and view are all set to Y, and each one's Source attribute is
            ' Database.
            sb.Append("<canCreateRecords Source=""Database"">Y</canCreateRecords>")
            sb.Append("<canEditRecords Source=""Database"">Y</canEditRecords>")
            sb.Append("<canDeleteRecords Source=""Database"">Y</canDeleteRecords>")
            sb.Append("<canViewRecords Source=""Database"">Y</canViewRecords>")
            sb.Append("<AppShortName>JobApplicationSystem</AppShortName>")
            sb.Append("<TableCodeName>UserRole</TableCodeName>")
            sb.Append("<FolderName>UserRole</FolderName>")
            sb.Append("<MenuName>User Role</MenuName>")
            sb.Append("<QSPath>../UserRole/UserRole-QuickSelector.aspx</QSPath>")
            sb.Append("<TableStoredProcPrefix></TableStoredProcPrefix>")
            ' RoleRoleID and RoleUserID must match the columnName values above. Renaming either
            ' column means changing it in both places.
            sb.Append("<IsRoleTable>Y</IsRoleTable>")
            sb.Append("<RoleRoleID>RoleID</RoleRoleID>")
            sb.Append("<RoleUserID>UserID</RoleUserID>")
            sb.Append("</XMLDefinition>")
            ' Stored before returning, so the build block runs once and later calls reuse this
            ' string.
            _DefinitionString = sb.ToString()
        End If
        Return _DefinitionString

    End Function


End Class
End Namespace
