Namespace edokadb
    ''' <summary>
    ''' One journal entry, written by Insert into the journal table of the journal database.
    ''' </summary>
    Public Class clsJournaleintrag
        Inherits clsDBInteractionBase

        Private m_iJournalnr As SqlTypes.SqlInt32
        Private m_daDatumzeit As SqlTypes.SqlDateTime
        Private m_sEintrag As SqlTypes.SqlString

        Public Property iJournalnr() As SqlTypes.SqlInt32
            Get
                Return m_iJournalnr
            End Get
            Set(ByVal Value As SqlTypes.SqlInt32)
                m_iJournalnr = Value
            End Set
        End Property

        Public Property daDatumzeit() As SqlTypes.SqlDateTime
            Get
                Return m_daDatumzeit
            End Get
            Set(ByVal Value As SqlTypes.SqlDateTime)
                m_daDatumzeit = Value
            End Set
        End Property

        Public Property sEintrag() As SqlTypes.SqlString
            Get
                Return m_sEintrag
            End Get
            Set(ByVal Value As SqlTypes.SqlString)
                m_sEintrag = Value
            End Set
        End Property

        ''' <summary>
        ''' Returns True whenever the call completes, and the returned table is discarded. A
        ''' database error propagates as an exception rather than a False result.
        ''' </summary>
        Public Function Insert() As Boolean
            ProzedurMitAllenWerten("pr_journaleintrag_Insert")
            Return True
        End Function
    End Class
End Namespace
