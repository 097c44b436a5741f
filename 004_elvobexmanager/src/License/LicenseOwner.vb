' Holds the name fields of a license owner (company, last name, first name and title) as plain
' read/write properties with no checks, so Nothing and empty strings are kept exactly as given.
Namespace License
Public Class LicenseOwner

    Private LO_Firma As String
    Private LO_Lastname As String
    Private LO_Firstname As String
    Private LO_Title As String

    Public Property Firma() As String
        Get
            Return LO_Firma
        End Get
        Set(ByVal Value As String)
            LO_Firma = Value
        End Set
    End Property

    Public Property Lastname() As String
        Get
            Return LO_Lastname
        End Get
        Set(ByVal Value As String)
            LO_Lastname = Value
        End Set
    End Property

    Public Property Firstname() As String
        Get
            Return LO_Firstname
        End Get
        Set(ByVal Value As String)
            LO_Firstname = Value
        End Set
    End Property

    Public Property Title() As String
        Get
            Return LO_Title
        End Get
        Set(ByVal Value As String)
            LO_Title = Value
        End Set
    End Property

End Class
End Namespace
