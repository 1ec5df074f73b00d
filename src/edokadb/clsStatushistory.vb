' Holds row data for two database record types. Each is a class derived from clsDBInteractionBase,
' and its fields use SQL nullable types so a column can carry NULL as well as a value. Callers
' fill the properties and then, for status history, call Insert, which hands a stored procedure
' name to the inherited ProzedurMitAllenWerten. Only the key and status setters reject NULL; every
' other property accepts it. Fields never assigned keep the SqlTypes default, which is NULL.
Imports System.Data.SqlTypes

Namespace edokadb
#Region "clsStatushistory"
	''' <summary>
	''' Record of one status entry for a document, written through Insert.
	''' </summary>
	Public Class clsStatushistory
		Inherits clsDBInteractionBase

#Region "Private members"
		Private m_bAktiv As SqlBoolean
		Private m_daErstellt_am As SqlDateTime
		Private m_daMutiert_am As SqlDateTime
		Private m_iMutierer As SqlInt32
		Private m_iVerantwortlich As SqlInt32

		Private m_iStatushistorynr As SqlInt32
		Private m_iMandantnr As SqlInt32
		Private m_iStatus As SqlInt32
		Private m_sDokumentid As SqlString
#End Region

#Region "Constructors"
		''' <summary>
		''' The empty constructor leaves every field at its SqlTypes default, so all getters return
		''' NULL until a setter runs.
		''' </summary>
		Public Sub New()
		End Sub
#End Region

#Region "Properties"

		Public Property iStatushistorynr() As SqlInt32
			Get
				Return m_iStatushistorynr
			End Get
			Set(ByVal Value As SqlInt32)
				' The check runs only on assignment. Passing SqlInt32.Null throws and keeps the
				' previous value, but a getter can still return NULL if the setter was never
				' called.
				If (Value.IsNull) Then Throw New ArgumentOutOfRangeException("iStatushistorynr", "iStatushistorynr can't be NULL")
				m_iStatushistorynr = Value
			End Set
		End Property

		Public Property iStatus() As SqlInt32
			Get
				Return m_iStatus
			End Get
			Set(ByVal Value As SqlInt32)
				' Same NULL rule as the key. Assigning SqlInt32.Null throws
				' ArgumentOutOfRangeException and leaves m_iStatus unchanged.
				If (Value.IsNull) Then Throw New ArgumentOutOfRangeException("iStatus", "iStatus can't be NULL")
				m_iStatus = Value
			End Set
		End Property

		Public Property iMandantnr() As SqlInt32
			Get
				Return m_iMandantnr
			End Get
			Set(ByVal Value As SqlInt32)
				' Unlike the key and status, the client number accepts NULL without complaint.
				m_iMandantnr = Value
			End Set
		End Property

		Public Property bAktiv() As SqlBoolean
			Get
				Return m_bAktiv
			End Get
			Set(ByVal Value As SqlBoolean)
				m_bAktiv = Value
			End Set
		End Property

		Public Property daErstellt_am() As SqlDateTime
			Get
				Return m_daErstellt_am
			End Get
			Set(ByVal Value As SqlDateTime)
				m_daErstellt_am = Value
			End Set
		End Property

		Public Property daMutiert_am() As SqlDateTime
			Get
				Return m_daMutiert_am
			End Get
			Set(ByVal Value As SqlDateTime)
				m_daMutiert_am = Value
			End Set
		End Property

		Public Property iMutierer() As SqlInt32
			Get
				Return m_iMutierer
			End Get
			Set(ByVal Value As SqlInt32)
				m_iMutierer = Value
			End Set
		End Property


		Public Property sDokumentid() As SqlString
			Get
				Return m_sDokumentid
			End Get
			Set(ByVal Value As SqlString)
				m_sDokumentid = Value
			End Set
		End Property


		Public Property iVerantwortlich() As SqlInt32
			Get
				Return m_iVerantwortlich
			End Get
			Set(ByVal Value As SqlInt32)
				m_iVerantwortlich = Value
			End Set
		End Property

#End Region

		''' <summary>
		''' The result is True whenever the call returns. Any failure reaches the caller only as an
		''' exception thrown by ProzedurMitAllenWerten, so a False result never occurs here.
		''' </summary>
		Public Function Insert() As Boolean
			' Passes only the stored procedure name. Which property values reach the procedure is
			' decided by the inherited method, not here.
			ProzedurMitAllenWerten("pr_statushistory_Insert")
			Return True
		End Function

	End Class
#End Region
#Region "clsVorlagenfeld"
	''' <summary>
	''' Row data for one template field: its name, begin and end bookmarks, entry and exit macro
	''' flags, test data and owning document type. No database call is defined in this class.
	''' </summary>
	Public Class clsVorlagenfeld
		Inherits clsDBInteractionBase

#Region "Private members"
		Private m_bEinstiegsmakro As SqlBoolean
		Private m_bAusstiegsmakro As SqlBoolean
		Private m_bAktiv As SqlBoolean
		Private m_daErstellt_am As SqlDateTime
		Private m_daMutiert_am As SqlDateTime
		Private m_iVorlagenfeldnr As SqlInt32
		Private m_iMandantnr As SqlInt32
		Private m_iDokumenttypnr As SqlInt32
		''' <summary>
		''' Kept apart from iDokumenttypnr. Nothing in this class copies one into the other, so
		''' callers must set both when both are needed.
		''' </summary>
		Private m_iDokumenttypnrOld As SqlInt32
		Private m_iMutierer As SqlInt32
		Private m_iVorlagenfeldregelnr As SqlInt32
		''' <summary>
		''' Paired with iVorlagenfeldregelnr in the same way as the document type pair; each is set
		''' independently.
		''' </summary>
		Private m_iVorlagenfeldregelnrOld As SqlInt32
		''' <summary>
		''' The begin and end bookmark names are stored as two separate nullable strings. Either may
		''' be NULL without affecting the other.
		''' </summary>
		Private m_sBeginntextmarke As SqlString
		Private m_sFeldname As SqlString
		Private m_sTestdaten As SqlString
		Private m_sEndetextmarke As SqlString
#End Region

#Region "Constructors"
		Public Sub New()
		End Sub
#End Region

#Region "Properties"


		Public Property iVorlagenfeldnr() As SqlInt32
			Get
				Return m_iVorlagenfeldnr
			End Get
			Set(ByVal Value As SqlInt32)
				' Only the field number rejects NULL in this class. Assigning SqlInt32.Null throws
				' and keeps the old value.
				If (Value.IsNull) Then Throw New ArgumentOutOfRangeException("iVorlagenfeldnr", "iVorlagenfeldnr can't be NULL")
				m_iVorlagenfeldnr = Value
			End Set
		End Property


		Public Property iDokumenttypnr() As SqlInt32
			Get
				Return m_iDokumenttypnr
			End Get
			Set(ByVal Value As SqlInt32)
				m_iDokumenttypnr = Value
			End Set
		End Property

		Public Property iDokumenttypnrOld() As SqlInt32
			Get
				Return m_iDokumenttypnrOld
			End Get
			Set(ByVal Value As SqlInt32)
				m_iDokumenttypnrOld = Value
			End Set
		End Property


		Public Property iVorlagenfeldregelnr() As SqlInt32
			Get
				Return m_iVorlagenfeldregelnr
			End Get
			Set(ByVal Value As SqlInt32)
				m_iVorlagenfeldregelnr = Value
			End Set
		End Property

		Public Property iVorlagenfeldregelnrOld() As SqlInt32
			Get
				Return m_iVorlagenfeldregelnrOld
			End Get
			Set(ByVal Value As SqlInt32)
				m_iVorlagenfeldregelnrOld = Value
			End Set
		End Property

		Public Property sFeldname() As SqlString
			Get
				Return m_sFeldname
			End Get
			Set(ByVal Value As SqlString)
				m_sFeldname = Value
			End Set
		End Property


		Public Property sBeginntextmarke() As SqlString
			Get
				Return m_sBeginntextmarke
			End Get
			Set(ByVal Value As SqlString)
				m_sBeginntextmarke = Value
			End Set
		End Property

		Public Property sEndetextmarke() As SqlString
			Get
				Return m_sEndetextmarke
			End Get
			Set(ByVal Value As SqlString)
				m_sEndetextmarke = Value
			End Set
		End Property

		Public Property bEinstiegsmakro() As SqlBoolean
			Get
				Return m_bEinstiegsmakro
			End Get
			Set(ByVal Value As SqlBoolean)
				m_bEinstiegsmakro = Value
			End Set
		End Property


		Public Property bAusstiegsmakro() As SqlBoolean
			Get
				Return m_bAusstiegsmakro
			End Get
			Set(ByVal Value As SqlBoolean)
				m_bAusstiegsmakro = Value
			End Set
		End Property


		Public Property sTestdaten() As SqlString
			Get
				Return m_sTestdaten
			End Get
			Set(ByVal Value As SqlString)
				m_sTestdaten = Value
			End Set
		End Property


		Public Property iMandantnr() As SqlInt32
			Get
				Return m_iMandantnr
			End Get
			Set(ByVal Value As SqlInt32)
				m_iMandantnr = Value
			End Set
		End Property

		Public Property bAktiv() As SqlBoolean
			Get
				Return m_bAktiv
			End Get
			Set(ByVal Value As SqlBoolean)
				m_bAktiv = Value
			End Set
		End Property

		Public Property daErstellt_am() As SqlDateTime
			Get
				Return m_daErstellt_am
			End Get
			Set(ByVal Value As SqlDateTime)
				m_daErstellt_am = Value
			End Set
		End Property

		Public Property daMutiert_am() As SqlDateTime
			Get
				Return m_daMutiert_am
			End Get
			Set(ByVal Value As SqlDateTime)
				m_daMutiert_am = Value
			End Set
		End Property

		Public Property iMutierer() As SqlInt32
			Get
				Return m_iMutierer
			End Get
			Set(ByVal Value As SqlInt32)
				m_iMutierer = Value
			End Set
		End Property

#End Region
	End Class
#End Region
End Namespace
