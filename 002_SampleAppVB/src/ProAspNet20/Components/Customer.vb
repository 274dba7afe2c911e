Namespace ProAspNet20.Components
''' <summary>
''' Each property reads and writes only its own private field, with no checks, so an unset value
''' stays Nothing.
''' </summary>
Public Class Employee
    ''' <summary>
    ''' Overridable lets a derived class add checks or side effects to reads and writes.
    ''' </summary>
    Public Overridable Property FirstName() As String
        Get
            Return _firstname
        End Get
        Set(ByVal value As String)
            _firstname = value
        End Set
    End Property

    Private _firstname As String

    Public Overridable Property LastName() As String
        Get
            Return _lastname
        End Get
        Set(ByVal value As String)
            _lastname = value
        End Set
    End Property

    Private _lastname As String

    Public Overridable Property Title() As String
        Get
            Return _title
        End Get
        Set(ByVal value As String)
            _title = value
        End Set
    End Property

    Private _title As String
End Class

''' <summary>
''' Follows the same rule as Employee: three independent string fields, none validated or required.
''' </summary>
Public Class Customer

    Public Overridable Property CompanyName() As String
        Get
            Return _companyname
        End Get
        Set(ByVal value As String)
            _companyname = value
        End Set
    End Property

    Private _companyname As String

    Public Overridable Property Contact() As String
        Get
            Return _contact
        End Get
        Set(ByVal value As String)
            _contact = value
        End Set
    End Property

    Private _contact As String

    Public Overridable Property Country() As String
        Get
            Return _country
        End Get
        Set(ByVal value As String)
            _country = value
        End Set
    End Property

    Private _country As String
End Class

''' <summary>
''' Adds nothing to List(Of Customer), so it keeps insertion order and accepts duplicates and
''' Nothing entries.
''' </summary>
Public Class CustomerCollection
    Inherits System.Collections.Generic.List(Of Customer)
End Class

Public Class Customers
    ''' <summary>
    ''' Shared and read-only, so every caller gets the same fixed text.
    ''' </summary>
    Public Shared ReadOnly Property ConnectionString() As String
        Get
            ' "." names the local machine, and SSPI signs in with the running Windows account, so
            ' the string holds no password.
            Return "SERVER=.;DATABASE=northwind;Integrated Security=SSPI;"
        End Get
    End Property
End Class
End Namespace
