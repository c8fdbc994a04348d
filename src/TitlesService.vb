' Reads liens and titles with unreleased liens, and terminates and releases liens. Each method
' checks its criteria or arguments and then forwards them to a titles processor created on first
' use. The connection string starts as String.Empty, so the parameterless constructor leads to the
' processor's own parameterless constructor.
Imports DocuProCommon.Arguments
Imports DocuProCommon.Criteria
Imports DocuProCommon.POCO
Imports Processors
Imports DocuProCommon.Core

Public Class TitlesService

#Region "Fields"

    Private _titlesProcessor As Lazy(Of TitlesProcessor)
    Private ReadOnly _connectionString As String = String.Empty

#End Region

#Region "Constructors"


    Sub New()

        _InitializeProcessors()
    End Sub

    Sub New(connectionString As String)

        _connectionString = connectionString
        _InitializeProcessors()
    End Sub

#End Region

#Region "Private Methods"

    Private Sub _InitializeProcessors()

        ' The lambda calls the instance loader, so the connection string is read only when Value
        ' is first used.
        _titlesProcessor = New Lazy(Of TitlesProcessor)(Function() _LoadTitlesProcessor())

    End Sub

    Private Function _LoadTitlesProcessor() As TitlesProcessor
        If String.IsNullOrWhiteSpace(_connectionString) Then
            Return New TitlesProcessor()
        Else
            Return New TitlesProcessor(_connectionString)
        End If
    End Function

#End Region
    Public Function GetLiens(criteria As LienCriteria) As List(Of Lien)
        Argument.IsNotNull(criteria, "criteria")

        Return _titlesProcessor.Value.GetLiens(criteria)
    End Function

    Public Function GetTitlesWithUnreleasedLiensByDocumentNumber(criteria As TitleLienCriteria) As List(Of TitleLien)
        Argument.IsNotNull(criteria, "criteria")
        ' Both the criteria object and its DocumentId are checked before the processor is reached.
        Argument.IsNotNull(criteria.DocumentId, "criteria.DocumentId")
        Return _titlesProcessor.Value.GetTitlesWithUnreleasedLiensByDocumentNumber(criteria)

    End Function

    Public Sub TerminateAndReleaseLiens(arguments As LienTerminationArguments)
        Argument.IsNotNull(arguments, "arguments")
        ' Termination needs the liens and the termination document id, and each is checked before
        ' the processor runs.
        Argument.IsNotNull(arguments.Liens, "criteria.Liens")
        Argument.IsNotNull(arguments.TerminationDocumentId, "criteria.TerminationDocumentId")
        _titlesProcessor.Value.TerminateAndReleaseLiens(arguments)
    End Sub

End Class
