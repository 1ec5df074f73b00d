Imports System.Data.SqlClient

Namespace edokadb
    ''' <summary>
    ''' Partner, loaded by its partner number.
    ''' </summary>
    Public Class clsPartner
        Inherits clsDBInteractionBase

        Private m_iNRPAR00 As SqlTypes.SqlInt32

        ''' <summary>
        ''' Apart from lowercasing, the uppercase part is kept, so Laden maps this to column
        ''' nrpar00.
        ''' </summary>
        Public Property iNRPAR00() As SqlTypes.SqlInt32
            Get
                Return m_iNRPAR00
            End Get
            Set(ByVal Value As SqlTypes.SqlInt32)
                m_iNRPAR00 = Value
            End Set
        End Property

        Public Function SelectOne() As DataTable
            Return Laden(Prozedur("pr_partner_SelectOne", New SqlParameter("@nrpar00", m_iNRPAR00)))
        End Function
    End Class
End Namespace
