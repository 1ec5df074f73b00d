Imports System.Data.SqlClient

Namespace edokadb
    ''' <summary>
    ''' Staff member, loaded by its number.
    ''' </summary>
    Public Class clsMitarbeiter
        Inherits clsDBInteractionBase

        Private m_iMitarbeiternr As SqlTypes.SqlInt32

        Public Property iMitarbeiternr() As SqlTypes.SqlInt32
            Get
                Return m_iMitarbeiternr
            End Get
            Set(ByVal Value As SqlTypes.SqlInt32)
                m_iMitarbeiternr = Value
            End Set
        End Property

        ''' <summary>
        ''' Only iMitarbeiternr can be refreshed by Laden from the first row. Every other returned
        ''' column reaches the caller only through the table.
        ''' </summary>
        Public Function SelectOne() As DataTable
            Return Laden(Prozedur("pr_mitarbeiter_SelectOne", New SqlParameter("@mitarbeiternr", m_iMitarbeiternr)))
        End Function
    End Class

    ''' <summary>
    ''' Looks a staff member up by TG number.
    ''' </summary>
    Public Class clsMyMitarbeiter
        Inherits clsDBInteractionBase

        ''' <summary>
        ''' This is a String field, not a SqlTypes property, so the base's reflection ignores it.
        ''' </summary>
        Public xtgnummer As String

        ''' <summary>
        ''' There is no Laden here: the rows are returned, and nothing on this object changes.
        ''' </summary>
        Public Function SelectWithTGNummer() As DataTable
            Return Prozedur("pr_mitarbeiter_SelectWithTGNummer", New SqlParameter("@tgnummer", xtgnummer))
        End Function
    End Class
End Namespace
