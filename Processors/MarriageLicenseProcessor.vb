''' <summary>
''' Reads and saves the field settings of marriage records for each state and context, and turns
''' state text into a MarriageStates value. Field lists come from marriage_state_fields in id order.
''' The update writes back only each field's type and required flag, matched by id, all in one
''' transaction.
''' </summary>
Public Class MarriageLicenseProcessor
    Inherits ProcessorBase

#Region "Constructors"

    Sub New()
        MyBase.New(DefaultConnectionString)
    End Sub

    Sub New(connectionString As String)
        MyBase.New(connectionString)
    End Sub

#End Region

#Region "Public Methods"

    Public Function GetMarriageFieldsForState(marriageState As MarriageStates, context As FieldValidationContexts) As List(Of MarriageStateFieldEntity)
        ' The state and context enums are bound and compared by their numbers.
        Return Query("SELECT * FROM marriage_state_fields WHERE marriage_state = @state AND context = @context ORDER BY marriage_state_field_id",
                     Function(row) New MarriageStateFieldEntity With {.MarriageStateFieldId = row("marriage_state_field_id"), .MarriageState = row("marriage_state"),
                                                                     .Context = row("context"), .FieldName = row("field_name"),
                                                                     .MarriageFieldTypeId = row("marriage_field_type_id"), .IsRequired = row("is_required")},
                     "@state", marriageState, "@context", context)
    End Function

    Public Function GetMarriageFieldTypes() As List(Of StandardComboBoxItem)
        Return QueryComboBoxItems("SELECT marriage_field_type_id AS value, name AS text FROM marriage_field_types ORDER BY name")
    End Function

    ''' <summary>
    ''' The state that the text names, in any case; other text throws ArgumentException.
    ''' </summary>
    Public Function GetMarriageStateFromString(stateString As String) As MarriageStates
        Dim state As MarriageStates
        ' TryParse alone accepts numeric text such as "7" as an undefined value, which IsDefined
        ' rejects; " license " trims to License (2), and "2" is also accepted as License.
        If Not [Enum].TryParse(stateString.Trim(), True, state) OrElse Not [Enum].IsDefined(state) Then
            Throw New ArgumentException($"'{stateString}' is not a marriage state.", NameOf(stateString))
        End If
        Return state
    End Function

    ''' <summary>
    ''' Saves each field's type and whether it is required, in one transaction.
    ''' </summary>
    Public Sub UpdateMarriageLicenseSettings(marriageStateFieldEntities As List(Of MarriageStateFieldEntity))
        ' An id with no row updates nothing and raises no error; any failure leaves the
        ' transaction uncommitted, so none of the updates are kept.
        ExecuteInTransaction("UPDATE marriage_state_fields SET marriage_field_type_id = @typeId, is_required = @isRequired WHERE marriage_state_field_id = @id",
                             marriageStateFieldEntities.Select(Function(field) New Object() {"@id", field.MarriageStateFieldId, "@typeId", field.MarriageFieldTypeId, "@isRequired", field.IsRequired}))
    End Sub

#End Region

End Class
