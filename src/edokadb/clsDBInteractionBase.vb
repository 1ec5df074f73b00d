Imports System.Data.SqlClient
Imports System.Data.SqlTypes
Imports System.Reflection

Namespace edokadb
    ''' <summary>
    ''' Base of the table classes. A SqlTypes property maps to the column and procedure parameter
    ''' named like the property without its lowercase type prefix: sDokumentid is dokumentid,
    ''' daErstellt_am is erstellt_am.
    ''' </summary>
    Public Class clsDBInteractionBase
        Implements IDisposable

        Private m_cpMainConnectionProvider As clsConnectionProvider

        Public Property cpMainConnectionProvider() As clsConnectionProvider
            Get
                Return m_cpMainConnectionProvider
            End Get
            Set(ByVal Value As clsConnectionProvider)
                m_cpMainConnectionProvider = Value
            End Set
        End Property

        Public Overridable Sub Dispose() Implements IDisposable.Dispose
            m_cpMainConnectionProvider = Nothing
        End Sub

        Private Function SqlProperties() As IEnumerable(Of PropertyInfo)
            Return Me.GetType().GetProperties().Where(Function(p) GetType(INullable).IsAssignableFrom(p.PropertyType))
        End Function

        Private Shared Function Spalte(ByVal p As PropertyInfo) As String
            Dim i As Integer = 0
            Do While Char.IsLower(p.Name(i))
                i = i + 1
            Loop
            Return p.Name.Substring(i).ToLower()
        End Function

        ''' <summary>
        ''' Runs a stored procedure on the provider's connection and returns its result. Fill opens
        ''' a closed connection for the call and leaves an open one open.
        ''' </summary>
        Protected Function Prozedur(ByVal name As String, ByVal ParamArray werte() As SqlParameter) As DataTable
            Dim cmdToExecute As New SqlCommand(name, m_cpMainConnectionProvider.scoDBConnection)
            cmdToExecute.CommandType = CommandType.StoredProcedure
            cmdToExecute.Parameters.AddRange(werte)
            Dim toReturn As New DataTable(name)
            Dim adapter As New SqlDataAdapter(cmdToExecute)
            Try
                adapter.Fill(toReturn)
                Return toReturn
            Finally
                cmdToExecute.Dispose()
                adapter.Dispose()
            End Try
        End Function

        ''' <summary>
        ''' Runs the procedure with every SqlTypes property as a parameter.
        ''' </summary>
        Protected Function ProzedurMitAllenWerten(ByVal name As String) As DataTable
            Return Prozedur(name, SqlProperties().Select(Function(p) New SqlParameter("@" & Spalte(p), p.GetValue(Me))).ToArray())
        End Function

        ''' <summary>
        ''' Fills every SqlTypes property whose column the first row holds, and returns the table.
        ''' </summary>
        Protected Function Laden(ByVal toReturn As DataTable) As DataTable
            If toReturn.Rows.Count > 0 Then
                For Each p As PropertyInfo In SqlProperties()
                    Dim spaltenname As String = Spalte(p)
                    If toReturn.Columns.Contains(spaltenname) Then
                        Dim wert As Object = toReturn.Rows(0)(spaltenname)
                        If IsDBNull(wert) Then
                            p.SetValue(Me, p.PropertyType.GetField("Null").GetValue(Nothing))
                        Else
                            p.SetValue(Me, Activator.CreateInstance(p.PropertyType, System.Convert.ChangeType(wert, p.PropertyType.GetProperty("Value").PropertyType)))
                        End If
                    End If
                Next
            End If
            Return toReturn
        End Function
    End Class
End Namespace
