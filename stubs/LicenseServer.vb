''' <summary>
''' Stand-in for the licence server, which is not part of this project. It always refuses: no
''' module is licensed for any server or database.
''' </summary>
Public Class LicenseServer

    Public Shared Function IsLicensed(moduleCode As String, serverName As String, databaseName As String) As Boolean
        Return False
    End Function

End Class
