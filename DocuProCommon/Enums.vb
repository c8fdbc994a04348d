Namespace Enums

    ''' <summary>
    ''' Each member is stored and read back by its number in report_type columns, so renumbering a
    ''' member detaches rows already saved.
    ''' </summary>
    Public Enum ReportTypes
        CPLRenewal = 1
        BusinessRegistrationRenewal = 2
        BusinessRegistrationForm = 3
    End Enum

    Public Enum MarriageStates
        Application = 1
        License = 2
        Certificate = 3
    End Enum

    Public Enum FieldValidationContexts
        Setup = 1
        Entry = 2
    End Enum

    Public Enum PartyTypes
        Grantor = 1
        Grantee = 2
    End Enum

End Namespace
