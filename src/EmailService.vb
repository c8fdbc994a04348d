Imports DocuProCommon.Email.InitializationInfo
Imports DocuProCommon.Core
Imports DocuProCommon.Criteria
Imports DocuProCommon.Email
Imports DocuProCommon.Enums
Imports Processors

''' <summary>
''' Service that wraps an email processor and a utilities processor. Neither processor is built
''' until its Value is first read.
''' </summary>
Public Class EmailService

#Region "Variables"

    ''' <summary>
    ''' Lazy email processor.
    ''' </summary>
    Private _emailProcessor As Lazy(Of EmailProcessor)

    ''' <summary>
    ''' Lazy utilities processor.
    ''' </summary>
    Private _utilitiesProcessor As Lazy(Of UtilitiesProcesor)

    ''' <summary>
    ''' The database connection to pass into the processor(s).
    ''' </summary>
    Private ReadOnly _connectionString As String = String.Empty

#End Region

#Region "Constructors"

    ''' <summary>
    ''' Default constructor.
    ''' </summary>
    Public Sub New()
        ' _connectionString keeps its String.Empty initializer here, so both loaders use the
        ' parameterless processor constructors.
        _InitializeProcessors()
    End Sub

    ''' <summary>
    ''' Overloaded constructor, used to handle different database connections.
    ''' </summary>
    ''' <param name="connectionString"></param>
    Public Sub New(ByVal connectionString As String)
        ' The field is ReadOnly, so it can only be set in a constructor. Null, empty or
        ' whitespace values fall back to the default processors.
        _connectionString = connectionString
        _InitializeProcessors()
    End Sub

#End Region

#Region "Private Methods"

    ''' <summary>
    ''' Initialize the processors to be used in the service.
    ''' </summary>
    Private Sub _InitializeProcessors()
        ' A Lazy built from a factory delegate is thread-safe by default. The factory runs
        ' once, on the first Value. If it throws, that exception is cached and rethrown on
        ' every later Value.
        _emailProcessor = New Lazy(Of EmailProcessor)(AddressOf _LoadEmailProcessor)
        _utilitiesProcessor = New Lazy(Of UtilitiesProcesor)(AddressOf _LoadUtilitiesProcessor)
    End Sub

    ''' <summary>
    ''' Based on whether there's a valid connection string, either new up a processor or pass in the connection string.
    ''' </summary>
    ''' <returns></returns>
    Private Function _LoadEmailProcessor() As EmailProcessor
        ' A whitespace-only string counts the same as no connection string.
        Return If(String.IsNullOrWhiteSpace(_connectionString), New EmailProcessor(), New EmailProcessor(_connectionString))
    End Function

    ''' <summary>
    ''' Based on whether there's a valid connection string, either new up a processor or pass in the connection string.
    ''' </summary>
    ''' <returns></returns>
    Private Function _LoadUtilitiesProcessor() As UtilitiesProcesor
        Return If(String.IsNullOrWhiteSpace(_connectionString), New UtilitiesProcesor(), New UtilitiesProcesor(_connectionString))
    End Function

#End Region

#Region "Public Methods"

    ''' <summary>
    ''' Returns true if any email addresses are invalid.
    ''' </summary>
    ''' <returns></returns>
    Public Function AreAnyEmailAddressesInvalid(ByVal emailAddresses As List(Of String)) As Boolean
        Argument.IsNotNull(emailAddresses, "emailAddresses")

        Return _emailProcessor.Value.AreAnyEmailAddressesInvalid(emailAddresses)
    End Function

    ''' <summary>
    ''' Options read with a UserId are per user. Default body, default subject, disclaimer text
    ''' and use_email_disclaimer are read without one. The return type is Object, so callers
    ''' must cast to EmailSearchResultImagesInitializationInfo.
    ''' </summary>
    Public Function GetEmailSearchResultsFormInitializationInfo(ByVal userId As Integer) As Object
        Dim initializationInfo As New EmailSearchResultImagesInitializationInfo

        ' The port is read as text first so it can be converted to a number further down.
        Dim emailPort As String = _utilitiesProcessor.Value.GetOption(New OptionCriteria With {.UserId = userId, .OptionKey = "email_port"})
        initializationInfo.DefaultEmailBody = _utilitiesProcessor.Value.GetOption(New OptionCriteria With {.OptionKey = "email_default_body"})
        initializationInfo.DefaultEmailSubject = _utilitiesProcessor.Value.GetOption(New OptionCriteria With {.OptionKey = "email_default_subject"})
        initializationInfo.EmailDisclaimer = _utilitiesProcessor.Value.GetOption(New OptionCriteria With {.OptionKey = "email_disclaimer"})
        initializationInfo.EmailFromAddress = _utilitiesProcessor.Value.GetOption(New OptionCriteria With {.UserId = userId, .OptionKey = "email_address"})
        initializationInfo.EmailFromName = _utilitiesProcessor.Value.GetOption(New OptionCriteria With {.UserId = userId, .OptionKey = "email_name"})
        initializationInfo.EmailPassword = _utilitiesProcessor.Value.GetOption(New OptionCriteria With {.UserId = userId, .OptionKey = "email_pass"})
        ' Val reads the leading number, and anything not above zero becomes 0. For example
        ' "587" gives 587, "587x" gives 587, and "abc" or "-25" give 0. CInt rounds halves to
        ' even, so "24.5" gives 24. Values above Integer.MaxValue make CInt throw
        ' OverflowException.
        initializationInfo.EmailPort = CInt(If(Val(emailPort) > 0, Val(emailPort), 0))
        initializationInfo.EmailRequiresAuthorization = _utilitiesProcessor.Value.GetBooleanOption(New OptionCriteria With {.UserId = userId, .OptionKey = "email_auth"})
        initializationInfo.EmailServer = _utilitiesProcessor.Value.GetOption(New OptionCriteria With {.UserId = userId, .OptionKey = "email_server"})
        initializationInfo.EmailsIncludeDisclaimer = _utilitiesProcessor.Value.GetBooleanOption(New OptionCriteria With {.OptionKey = "use_email_disclaimer"})
        initializationInfo.EmailUsingSSL = _utilitiesProcessor.Value.GetBooleanOption(New OptionCriteria With {.UserId = userId, .OptionKey = "email_ssl"})
        initializationInfo.EmailUsername = _utilitiesProcessor.Value.GetOption(New OptionCriteria With {.UserId = userId, .OptionKey = "email_user"})
        initializationInfo.FormState = _utilitiesProcessor.Value.GetOption(New OptionCriteria With {.UserId = userId, .OptionKey = "email_document_search_results_form_state"})
        initializationInfo.SendEmailConfirmations = _utilitiesProcessor.Value.GetBooleanOption(New OptionCriteria With {.UserId = userId, .OptionKey = "email_confirm"})

        Return initializationInfo
    End Function

    ''' <summary>
    ''' Returns true if an email address is valid.
    ''' </summary>
    ''' <param name="emailAddress"></param>
    ''' <returns></returns>
    Public Function IsEmailAddressValid(ByVal emailAddress As String) As Boolean
        ' The address goes to the processor unchecked, so null or empty input is handled, or
        ' not, by the processor.
        Return _emailProcessor.Value.IsEmailAddressValid(emailAddress)
    End Function

#End Region

End Class
