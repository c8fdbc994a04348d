Namespace Core

    ''' <summary>
    ''' Guard clauses for service arguments. Each throws the matching ArgumentException kind,
    ''' named after the checked argument.
    ''' </summary>
    Public NotInheritable Class Argument

        ''' <summary>
        ''' Throws ArgumentNullException when the value is Nothing.
        ''' </summary>
        Public Shared Sub IsNotNull(value As Object, name As String)
            If value Is Nothing Then Throw New ArgumentNullException(name)
        End Sub

        ''' <summary>
        ''' Throws ArgumentNullException when the value is Nothing and ArgumentException when it is empty.
        ''' </summary>
        Public Shared Sub IsNotNullOrEmpty(value As String, name As String)
            IsNotNull(value, name)
            If value.Length = 0 Then Throw New ArgumentException("Value cannot be empty.", name)
        End Sub

        ''' <summary>
        ''' Also throws ArgumentException for text that is not a number and
        ''' ArgumentOutOfRangeException for a number not above zero.
        ''' </summary>
        Public Shared Sub IsNumericStringNotNullAndGreaterThanZero(value As String, name As String)
            IsNotNullOrEmpty(value, name)
            Dim number As Decimal
            If Not Decimal.TryParse(value, number) Then Throw New ArgumentException("Value must be a number.", name)
            If number <= 0 Then Throw New ArgumentOutOfRangeException(name, value, "Value must be greater than zero.")
        End Sub

    End Class

End Namespace
