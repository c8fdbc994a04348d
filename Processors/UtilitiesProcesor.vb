''' <summary>
''' Options (user id 0 stores a global option), the event log, stored secrets, labels, look-up
''' lists and the licence check.
''' </summary>
Public Class UtilitiesProcesor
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
    ''' The stored value, or Nothing when the option is not set.
    ''' </summary>
    Public Function GetOption(criteria As OptionCriteria) As String
        Return Scalar("SELECT option_value FROM options WHERE option_key = @key AND user_id = @userId",
                      "@key", criteria.OptionKey, "@userId", If(criteria.UserId, 0))
    End Function

    ''' <summary>
    ''' True for a stored 1, true, t, yes or y in any case; False otherwise or when not set.
    ''' </summary>
    Public Function GetBooleanOption(criteria As OptionCriteria) As Boolean
        Dim value = GetOption(criteria)
        Return value IsNot Nothing AndAlso {"1", "true", "t", "yes", "y"}.Contains(value.Trim().ToLowerInvariant())
    End Function

    ''' <summary>
    ''' Adds the option or replaces the value of the one with the same key and user.
    ''' </summary>
    Public Sub SetOption(criteria As OptionCriteria)
        Execute("INSERT OR REPLACE INTO options (option_key, user_id, option_value) VALUES (@key, @userId, @value)",
                "@key", criteria.OptionKey, "@userId", If(criteria.UserId, 0), "@value", criteria.OptionValue)
    End Sub

    Public Function DoesOptionExist(criteria As OptionCriteria) As Boolean
        Return Scalar("SELECT COUNT(*) FROM options WHERE option_key = @key AND user_id = @userId",
                      "@key", criteria.OptionKey, "@userId", If(criteria.UserId, 0)) > 0
    End Function

    Public Sub AddEventLog(eventLogArgs As EventLogArgs)
        Execute("INSERT INTO event_log (user_id, event_type, description) VALUES (@userId, @eventType, @description)",
                "@userId", eventLogArgs.UserId, "@eventType", eventLogArgs.EventType, "@description", eventLogArgs.Description)
    End Sub

    Public Function DecryptString(encryptedString As String) As String
        Return Decrypt(encryptedString)
    End Function

    Public Function GetBookLabel() As String
        Return If(GetOption(New OptionCriteria With {.OptionKey = "book_label"}), "Book")
    End Function

    Public Function GetPageLabel() As String
        Return If(GetOption(New OptionCriteria With {.OptionKey = "page_label"}), "Page")
    End Function

    Public Function GetBookTypeComboBoxItems() As List(Of StandardComboBoxItem)
        Return QueryComboBoxItems("SELECT book_type_id AS value, name AS text FROM book_types ORDER BY name")
    End Function

    Public Function GetClassComboBoxItems() As List(Of StandardComboBoxItem)
        Return QueryComboBoxItems("SELECT class_id AS value, name AS text FROM classes ORDER BY name")
    End Function

    Public Function GetCustomerDropDownItems() As List(Of StandardComboBoxItem)
        Return QueryComboBoxItems("SELECT customer_id AS value, name AS text FROM customers ORDER BY name")
    End Function

    ''' <summary>
    ''' Only the departments that the user belongs to.
    ''' </summary>
    Public Function GetDepartmentDropDownItems(userId As Integer) As List(Of StandardComboBoxItem)
        Return QueryComboBoxItems("SELECT d.department_id AS value, d.name AS text FROM departments d " &
                                  "JOIN user_departments ud ON ud.department_id = d.department_id WHERE ud.user_id = @userId ORDER BY d.name",
                                  "@userId", userId)
    End Function

    Public Function GetInstrumentGroupComboBoxItems() As List(Of StandardComboBoxItem)
        Return QueryComboBoxItems("SELECT instrument_group_id AS value, name AS text FROM instrument_groups ORDER BY name")
    End Function

    ''' <summary>
    ''' Asks the licence server.
    ''' </summary>
    Public Function IsLicensedFor(moduleCode As String, serverName As String, databaseName As String) As Boolean
        Return LicenseServer.IsLicensed(moduleCode, serverName, databaseName)
    End Function

#End Region

End Class
