Imports System.Data.SqlClient

Namespace edokadb
    ''' <summary>
    ''' Office template, loaded by its number.
    ''' </summary>
    Public Class clsOffice_vorlage
        Inherits clsDBInteractionBase

        ''' <summary>
        ''' All four fields start as Null. Laden maps them to the columns office_vorlagenr,
        ''' anwendungnr, prefix_dokumentname and kopfzeile_generieren.
        ''' </summary>
        Private m_iOffice_vorlagenr As SqlTypes.SqlInt32
        Private m_iAnwendungnr As SqlTypes.SqlInt32
        Private m_sPrefix_dokumentname As SqlTypes.SqlString
        Private m_bKopfzeile_generieren As SqlTypes.SqlBoolean

        Public Property iOffice_vorlagenr() As SqlTypes.SqlInt32
            Get
                Return m_iOffice_vorlagenr
            End Get
            Set(ByVal Value As SqlTypes.SqlInt32)
                m_iOffice_vorlagenr = Value
            End Set
        End Property

        Public Property iAnwendungnr() As SqlTypes.SqlInt32
            Get
                Return m_iAnwendungnr
            End Get
            Set(ByVal Value As SqlTypes.SqlInt32)
                m_iAnwendungnr = Value
            End Set
        End Property

        Public Property sPrefix_dokumentname() As SqlTypes.SqlString
            Get
                Return m_sPrefix_dokumentname
            End Get
            Set(ByVal Value As SqlTypes.SqlString)
                m_sPrefix_dokumentname = Value
            End Set
        End Property

        ''' <summary>
        ''' A DBNull in kopfzeile_generieren becomes SqlBoolean.Null. A caller testing it should
        ''' check IsNull first, since IsTrue and IsFalse are both False for Null.
        ''' </summary>
        Public Property bKopfzeile_generieren() As SqlTypes.SqlBoolean
            Get
                Return m_bKopfzeile_generieren
            End Get
            Set(ByVal Value As SqlTypes.SqlBoolean)
                m_bKopfzeile_generieren = Value
            End Set
        End Property

        Public Function SelectOne() As DataTable
            Return Laden(Prozedur("pr_office_vorlage_SelectOne", New SqlParameter("@office_vorlagenr", m_iOffice_vorlagenr)))
        End Function
    End Class
End Namespace
