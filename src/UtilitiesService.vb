' Wraps the utilities and security processors for event logging, string decryption, reading and
' writing configuration options, and building the start page's initialization info. GetOption,
' GetBooleanOption and SetOption check the criteria and its key before forwarding, and SetOption
' also requires a value. The start-page info combines several option reads with two authorization
' checks, replaces blank options with fixed defaults and accepts a configured maximum record count
' only from 50 upward. Both processors are created lazily from the same connection string.
Imports DocuProCommon.Criteria
Imports DocuProCommon.POCO.InitializationInfo
Imports DocuProCommon.Arguments
Imports DocuProCommon.Core
Imports Processors

Public Class UtilitiesService

#Region "Fields"

    Private _utilitiesProcessor As Lazy(Of UtilitiesProcesor)

    Private _securityProcessor As Lazy(Of SecurityProcessor)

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

#Region "Public Methods"

    Public Sub AddEventLog(eventLogArgs As EventLogArgs)

        _utilitiesProcessor.Value.AddEventLog(eventLogArgs)

    End Sub


    ''' <summary>
    ''' Checks only that the input is not null or empty; the decryption itself is done by the
    ''' utilities processor.
    ''' </summary>
    Public Function DecryptString(encryptedString As String) As String
        Argument.IsNotNullOrEmpty(encryptedString, "encryptedString")

        Return _utilitiesProcessor.Value.DecryptString(encryptedString)
    End Function

    Public Function DoesOptionExist(criteria As OptionCriteria) As Boolean

        Return _utilitiesProcessor.Value.DoesOptionExist(criteria)

    End Function

    Public Function GetBooleanOption(criteria As OptionCriteria) As Boolean

        Argument.IsNotNull(criteria, "criteria")
        Argument.IsNotNullOrEmpty(criteria.OptionKey, "criteria.optionKey")

        Return _utilitiesProcessor.Value.GetBooleanOption(criteria)
    End Function

    Public Function GetOption(criteria As OptionCriteria) As String

        Argument.IsNotNull(criteria, "criteria")
        Argument.IsNotNullOrEmpty(criteria.OptionKey, "criteria.optionKey")
        Return _utilitiesProcessor.Value.GetOption(criteria)
    End Function

    ''' <summary>
    ''' One OptionCriteria instance is reused for every lookup, so OptionKey must be set immediately
    ''' before each GetOption or GetBooleanOption call. All string options are read before the
    ''' defaults are applied.
    ''' </summary>
    Public Function GetStartPageInitializationInfo(userID As Int32) As StartPageInitializationInfo
        Argument.IsNotNullOrEmpty(userID, "userId")

        Dim criteria As New OptionCriteria
        Dim initInfo = New StartPageInitializationInfo
        criteria.OptionKey = "assessor_tab_label"
        Dim assessorTabLabel As String = _utilitiesProcessor.Value.GetOption(criteria)
        criteria.OptionKey = "max_locate_docs"
        Dim maxLocateDocs As String = _utilitiesProcessor.Value.GetOption(criteria)

        criteria.OptionKey = "legal_custom1_label"
        Dim legalCustom1Label As String = _utilitiesProcessor.Value.GetOption(criteria)
        criteria.OptionKey = "legal_custom2_label"
        Dim legalCustom2Label As String = _utilitiesProcessor.Value.GetOption(criteria)
        criteria.OptionKey = "legal_custom3_label"
        Dim legalCustom3Label As String = _utilitiesProcessor.Value.GetOption(criteria)

        ' There are two separate permission checks, with the keys "view_res" and
        ' "view_nonvalidated", for the same user id.
        initInfo.CanViewRestrictedDocuments = _securityProcessor.Value.IsUserAuthorized(userID, "view_res")
        initInfo.CanViewNonValidatedDocuments = _securityProcessor.Value.IsUserAuthorized(userID, "view_nonvalidated")
        initInfo.AssessorLabel = If(String.IsNullOrWhiteSpace(assessorTabLabel), "Assessor Number", assessorTabLabel)
        ' A blank option gives 400, and AndAlso keeps CInt from running on it. "30" also gives 400
        ' because it is below 50, "50" gives 50 and "120" gives 120. Text that CInt cannot convert
        ' makes it throw.
        initInfo.MaxRecords = If(Not String.IsNullOrWhiteSpace(maxLocateDocs) AndAlso CInt(maxLocateDocs) >= 50, CInt(maxLocateDocs), 400)
        ' Each custom legal label falls back to "Custom 1", "Custom 2" or "Custom 3" when its
        ' option is blank or whitespace.
        initInfo.CustomLegalLabel1 = If(String.IsNullOrWhiteSpace(legalCustom1Label), "Custom 1", legalCustom1Label)
        initInfo.CustomLegalLabel2 = If(String.IsNullOrWhiteSpace(legalCustom2Label), "Custom 2", legalCustom2Label)
        initInfo.CustomLegalLabel3 = If(String.IsNullOrWhiteSpace(legalCustom3Label), "Custom 3", legalCustom3Label)


        ' The boolean flags reuse the same criteria object, so the key is overwritten before each
        ' call.
        criteria.OptionKey = "show_custom1"
        initInfo.ShowCustomLegalLabel1 = _utilitiesProcessor.Value.GetBooleanOption(criteria)
        criteria.OptionKey = "show_custom2"
        initInfo.ShowCustomLegalLabel2 = _utilitiesProcessor.Value.GetBooleanOption(criteria)
        criteria.OptionKey = "show_custom3"
        initInfo.ShowCustomLegalLabel3 = _utilitiesProcessor.Value.GetBooleanOption(criteria)

        Return initInfo
    End Function

    ''' <summary>
    ''' Unlike the getters, this also requires a non-empty OptionValue.
    ''' </summary>
    Public Sub SetOption(criteria As OptionCriteria)

        Argument.IsNotNull(criteria, "criteria")
        Argument.IsNotNullOrEmpty(criteria.OptionKey, "criteria.optionKey")
        Argument.IsNotNullOrEmpty(criteria.OptionValue, "criteria.optionValue")
        _utilitiesProcessor.Value.SetOption(criteria)

    End Sub

#End Region

#Region "Private Methods"

    Private Sub _InitializeProcessors()

        ' Both wrappers call instance loaders, so each processor is built from the stored
        ' connection string on first use.
        _utilitiesProcessor = New Lazy(Of UtilitiesProcesor)(Function() _LoadUtilitiesProcessor())
        _securityProcessor = New Lazy(Of SecurityProcessor)(Function() _LoadSecurityProcessor())

    End Sub


    Private Function _LoadSecurityProcessor() As SecurityProcessor

        If String.IsNullOrWhiteSpace(_connectionString) Then
            Return New SecurityProcessor()
        Else
            Return New SecurityProcessor(_connectionString)
        End If

    End Function

    Private Function _LoadUtilitiesProcessor() As UtilitiesProcesor

        If String.IsNullOrWhiteSpace(_connectionString) Then
            Return New UtilitiesProcesor()
        Else
            Return New UtilitiesProcesor(_connectionString)
        End If

    End Function


#End Region


End Class
