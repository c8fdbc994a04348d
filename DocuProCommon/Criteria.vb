Namespace Criteria

    ''' <summary>
    ''' An option with UserId set is that user's own; without it the option is global.
    ''' </summary>
    Public Class OptionCriteria
        Public Property UserId As Integer?
        Public Property OptionKey As String
        Public Property OptionValue As String
    End Class

    ''' <summary>
    ''' Names the title whose liens are wanted.
    ''' </summary>
    Public Class LienCriteria
        Public Property TitleId As Integer
    End Class

    Public Class TitleLienCriteria
        Public Property DocumentId As Integer?
    End Class

    Public Class LegalsCriteria
        Public Property DocumentIdFilter As List(Of Int32)
    End Class

    ''' <summary>
    ''' With Deliminate set, a name stored as last name, DeliminateChar, first name is given as
    ''' first name then last name.
    ''' </summary>
    Public Class PartyCriteria
        Public Property Deliminate As Boolean
        Public Property DeliminateChar As Char
        Public Property DocumentIds As List(Of Int32)
        Public Property ExcludePrimary As Boolean
        Public Property OnlyPrimary As Boolean
        Public Property PartyType As Enums.PartyTypes
    End Class

End Namespace

Namespace Arguments

    Public Class LienTerminationArguments
        Public Property Liens As List(Of POCO.Lien)
        Public Property TerminationDocumentId As Integer?
    End Class

    Public Class EventLogArgs
        Public Property UserId As Integer
        Public Property EventType As String
        Public Property Description As String
    End Class

End Namespace
