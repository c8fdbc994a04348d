Namespace Reports.Criteria

    ''' <summary>
    ''' Selects the documents recorded from StartDate to EndDate, both days included; the flags
    ''' choose the report's optional sections.
    ''' </summary>
    Public Class FeeAndReceptionReportCriteria(Of T)
        Public Property StartDate As Date
        Public Property EndDate As Date
        Public Property ShowAccountBreakdown As Boolean
        Public Property ShowAddresses As Boolean
        Public Property ShowAllParties As Boolean
        Public Property ShowLegals As Boolean
        Public Property ShowRelatedDocuments As Boolean
        ''' <summary>
        ''' This flag and the character below, like ExcludePrimary and OnlyPrimary, have the same
        ''' types as PartyCriteria's Deliminate, DeliminateChar, ExcludePrimary and OnlyPrimary.
        ''' </summary>
        Public Property TransposeFirstAndLastName As Boolean
        Public Property TranspositionDeliminateCharachter As Char
        Public Property ExcludePrimary As Boolean
        Public Property OnlyPrimary As Boolean
    End Class

End Namespace

Namespace Reports.POCO

    Public Class BusinessRegistrationReportItem
        Public Property BusinessRegistrationId As Integer
        Public Property BusinessName As String
        Public Property OwnerName As String
        Public Property ExpirationDate As Date
    End Class

    Public Class CPLRenewalReportItem
        Public Property CPLId As Integer
        Public Property LicenseNumber As String
        Public Property HolderName As String
        Public Property ExpirationDate As Date
    End Class

    ''' <summary>
    ''' There is one item per document in the report; the other lists of FeeAndReceptionReportData
    ''' tie to it by DocumentId.
    ''' </summary>
    Public Class FeeAndReceptionReportIntermediateItem
        Public Property DocumentId As Integer
        Public Property DocumentNumber As String
        Public Property RecordedDate As Date
        Public Property InstrumentType As String
    End Class

    ''' <summary>
    ''' Documents is the main list; every other list holds rows keyed by DocumentId, such as account
    ''' breakdowns and legals, which are matched back to a document.
    ''' </summary>
    Public Class FeeAndReceptionReportData
        Public Property Documents As List(Of FeeAndReceptionReportIntermediateItem)
        Public Property RevenueAccountsBreakdown As List(Of RevenueAccountBreakdown)
        Public Property PrimaryGrantors As List(Of Party)
        Public Property PrimaryGrantees As List(Of Party)
        Public Property Grantors As List(Of Party)
        Public Property Grantees As List(Of Party)
        Public Property Legals As List(Of Legal)
        ''' <summary>
        ''' RelatedDocument has both a DocumentId and a RelatedDocumentId, so one type serves links
        ''' in either direction across these two lists.
        ''' </summary>
        Public Property RelatedToDocuments As List(Of RelatedDocument)
        Public Property RelatedFromDocuments As List(Of RelatedDocument)
    End Class

    ''' <summary>
    ''' A roll-up for each instrument type: how many documents it has and the total of their fees.
    ''' </summary>
    Public Class FeeAndReceptionReportInstrumentSummary
        Public Property InstrumentType As String
        Public Property DocumentCount As Integer
        Public Property TotalFees As Decimal
    End Class

End Namespace
