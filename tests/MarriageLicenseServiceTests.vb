''' <summary>
''' Tests MarriageLicenseService's field queries, saving of field settings and state name parsing.
''' In the fixture, each field row holds an id, a state, a context, a name, a type and a required
''' flag. State 1 is Application, and context 2 is Entry. The validation settings show the
''' Application fields of context 1, and saving them changes their type and required flag.
''' </summary>
Public Class MarriageLicenseServiceTests

    Private Const _fields As String = "INSERT INTO marriage_field_types VALUES (1, 'Text'), (2, 'Date');" &
        "INSERT INTO marriage_state_fields VALUES (1, 1, 1, 'Bride Name', 1, 1), (2, 1, 2, 'Bride Name', 1, 0), (3, 2, 1, 'License Date', 2, 1), (4, 1, 1, 'Groom Birth Date', 2, 0);"

    <Fact>
    Public Sub FieldsOfAStateInAContext()
        Dim fields = New MarriageLicenseService(TestDatabase.Create(_fields)).GetMarriageFieldsForState(MarriageStates.Application, FieldValidationContexts.Entry)
        ' Only field 2 is Application in the Entry context; its required flag of 0 reads back as
        ' False.
        Assert.Equal({"2 Bride Name 1 False"}, fields.Select(Function(field) $"{field.MarriageStateFieldId} {field.FieldName} {field.MarriageFieldTypeId} {field.IsRequired}"))
    End Sub

    <Fact>
    Public Sub ValidationSettingsLoadWhatIsSaved()
        Dim service As New MarriageLicenseService(TestDatabase.Create(_fields))
        Dim info = service.GetMarriageFieldValidationSettingsInitializationInfo(MarriageStates.Application)
        ' Field types are sorted by name, so Date comes before Text.
        Assert.Equal({"Date", "Text"}, info.MarriageFieldTypes.Select(Function(fieldType) fieldType.Text))
        Assert.Equal({1, 4}, info.MarriageFields.Select(Function(field) field.MarriageStateFieldId))

        info.MarriageFields(1).IsRequired = True
        ' Field 4 is changed from Date to Text and marked required. Field 1 already had type 1 and
        ' was required, so both rows read back as "1 True".
        info.MarriageFields(1).MarriageFieldTypeId = 1
        service.UpdateMarriageLicenseSettings(info.MarriageFields)

        Dim saved = service.GetMarriageFieldValidationSettingsInitializationInfo(MarriageStates.Application).MarriageFields
        Assert.Equal({"1 True", "1 True"}, saved.Select(Function(field) $"{field.MarriageFieldTypeId} {field.IsRequired}"))
    End Sub

    <Fact>
    Public Sub MarriageStateFromTextRefusesTextThatNamesNone()
        Dim service As New MarriageLicenseService(TestDatabase.Create())
        ' Lower-case text still finds the state.
        Assert.Equal(MarriageStates.License, service.GetMarriageStateFromString("license"))
        Assert.Throws(Of ArgumentException)(Sub() service.GetMarriageStateFromString("Divorce"))
        ' Numeric text is refused as well as unknown names.
        Assert.Throws(Of ArgumentException)(Sub() service.GetMarriageStateFromString("7"))
    End Sub

End Class
