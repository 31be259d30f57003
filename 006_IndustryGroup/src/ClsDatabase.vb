''' <summary>
''' Holds one database's numeric id, its name and a native name. The constructor stores all three,
''' writing both names through properties that just get and set their backing fields.
''' </summary>
Public Class ClsDatabase

    Public DBID As Int32
    Private _DBName As String
    Private _Native As String

    Property DBName() As String
        Get
            Return _DBName
        End Get
        Set(ByVal Value As String)
            _DBName = Value
        End Set
    End Property

    Property NativeName() As String
        Get
            Return _Native
        End Get
        Set(ByVal Value As String)
            _Native = Value
        End Set
    End Property

    Public Sub New(ByVal _id As Int32, ByVal _name As String, ByVal _native As String)
        DBID = _id
        DBName = _name
        NativeName = _native
    End Sub

End Class
