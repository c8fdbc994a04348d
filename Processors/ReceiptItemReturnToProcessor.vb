''' <summary>
''' Stores the return-to name and address of a receipt item. Add returns the new row id through
''' RETURNING. Get and delete are keyed by receipt item id, while update is keyed by the record's
''' own id, so UpdateReceiptItemReturnTo needs an entity whose ReceiptItemReturnToId came from Add
''' or Get.
''' </summary>
Public Class ReceiptItemReturnToProcessor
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
    ''' Returns the new record's id.
    ''' </summary>
    Public Function AddReceiptItemReturnTo(returnEntity As ReceiptItemReturnToEntity) As Integer
        ' RETURNING makes the insert produce a one-row result, which Scalar reads as the new id.
        Return Scalar("INSERT INTO receipt_item_return_to (receipt_item_id, name, address) VALUES (@receiptItemId, @name, @address) RETURNING receipt_item_return_to_id",
                      "@receiptItemId", returnEntity.ReceiptItemId, "@name", returnEntity.Name, "@address", returnEntity.Address)
    End Function

    ''' <summary>
    ''' The receipt item's record, or Nothing.
    ''' </summary>
    Public Function GetByReceiptItemId(receiptItemId As Integer) As ReceiptItemReturnToEntity
        ' If several records share the receipt item, only the first row returned is kept.
        Return Query("SELECT * FROM receipt_item_return_to WHERE receipt_item_id = @receiptItemId",
                     Function(row) New ReceiptItemReturnToEntity With {.ReceiptItemReturnToId = row("receipt_item_return_to_id"), .ReceiptItemId = row("receipt_item_id"),
                                                                      .Name = row("name"), .Address = row("address")},
                     "@receiptItemId", receiptItemId).FirstOrDefault()
    End Function

    Public Sub UpdateReceiptItemReturnTo(returnEntity As ReceiptItemReturnToEntity)
        ' An id with no row changes nothing; the affected-row count from Execute is discarded.
        Execute("UPDATE receipt_item_return_to SET receipt_item_id = @receiptItemId, name = @name, address = @address WHERE receipt_item_return_to_id = @id",
                "@id", returnEntity.ReceiptItemReturnToId, "@receiptItemId", returnEntity.ReceiptItemId, "@name", returnEntity.Name, "@address", returnEntity.Address)
    End Sub

    Public Sub DeleteReceiptItemReturnTo(receiptItemId As Integer)
        ' This removes every record of that receipt item, not a single record by its own id.
        Execute("DELETE FROM receipt_item_return_to WHERE receipt_item_id = @receiptItemId", "@receiptItemId", receiptItemId)
    End Sub

#End Region

End Class
