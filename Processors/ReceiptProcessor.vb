''' <summary>
''' Fee inputs are keyed by a one-letter code; a fee structure uses the inputs whose codes its
''' formula holds.
''' </summary>
Public Class ReceiptProcessor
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

    Public Sub AddFeeStructureEntities(feeStructureEntities As List(Of FeeStructureEntity))
        ExecuteInTransaction("INSERT INTO fee_structures (name, formula) VALUES (@name, @formula)",
                             feeStructureEntities.Select(Function(feeStructure) New Object() {"@name", feeStructure.Name, "@formula", feeStructure.Formula}))
    End Sub

    ''' <summary>
    ''' Adds the inputs whose codes are not stored yet.
    ''' </summary>
    Public Sub AddMissingFeeInputsFromFeeStructureImport(feeInputsToAdd As List(Of FeeInput))
        ExecuteInTransaction("INSERT OR IGNORE INTO fee_inputs (fee_input_code, name) VALUES (@code, @name)",
                             feeInputsToAdd.Select(Function(input) New Object() {"@code", input.FeeInputCode, "@name", input.Name}))
    End Sub

    Public Function ConvertFeeInputCodeToName(feeInputCode As Char) As String
        Return Scalar("SELECT name FROM fee_inputs WHERE fee_input_code = @code", "@code", CStr(feeInputCode))
    End Function

    ''' <summary>
    ''' The inputs that the given fee structures use.
    ''' </summary>
    Public Function GetFeeInputsForExport(feeStructureIds As List(Of Integer)) As List(Of FeeInput)
        Return Query("SELECT * FROM fee_inputs i WHERE EXISTS (SELECT 1 FROM fee_structures s WHERE s.fee_structure_id IN (SELECT value FROM json_each(@ids)) " &
                     "AND instr(s.formula, i.fee_input_code) > 0) ORDER BY i.fee_input_code",
                     Function(row) New FeeInput With {.FeeInputCode = row("fee_input_code"), .Name = row("name")}, "@ids", feeStructureIds)
    End Function

    Public Function GetFeeStructuresForExport(feeStructureIds As List(Of Integer)) As List(Of FeeStructureEntity)
        Return Query("SELECT * FROM fee_structures WHERE fee_structure_id IN (SELECT value FROM json_each(@ids)) ORDER BY fee_structure_id",
                     Function(row) New FeeStructureEntity With {.FeeStructureId = row("fee_structure_id"), .Name = row("name"), .Formula = row("formula")},
                     "@ids", feeStructureIds)
    End Function

    ''' <summary>
    ''' The given names that a stored fee structure has.
    ''' </summary>
    Public Function GetMatchingFeeStructures(feeStructureNamesToFind As List(Of String)) As List(Of String)
        Return Query("SELECT name FROM fee_structures WHERE name IN (SELECT value FROM json_each(@names)) ORDER BY name",
                     Function(row) CStr(row("name")), "@names", feeStructureNamesToFind)
    End Function

    ''' <summary>
    ''' The given codes that no stored fee input has.
    ''' </summary>
    Public Function GetUnmatchedFeeInputs(feeInputCodesToCheck As List(Of String)) As List(Of String)
        Return Query("SELECT value FROM json_each(@codes) WHERE value NOT IN (SELECT fee_input_code FROM fee_inputs)",
                     Function(row) CStr(row("value")), "@codes", feeInputCodesToCheck)
    End Function

#End Region

End Class
