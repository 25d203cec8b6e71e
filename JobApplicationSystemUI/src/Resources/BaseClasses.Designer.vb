Option Strict On
Option Explicit On

Imports JobApplicationSystem.UI
Imports System

Namespace Global.Resources
    
    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Web.Application.StronglyTypedResourceProxyBuilder", "12.0.0.0"),  _
     System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Friend Class BaseClasses
        
        Private Shared resourceMan As Global.System.Resources.ResourceManager
        
        Private Shared resourceCulture As Global.System.Globalization.CultureInfo
        
        <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")>  _
        Friend Sub New()
            MyBase.New
        End Sub
        
        '''<summary>
        '''  Returns the cached ResourceManager instance used by this class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend Shared ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("Resources.BaseClasses", Global.System.Reflection.Assembly.Load("App_GlobalResources"))
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property
        
        '''<summary>
        '''  Overrides the current thread's CurrentUICulture property for all
        '''  resource lookups using this strongly typed resource class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend Shared Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set
                resourceCulture = value
            End Set
        End Property
        
        Friend Shared ReadOnly Property CategoryFilterInitialText() As String
            Get
                Return ResourceManager.GetString("CategoryFilterInitialText", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ContactDbAdministrator() As String
            Get
                Return ResourceManager.GetString("ContactDbAdministrator", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ContactSystemAdministrator() As String
            Get
                Return ResourceManager.GetString("ContactSystemAdministrator", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Err_AccessData() As String
            Get
                Return ResourceManager.GetString("Err:AccessData", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Err_ButtonError() As String
            Get
                Return ResourceManager.GetString("Err:ButtonError", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Err_CreateRecord() As String
            Get
                Return ResourceManager.GetString("Err:CreateRecord", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Err_DbConcurrency() As String
            Get
                Return ResourceManager.GetString("Err:DbConcurrency", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Err_DbConcurrency_RecordDeleted() As String
            Get
                Return ResourceManager.GetString("Err:DbConcurrency_RecordDeleted", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Err_DbConcurrency_RecordDeleted_Table() As String
            Get
                Return ResourceManager.GetString("Err:DbConcurrency_RecordDeleted_Table", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Err_DbConcurrency_Table() As String
            Get
                Return ResourceManager.GetString("Err:DbConcurrency_Table", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Err_DbConstraintViolated() As String
            Get
                Return ResourceManager.GetString("Err:DbConstraintViolated", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Err_DbConstraintViolated_Custom() As String
            Get
                Return ResourceManager.GetString("Err:DbConstraintViolated_Custom", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Err_DbConstraintViolated_FK() As String
            Get
                Return ResourceManager.GetString("Err:DbConstraintViolated_FK", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Err_DbConstraintViolated_Null() As String
            Get
                Return ResourceManager.GetString("Err:DbConstraintViolated_Null", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Err_DbConstraintViolated_PK() As String
            Get
                Return ResourceManager.GetString("Err:DbConstraintViolated_PK", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Err_DbConstraintViolated_PKInUse() As String
            Get
                Return ResourceManager.GetString("Err:DbConstraintViolated_PKInUse", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Err_DbConstraintViolated_Unique() As String
            Get
                Return ResourceManager.GetString("Err:DbConstraintViolated_Unique", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Err_DeleteFailed() As String
            Get
                Return ResourceManager.GetString("Err:DeleteFailed", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Err_DeleteRecord() As String
            Get
                Return ResourceManager.GetString("Err:DeleteRecord", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Err_DeleteRecords() As String
            Get
                Return ResourceManager.GetString("Err:DeleteRecords", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Err_ExportRecords() As String
            Get
                Return ResourceManager.GetString("Err:ExportRecords", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Err_GetColumnValues() As String
            Get
                Return ResourceManager.GetString("Err:GetColumnValues", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Err_GetNonUniqueRecord() As String
            Get
                Return ResourceManager.GetString("Err:GetNonUniqueRecord", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Err_GetRecord() As String
            Get
                Return ResourceManager.GetString("Err:GetRecord", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Err_GetRecords() As String
            Get
                Return ResourceManager.GetString("Err:GetRecords", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Err_GetStatistics() As String
            Get
                Return ResourceManager.GetString("Err:GetStatistics", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Err_InvalidColumnValue() As String
            Get
                Return ResourceManager.GetString("Err:InvalidColumnValue", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Err_InvalidColumnValueSize() As String
            Get
                Return ResourceManager.GetString("Err:InvalidColumnValueSize", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Err_InvalidDbOperation_ImplicitConversion() As String
            Get
                Return ResourceManager.GetString("Err:InvalidDbOperation_ImplicitConversion", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Err_InvalidDbOperation_ImplicitTruncation() As String
            Get
                Return ResourceManager.GetString("Err:InvalidDbOperation_ImplicitTruncation", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Err_InvalidEnumValueString() As String
            Get
                Return ResourceManager.GetString("Err:InvalidEnumValueString", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Err_InvalidFKValue() As String
            Get
                Return ResourceManager.GetString("Err:InvalidFKValue", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Err_InvalidRecordExpression() As String
            Get
                Return ResourceManager.GetString("Err:InvalidRecordExpression", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Err_InvalidRecordFK_WrongTable() As String
            Get
                Return ResourceManager.GetString("Err:InvalidRecordFK_WrongTable", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Err_InvalidRecordId() As String
            Get
                Return ResourceManager.GetString("Err:InvalidRecordId", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Err_InvalidValueForFormattedFvc() As String
            Get
                Return ResourceManager.GetString("Err:InvalidValueForFormattedFvc", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Err_MissingConnectionString() As String
            Get
                Return ResourceManager.GetString("Err:MissingConnectionString", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Err_MustBeFalse() As String
            Get
                Return ResourceManager.GetString("Err:MustBeFalse", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Err_MustBeNonNegative() As String
            Get
                Return ResourceManager.GetString("Err:MustBeNonNegative", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Err_MustBeNumeric() As String
            Get
                Return ResourceManager.GetString("Err:MustBeNumeric", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Err_MustBeNumeric_Int() As String
            Get
                Return ResourceManager.GetString("Err:MustBeNumeric_Int", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Err_MustBePositive() As String
            Get
                Return ResourceManager.GetString("Err:MustBePositive", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Err_MustBeTrue() As String
            Get
                Return ResourceManager.GetString("Err:MustBeTrue", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Err_PKColumnsAssignment() As String
            Get
                Return ResourceManager.GetString("Err:PKColumnsAssignment", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Err_RecordMissingColumn() As String
            Get
                Return ResourceManager.GetString("Err:RecordMissingColumn", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Err_RecordMissingFK() As String
            Get
                Return ResourceManager.GetString("Err:RecordMissingFK", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Err_RecordMissingPK() As String
            Get
                Return ResourceManager.GetString("Err:RecordMissingPK", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Err_TableDoesNotAllowNewRecords() As String
            Get
                Return ResourceManager.GetString("Err:TableDoesNotAllowNewRecords", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Err_TableDoesNotAllowRecordDeletion() As String
            Get
                Return ResourceManager.GetString("Err:TableDoesNotAllowRecordDeletion", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Err_TableDoesNotAllowRecordUpdate() As String
            Get
                Return ResourceManager.GetString("Err:TableDoesNotAllowRecordUpdate", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Err_UiConcurrency() As String
            Get
                Return ResourceManager.GetString("Err:UiConcurrency", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Err_UiConcurrency_RecordDeleted() As String
            Get
                Return ResourceManager.GetString("Err:UiConcurrency_RecordDeleted", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Err_UiUpdate_ContainerFK() As String
            Get
                Return ResourceManager.GetString("Err:UiUpdate_ContainerFK", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Err_UiUpdate_InvalidRecordData() As String
            Get
                Return ResourceManager.GetString("Err:UiUpdate_InvalidRecordData", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Err_UpdateFailed() As String
            Get
                Return ResourceManager.GetString("Err:UpdateFailed", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Err_UpdateRecord() As String
            Get
                Return ResourceManager.GetString("Err:UpdateRecord", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Err_ValidCreditCard() As String
            Get
                Return ResourceManager.GetString("Err:ValidCreditCard", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Err_ValidCreditCardDate() As String
            Get
                Return ResourceManager.GetString("Err:ValidCreditCardDate", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Err_ValidDate() As String
            Get
                Return ResourceManager.GetString("Err:ValidDate", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Err_ValidEmailAddress() As String
            Get
                Return ResourceManager.GetString("Err:ValidEmailAddress", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Err_ValidFileName() As String
            Get
                Return ResourceManager.GetString("Err:ValidFileName", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Err_ValidMinLength() As String
            Get
                Return ResourceManager.GetString("Err:ValidMinLength", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Err_ValidMonetary() As String
            Get
                Return ResourceManager.GetString("Err:ValidMonetary", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Err_ValidNonDecimal() As String
            Get
                Return ResourceManager.GetString("Err:ValidNonDecimal", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Err_ValidPercentage() As String
            Get
                Return ResourceManager.GetString("Err:ValidPercentage", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Err_ValidUrl() As String
            Get
                Return ResourceManager.GetString("Err:ValidUrl", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Err_ValidZipCode() As String
            Get
                Return ResourceManager.GetString("Err:ValidZipCode", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Language() As String
            Get
                Return ResourceManager.GetString("Language", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ListItemNoSelectionText() As String
            Get
                Return ResourceManager.GetString("ListItemNoSelectionText", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ListItemNoSelectionText_RadioButtonList() As String
            Get
                Return ResourceManager.GetString("ListItemNoSelectionText_RadioButtonList", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property MaskedPasswordText() As String
            Get
                Return ResourceManager.GetString("MaskedPasswordText", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Translator_Company() As String
            Get
                Return ResourceManager.GetString("Translator:Company", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Translator_IronSpeedVersion() As String
            Get
                Return ResourceManager.GetString("Translator:IronSpeedVersion", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Translator_Name() As String
            Get
                Return ResourceManager.GetString("Translator:Name", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Translator_OriginalIronSpeedVersion() As String
            Get
                Return ResourceManager.GetString("Translator:OriginalIronSpeedVersion", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Val_InvalidValue() As String
            Get
                Return ResourceManager.GetString("Val:InvalidValue", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Warn_MissingUrlParam() As String
            Get
                Return ResourceManager.GetString("Warn:MissingUrlParam", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Warn_MissingUrlParam_Int() As String
            Get
                Return ResourceManager.GetString("Warn:MissingUrlParam_Int", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Warn_MissingUrlParam_Num() As String
            Get
                Return ResourceManager.GetString("Warn:MissingUrlParam_Num", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Warn_NoRecordSelected() As String
            Get
                Return ResourceManager.GetString("Warn:NoRecordSelected", resourceCulture)
            End Get
        End Property
    End Class
End Namespace
