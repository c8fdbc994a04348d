''' <summary>
''' Tests the receipt return-to records and the fee setup export and import. The fee fixture has
''' three inputs, P, N and X, and three structures whose formulas use those codes. The export keeps
''' only the inputs that the chosen formulas use. The import checks report which structures already
''' exist and which input codes are not stored yet, so only the missing ones are added.
''' </summary>
Public Class ReceiptServiceTests

    Private Const _fees As String = "INSERT INTO fee_inputs VALUES ('P', 'Pages'), ('N', 'Names'), ('X', 'Extra');" &
        "INSERT INTO fee_structures VALUES (1, 'Deed', 'P*5+N*1'), (2, 'Copy', 'P*1'), (3, 'Plat', 'X*20');"

    <Fact>
    Public Sub ReturnToRecordsAreAddedReadUpdatedAndDeleted()
        Dim service As New ReceiptItemReturnToService(TestDatabase.Create())
        ' The add returns the new record's id, but later reads and the delete go by receipt item
        ' id 40.
        Dim id = service.AddReceiptItemReturnTo(New ReceiptItemReturnToEntity With {.ReceiptItemId = 40, .Name = "Title Co", .Address = "1 Main St"})
        Dim record = service.GetByReceiptItemId(40)
        Assert.Equal($"{id} Title Co 1 Main St", $"{record.ReceiptItemReturnToId} {record.Name} {record.Address}")

        record.Address = "9 Elm St"
        service.UpdateReceiptItemReturnTo(record)
        Assert.Equal("9 Elm St", service.GetByReceiptItemId(40).Address)

        service.DeleteReceiptItemReturnTo(40)
        ' After the delete, the lookup returns Nothing.
        Assert.Null(service.GetByReceiptItemId(40))
    End Sub

    <Fact>
    Public Sub FeeSetupExportHoldsTheChosenStructuresAndTheInputsTheyUse()
        Dim export = New ReceiptService(TestDatabase.Create(_fees)).GetFeeInputSetupDataForExport(New List(Of Integer) From {1, 2})
        ' Structures 1 and 2 come back in id order.
        Assert.Equal({"Deed", "Copy"}, export.FeeStructures.Select(Function(feeStructure) feeStructure.Name))
        ' Only N and P appear, sorted by code. X is used only by the Plat formula, which was not
        ' chosen.
        Assert.Equal({"N Names", "P Pages"}, export.FeeInputs.Select(Function(input) $"{input.FeeInputCode} {input.Name}"))
    End Sub

    <Fact>
    Public Sub FeeSetupImportStoresWhatTheChecksFindMissing()
        Dim service As New ReceiptService(TestDatabase.Create(_fees))
        ' "Lien" is not stored and "P" already exists, so each list holds only the other name.
        Assert.Equal({"Deed"}, service.GetMatchingFeeStructures(New List(Of String) From {"Deed", "Lien"}))
        Assert.Equal({"M"}, service.GetUnmatchedFeeInputs(New List(Of String) From {"P", "M"}))

        service.AddMissingFeeInputsFromFeeStructureImport(New List(Of FeeInput) From {New FeeInput With {.FeeInputCode = "M", .Name = "Maps"}})
        service.AddFeeStructureEntities(New List(Of FeeStructureEntity) From {New FeeStructureEntity With {.Name = "Lien", .Formula = "M*3"}})

        ' Once M and Lien are added, both names match and no input codes are missing.
        Assert.Equal({"Deed", "Lien"}, service.GetMatchingFeeStructures(New List(Of String) From {"Deed", "Lien"}))
        Assert.Empty(service.GetUnmatchedFeeInputs(New List(Of String) From {"P", "M"}))
    End Sub

    <Fact>
    Public Sub FeeInputNameFromItsCode()
        ' The code is passed as a Char and returns the input's name.
        Assert.Equal("Names", New ReceiptService(TestDatabase.Create(_fees)).ConvertFeeInputCodeToName("N"c))
    End Sub

End Class
