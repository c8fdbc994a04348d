Namespace POCO.InitializationInfo

    ''' <summary>
    ''' MarriageFieldTypes has the shape GetMarriageFieldTypes returns, with Value holding a
    ''' marriage_field_type_id; each entry of MarriageFields refers to one of those ids through its
    ''' MarriageFieldTypeId.
    ''' </summary>
    Public Class MarriageFieldValidationInitializationInfo
        Public Property MarriageFieldTypes As List(Of StandardComboBoxItem)
        Public Property MarriageFields As List(Of Entities.MarriageStateFieldEntity)
    End Class

    ''' <summary>
    ''' The three custom legal labels pair by number with the three Show flags.
    ''' </summary>
    Public Class StartPageInitializationInfo
        Public Property CanViewRestrictedDocuments As Boolean
        Public Property CanViewNonValidatedDocuments As Boolean
        Public Property AssessorLabel As String
        Public Property MaxRecords As Integer
        Public Property CustomLegalLabel1 As String
        Public Property CustomLegalLabel2 As String
        Public Property CustomLegalLabel3 As String
        Public Property ShowCustomLegalLabel1 As Boolean
        Public Property ShowCustomLegalLabel2 As Boolean
        Public Property ShowCustomLegalLabel3 As Boolean
    End Class

End Namespace

Namespace Email.InitializationInfo

    ''' <summary>
    ''' Holds both the mail server settings (server, port, SSL, credentials) and the default message
    ''' text; the disclaimer text is a separate field from the EmailsIncludeDisclaimer flag.
    ''' </summary>
    Public Class EmailSearchResultImagesInitializationInfo
        Public Property DefaultEmailBody As String
        Public Property DefaultEmailSubject As String
        Public Property EmailDisclaimer As String
        Public Property EmailFromAddress As String
        Public Property EmailFromName As String
        Public Property EmailPassword As String
        Public Property EmailPort As Integer
        Public Property EmailRequiresAuthorization As Boolean
        Public Property EmailServer As String
        Public Property EmailsIncludeDisclaimer As Boolean
        Public Property EmailUsingSSL As Boolean
        Public Property EmailUsername As String
        Public Property FormState As String
        Public Property SendEmailConfirmations As Boolean
    End Class

End Namespace

Namespace OptionsForms.InitializationInfo

    ''' <summary>
    ''' There is one list of choices and one selected value for each of the three ReportTypes
    ''' members, in the enum's order: CPLRenewal, BusinessRegistrationRenewal,
    ''' BusinessRegistrationForm.
    ''' </summary>
    Public Class InstrumentOptionsInitializationInfo
        Public Property CPLRenewalFormatOptions As List(Of StandardComboBoxItem)
        Public Property SelectedCPLRenewalFormat As Integer
        Public Property BusinessRegistrationRenewalFormatOptions As List(Of StandardComboBoxItem)
        Public Property SelectedBusinessRegistrationRenewalFormat As Integer
        Public Property BusinessRegistrationFormFormatOptions As List(Of StandardComboBoxItem)
        Public Property SelectedBusinessRegistrationFormFormat As Integer
    End Class

End Namespace

Namespace Reports.InitializationInfo

    ''' <summary>
    ''' ShowVolCert and VolCertLabelText are the only settings this class carries for the tract
    ''' index report.
    ''' </summary>
    Public Class TractIndexReportInitializationInfo
        Public Property ShowVolCert As Boolean
        Public Property VolCertLabelText As String
    End Class

End Namespace

Namespace ReportCriteriaForms.InitializationInfo

    ''' <summary>
    ''' Gathers what the fee and reception report form needs up front: its filter lookups as
    ''' StandardComboBoxItem lists, its labels and flags, and the legals subreport settings.
    ''' </summary>
    Public Class FeeAndReceptionReportFormInitializationInfo
        Public Property AssessorTabLabel As String
        Public Property AuthorizedToViewRestrictedDocuments As Boolean
        Public Property BookLabel As String
        Public Property BookTypes As List(Of StandardComboBoxItem)
        Public Property Classes As List(Of StandardComboBoxItem)
        Public Property CountyName As String
        Public Property Customers As List(Of StandardComboBoxItem)
        Public Property Departments As List(Of StandardComboBoxItem)
        Public Property Disclaimer As String
        Public Property InstrumentTypes As List(Of StandardComboBoxItem)
        Public Property IsLicensedForExtendedFieldsModule As Boolean
        Public Property PageLabel As String
        Public Property ShowVolumeCert As Boolean
        Public Property UseMetesAndBounds As Boolean
        Public Property UseLongTimeFormat As Boolean
        ''' <summary>
        ''' Carries the legals subreport's settings as one nested object.
        ''' </summary>
        Public Property LegalsSubreportInitializationInfo As FeeAndReceptionLegalsSubreportInitializationInfo
    End Class

    ''' <summary>
    ''' The custom labels pair by number with the Show flags, as in StartPageInitializationInfo.
    ''' </summary>
    Public Class FeeAndReceptionLegalsSubreportInitializationInfo
        Public Property CustomLabel1 As String
        Public Property CustomLabel2 As String
        Public Property CustomLabel3 As String
        Public Property LegalSubdivisionOnly As Boolean
        Public Property ShowCustomLabel1 As Boolean
        Public Property ShowCustomLabel2 As Boolean
        Public Property ShowCustomLabel3 As Boolean
        Public Property UseTownshipSectionRange As Boolean
    End Class

End Namespace
