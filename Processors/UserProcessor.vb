''' <summary>
''' Held by UserService, which makes no call on it yet.
''' </summary>
Public Class UserProcessor
    Inherits ProcessorBase

#Region "Constructors"

    Sub New()
        MyBase.New(DefaultConnectionString)
    End Sub

    Sub New(connectionString As String)
        MyBase.New(connectionString)
    End Sub

#End Region

End Class
