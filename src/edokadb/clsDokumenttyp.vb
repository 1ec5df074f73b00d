Imports System.Data.SqlClient

Namespace edokadb
    ''' <summary>
    ''' Document type, loaded by its number.
    ''' </summary>
    Public Class clsDokumenttyp
        Inherits clsDBInteractionBase

        ''' <summary>
        ''' Every SqlTypes field starts as Null. Laden fills them through the public properties
        ''' below, so a column missing from the result, or an empty result, leaves the field as it
        ''' was.
        ''' </summary>
        Private m_iDokumenttypnr As SqlTypes.SqlInt32
        Private m_iOffice_vorlagenr As SqlTypes.SqlInt32
        Private m_sBezeichnung As SqlTypes.SqlString
        Private m_bZu_retournieren As SqlTypes.SqlBoolean
        Private m_iAufbewahrungsfrist_elektronisch As SqlTypes.SqlInt32
        Private m_iAufbewahrungsfrist_physisch As SqlTypes.SqlInt32
        Private m_iTage_mutation As SqlTypes.SqlInt32
        Private m_iDbearbeitungszeit As SqlTypes.SqlInt32
        Private m_iAnzahl_tage As SqlTypes.SqlInt32
        Private m_iDoktypbedingteretournierung As SqlTypes.SqlInt32

        ''' <summary>
        ''' This is the key SelectOne sends. The base maps a property to its column by dropping the
        ''' leading lowercase letters and lowercasing the rest, so iDokumenttypnr becomes
        ''' dokumenttypnr, and the result column must have that name for Laden to refresh it.
        ''' </summary>
        Public Property iDokumenttypnr() As SqlTypes.SqlInt32
            Get
                Return m_iDokumenttypnr
            End Get
            Set(ByVal Value As SqlTypes.SqlInt32)
                m_iDokumenttypnr = Value
            End Set
        End Property

        Public Property iOffice_vorlagenr() As SqlTypes.SqlInt32
            Get
                Return m_iOffice_vorlagenr
            End Get
            Set(ByVal Value As SqlTypes.SqlInt32)
                m_iOffice_vorlagenr = Value
            End Set
        End Property

        Public Property sBezeichnung() As SqlTypes.SqlString
            Get
                Return m_sBezeichnung
            End Get
            Set(ByVal Value As SqlTypes.SqlString)
                m_sBezeichnung = Value
            End Set
        End Property

        ''' <summary>
        ''' Maps to column zu_retournieren. A DBNull there becomes SqlBoolean.Null rather than
        ''' False, so check IsNull before reading Value.
        ''' </summary>
        Public Property bZu_retournieren() As SqlTypes.SqlBoolean
            Get
                Return m_bZu_retournieren
            End Get
            Set(ByVal Value As SqlTypes.SqlBoolean)
                m_bZu_retournieren = Value
            End Set
        End Property

        Public Property iAufbewahrungsfrist_elektronisch() As SqlTypes.SqlInt32
            Get
                Return m_iAufbewahrungsfrist_elektronisch
            End Get
            Set(ByVal Value As SqlTypes.SqlInt32)
                m_iAufbewahrungsfrist_elektronisch = Value
            End Set
        End Property

        Public Property iAufbewahrungsfrist_physisch() As SqlTypes.SqlInt32
            Get
                Return m_iAufbewahrungsfrist_physisch
            End Get
            Set(ByVal Value As SqlTypes.SqlInt32)
                m_iAufbewahrungsfrist_physisch = Value
            End Set
        End Property

        Public Property iTage_mutation() As SqlTypes.SqlInt32
            Get
                Return m_iTage_mutation
            End Get
            Set(ByVal Value As SqlTypes.SqlInt32)
                m_iTage_mutation = Value
            End Set
        End Property

        ''' <summary>
        ''' Only the single leading lowercase i is stripped, so this maps to column
        ''' dbearbeitungszeit, not bearbeitungszeit.
        ''' </summary>
        Public Property iDbearbeitungszeit() As SqlTypes.SqlInt32
            Get
                Return m_iDbearbeitungszeit
            End Get
            Set(ByVal Value As SqlTypes.SqlInt32)
                m_iDbearbeitungszeit = Value
            End Set
        End Property

        Public Property iAnzahl_tage() As SqlTypes.SqlInt32
            Get
                Return m_iAnzahl_tage
            End Get
            Set(ByVal Value As SqlTypes.SqlInt32)
                m_iAnzahl_tage = Value
            End Set
        End Property

        Public Property iDoktypbedingteretournierung() As SqlTypes.SqlInt32
            Get
                Return m_iDoktypbedingteretournierung
            End Get
            Set(ByVal Value As SqlTypes.SqlInt32)
                m_iDoktypbedingteretournierung = Value
            End Set
        End Property

        Public Function SelectOne() As DataTable
            Return Laden(Prozedur("pr_dokumenttyp_SelectOne", New SqlParameter("@dokumenttypnr", m_iDokumenttypnr)))
        End Function
    End Class
End Namespace
