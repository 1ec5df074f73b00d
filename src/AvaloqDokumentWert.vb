''' <summary>
''' Mutable name/value pair whose constructor sets both values; AvaloqDokumentWerte keeps a list of
''' these and finds them by name.
''' </summary>
Public Class AvaloqDokumentWert
    Sub New(ByVal name As String, ByVal value As String)
        Me.name = name
        Me.value = value
    End Sub

    Private strName As String
    Public Property name() As String
        Get
            Return Me.strName
        End Get
        Set(ByVal Value As String)
            Me.strName = Value

        End Set
    End Property
    Private strValue As String
    Public Property value() As String
        Get
            Return Me.strValue
        End Get
        Set(ByVal Value As String)
            Me.strValue = Value
        End Set
    End Property
End Class
