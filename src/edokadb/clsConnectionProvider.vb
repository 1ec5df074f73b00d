Imports System.Data.SqlClient

Namespace edokadb
    ''' <summary>
    ''' Holds one SqlConnection for its connection string. Callers open it around their calls and
    ''' close it afterwards; opening an open or closing a closed connection does nothing.
    ''' </summary>
    Public Class clsConnectionProvider

        Private m_scoDBConnection As New SqlConnection

        Public Property sConnectionString() As String
            Get
                Return m_scoDBConnection.ConnectionString
            End Get
            Set(ByVal Value As String)
                m_scoDBConnection.ConnectionString = Value
            End Set
        End Property

        Public ReadOnly Property scoDBConnection() As SqlConnection
            Get
                Return m_scoDBConnection
            End Get
        End Property

        Public Function OpenConnection() As Boolean
            If m_scoDBConnection.State <> ConnectionState.Open Then m_scoDBConnection.Open()
            Return True
        End Function

        ''' <summary>
        ''' There is no transaction, so bCommitPendingTransaction changes nothing.
        ''' </summary>
        Public Function CloseConnection(ByVal bCommitPendingTransaction As Boolean) As Boolean
            If m_scoDBConnection.State <> ConnectionState.Closed Then m_scoDBConnection.Close()
            Return True
        End Function
    End Class
End Namespace
