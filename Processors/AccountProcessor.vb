''' <summary>
''' Reads each document's fees, summed per revenue account, through ProcessorBase's query helper.
''' </summary>
Public Class AccountProcessor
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

    ''' <summary>
    ''' Each document's fees summed by revenue account.
    ''' </summary>
    Public Function GetRevenueAccountBreakdownsByDocumentId(documentIds As List(Of Int32)) As List(Of RevenueAccountBreakdown)
        ' json_each expands the serialized id list; a document with no fees gives no row, and an
        ' empty list gives an empty result. For example, fees of 5 and 7 on account A for document
        ' 3 give one row: 3, A, 12.
        Return Query("SELECT document_id, revenue_account, SUM(amount) AS amount FROM document_fees WHERE document_id IN (SELECT value FROM json_each(@ids)) " &
                     "GROUP BY document_id, revenue_account ORDER BY document_id, revenue_account",
                     Function(row) New RevenueAccountBreakdown With {.DocumentId = row("document_id"), .RevenueAccount = row("revenue_account"), .Amount = row("amount")},
                     "@ids", documentIds)
    End Function

#End Region

End Class
