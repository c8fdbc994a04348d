Namespace POCO

    ''' <summary>
    ''' TerminationDocumentId is nullable, so a lien can exist without a termination document;
    ''' LienTerminationArguments pairs a list of these liens with one such id.
    ''' </summary>
    Public Class Lien
        Public Property LienId As Integer
        Public Property TitleId As Integer
        Public Property DocumentId As Integer
        Public Property HolderName As String
        Public Property IsReleased As Boolean
        Public Property TerminationDocumentId As Integer?
    End Class

    Public Class TitleLien
        Public Property TitleId As Integer
        Public Property TitleNumber As String
        Public Property Lien As Lien
    End Class

    ''' <summary>
    ''' InstrumentProcessor fills ReportType from the stored report_type number.
    ''' </summary>
    Public Class ReportDefinition
        Public Property ReportDefinitionId As Integer
        Public Property Name As String
        Public Property ReportType As Enums.ReportTypes
    End Class

    ''' <summary>
    ''' The report definition that an instrument type prints for one report type.
    ''' </summary>
    Public Class InstrumentForm
        Public Property InstrumentTypeId As Integer
        Public Property ReportType As Enums.ReportTypes
        Public Property ReportDefinitionId As Integer
        Public Property Name As String
    End Class

    Public Class DocumentWorkflowState
        Public Property DocumentId As Integer
        Public Property WorkflowState As String
        Public Property StateDate As Date
    End Class

    ''' <summary>
    ''' LegalsProcessor fills these, with several per document possible, ordered by document and
    ''' then by legal_id.
    ''' </summary>
    Public Class Legal
        Public Property DocumentId As Integer
        Public Property SurveyName As String
        Public Property Description As String
    End Class

    ''' <summary>
    ''' FeeAndReceptionReportData keeps primary and other grantors and grantees in separate lists of
    ''' this type.
    ''' </summary>
    Public Class Party
        Public Property DocumentId As Integer
        Public Property PartyType As Enums.PartyTypes
        Public Property Name As String
        Public Property Address As String
        Public Property IsPrimary As Boolean
    End Class

    ''' <summary>
    ''' AccountProcessor builds one item for each document and revenue account pair, with Amount the
    ''' SUM of that pair's fees.
    ''' </summary>
    Public Class RevenueAccountBreakdown
        Public Property DocumentId As Integer
        Public Property RevenueAccount As String
        Public Property Amount As Decimal
    End Class

    Public Class RelatedDocument
        Public Property DocumentId As Integer
        Public Property RelatedDocumentId As Integer
        Public Property RelatedDocumentNumber As String
    End Class

End Namespace

Namespace POCO.Lookups

    ''' <summary>
    ''' QueryComboBoxItems fills Value and Text from columns aliased value and text, so every lookup
    ''' query must use those two aliases.
    ''' </summary>
    Public Class StandardComboBoxItem
        Public Property Value As Integer
        Public Property Text As String
    End Class

End Namespace

Namespace Entities

    ''' <summary>
    ''' UpdateMarriageLicenseSettings stores only MarriageFieldTypeId and IsRequired, matched by
    ''' MarriageStateFieldId; changes to the other properties are not saved.
    ''' </summary>
    Public Class MarriageStateFieldEntity
        Public Property MarriageStateFieldId As Integer
        Public Property MarriageState As Enums.MarriageStates
        Public Property Context As Enums.FieldValidationContexts
        Public Property FieldName As String
        Public Property MarriageFieldTypeId As Integer
        Public Property IsRequired As Boolean
    End Class

    ''' <summary>
    ''' ReceiptItemReturnToProcessor finds and deletes these by ReceiptItemId but updates them by
    ''' ReceiptItemReturnToId.
    ''' </summary>
    Public Class ReceiptItemReturnToEntity
        Public Property ReceiptItemReturnToId As Integer
        Public Property ReceiptItemId As Integer
        Public Property Name As String
        Public Property Address As String
    End Class

    ''' <summary>
    ''' The formula names its fee inputs by their one-letter codes.
    ''' </summary>
    Public Class FeeStructureEntity
        Public Property FeeStructureId As Integer
        Public Property Name As String
        Public Property Formula As String
    End Class

End Namespace

Namespace ExportClasses.FeeStructures

    ''' <summary>
    ''' GetFeeInputsForExport treats FeeInputCode as a substring of the formula, so a code counts as
    ''' used wherever it appears in the formula text.
    ''' </summary>
    Public Class FeeInput
        Public Property FeeInputCode As String
        Public Property Name As String
    End Class

    ''' <summary>
    ''' GetFeeStructuresForExport and GetFeeInputsForExport take the same id list, one returning the
    ''' structures and the other the inputs they use.
    ''' </summary>
    Public Class FeeSetupExport
        Public Property FeeInputs As List(Of FeeInput)
        Public Property FeeStructures As List(Of Entities.FeeStructureEntity)
    End Class

End Namespace
