' Carries the details of one substitution variable: its type and value and, optionally, the
' database connection name and table it refers to. Server name, database name and connection are
' set through properties. Every member is a plain get/set property except ServerDisplayName, which
' falls back to other properties when no display name was set.
Imports GalvaVik.Designer.Cdf
Namespace Global.GalvaVik.Designer

Public Class SubstitutionVariableInformation

    ''' <summary>
    ''' Sets connection name and table name to Nothing. ServerName, DatabaseName and Connection also
    ''' stay Nothing until they are set.
    ''' </summary>
    Public Sub New(ByVal substType As String, ByVal substValue As String)
        Me.SubstitutionValue = substValue
        Me.SubstitutionType = substType
        Me.DatabaseConnectionName = Nothing
        Me.TableName = Nothing
    End Sub

    Public Sub New(ByVal substType As String, ByVal substValue As String, ByVal dbConnName As String, ByVal tabName As String)
        Me.SubstitutionValue = substValue
        Me.SubstitutionType = substType
        Me.DatabaseConnectionName = dbConnName
        Me.TableName = tabName
    End Sub

#Region "Properties"

    Private _substitutionType As String
    Public Property SubstitutionType As String
        Get
            Return _substitutionType
        End Get
        Set(value As String)
            _substitutionType = value
        End Set
    End Property

    Private _serverName As String
    Public Property ServerName As String
        Get
            Return _serverName
        End Get
        Set(value As String)
            _serverName = value
        End Set
    End Property

    Private _serverDisplayName As String
    Public Property ServerDisplayName As String
        Get
            ' Falls back in order to the display name set explicitly, then
            ' Connection.DatabaseServerDisplayName, then ServerName. Setting the property to
            ' Nothing brings the fallback back. For example, with no display name set, Connection
            ' Nothing and ServerName "srv1", the getter returns "srv1".
            If Not IsNothing(_serverDisplayName) Then
                Return _serverDisplayName
            ElseIf Not IsNothing(Connection) Then
                Return Connection.DatabaseServerDisplayName
            Else
                Return ServerName
            End If
        End Get
        Set(value As String)
            _serverDisplayName = value
        End Set
    End Property

    Private _databaseName As String
    Public Property DatabaseName As String
        Get
            Return _databaseName
        End Get
        Set(value As String)
            _databaseName = value
        End Set
    End Property

    Private _substitutionValue As String
    Public Property SubstitutionValue As String
        Get
            Return _substitutionValue
        End Get
        Set(value As String)
            _substitutionValue = value
        End Set
    End Property

    Private _databaseConnectionName As String
    Public Property DatabaseConnectionName As String
        Get
            Return _databaseConnectionName
        End Get
        Set(value As String)
            _databaseConnectionName = value
        End Set
    End Property

    ''' <summary>
    ''' The ServerDisplayName fallback reads this. Assigning it does not change ServerName or
    ''' DatabaseName.
    ''' </summary>
    Private _connection As BaseClasses.Configuration.DatabaseConnection
    Public Property Connection As BaseClasses.Configuration.DatabaseConnection
        Get
            Return _connection
        End Get
        Set(value As BaseClasses.Configuration.DatabaseConnection)
            _connection = value
        End Set
    End Property

    Private _tableName As String
    Public Property TableName As String
        Get
            Return _tableName
        End Get
        Set(value As String)
            _tableName = value
        End Set
    End Property

#End Region

End Class

End Namespace
