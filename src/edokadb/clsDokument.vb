' Holds one document record in memory as SQL-typed fields and moves it to and from the database
' through stored procedures named in its three persistence methods. Each field is reached through
' a matching get/set property, and the setters store the value as given, except sDokumentid, whose
' setter refuses SQL Null. Insert and Update each hand a procedure name to the inherited
' ProzedurMitAllenWerten. SelectOne builds a single @dokumentid parameter from the stored
' identifier and passes the result of Prozedur through Laden. The identifier is the one piece of
' state SelectOne depends on, so it has to be assigned before that call.
Namespace edokadb
''' <summary>
''' The class holds no database code of its own: every call that reaches the database goes through
''' members inherited from clsDBInteractionBase, so whatever opens connections, maps values to
''' procedure parameters or reports errors lies outside this class.
''' </summary>
Public Class clsDokument

    Inherits clsDBInteractionBase


    Private m_sDokumentid As SqlTypes.SqlString
    ''' <summary>
    ''' m_iMitarbeiternr and m_iMitarbeiternr1 are separate fields with separate properties; writing
    ''' one leaves the other unchanged, and nothing in this class keeps them in step.
    ''' </summary>
    Private m_iMitarbeiternr As SqlTypes.SqlInt32
    Private m_iMitarbeiternr1 As SqlTypes.SqlInt32
    Private m_iNrpar00 As SqlTypes.SqlInt32
    ''' <summary>
    ''' Independent of m_sDokumentid: its setter has no Null check, and SelectOne never reads it.
    ''' </summary>
    Private m_sDokumentidn As SqlTypes.SqlString
    Private m_sDokumentname As SqlTypes.SqlString
    ''' <summary>
    ''' SqlInt32 fields distinguish Null from 0, so a caller testing for an unset value must use
    ''' IsNull; comparing Null with 0 through the SqlInt32 operators yields SqlBoolean.Null rather
    ''' than False.
    ''' </summary>
    Private m_iErsteller As SqlTypes.SqlInt32
    Private m_iErstellerteam As SqlTypes.SqlInt32
    ''' <summary>
    ''' SqlDateTime is less precise than DateTime because its time part is kept in steps of one
    ''' three-hundredth of a second, so a time ending in 0.002 s comes back as about 0.00333 s. A
    ''' DateTime outside SqlDateTime's range makes the implicit conversion throw SqlTypeException
    ''' before the setter is reached.
    ''' </summary>
    Private m_daErstelltam As SqlTypes.SqlDateTime
    Private m_iMutierer As SqlTypes.SqlInt32
    ''' <summary>
    ''' m_iMutierertieam and m_iMutiererteam are two distinct fields; a value written through
    ''' iMutierertieam is not visible through iMutiererteam, and the reverse.
    ''' </summary>
    Private m_iMutierertieam As SqlTypes.SqlInt32
    Private m_daMutiertam As SqlTypes.SqlDateTime
    Private m_sSpeicherort As SqlTypes.SqlString
    ''' <summary>
    ''' SqlBoolean has three states. For a Null value both IsTrue and IsFalse return False, and in a
    ''' VB If a Null takes the Else branch, so an unset bGesperrt behaves the same as False there.
    ''' </summary>
    Private m_bGesperrt As SqlTypes.SqlBoolean
    Private m_iGesperrt_durch As SqlTypes.SqlInt32
    Private m_daGesperrtam As SqlTypes.SqlDateTime
    Private m_sBezeichnung As SqlTypes.SqlString
    Private m_sBemerkung As SqlTypes.SqlString
    Private m_bAuserstuebernahme As SqlTypes.SqlBoolean
    Private m_iDokumenttypnr As SqlTypes.SqlInt32
    Private m_bUnvollstaendig As SqlTypes.SqlBoolean
    Private m_sBemerkunguvm As SqlTypes.SqlString
    Private m_bBereit_zur_archivierung As SqlTypes.SqlBoolean
    Private m_bAusgangsarchiviert As SqlTypes.SqlBoolean
    ''' <summary>
    ''' Like the other date fields, this one and m_daDatum_eingangsarchivierung start as
    ''' SqlDateTime.Null, which is distinct from SqlDateTime.MinValue.
    ''' </summary>
    Private m_daDatum_ausgangsarchivierung As SqlTypes.SqlDateTime
    Private m_iMa_ausgangsarchivierung As SqlTypes.SqlInt32
    Private m_bZu_retournieren As SqlTypes.SqlBoolean
    Private m_bEingangsarchiviert As SqlTypes.SqlBoolean
    Private m_daDatum_eingangsarchivierung As SqlTypes.SqlDateTime
    Private m_iMa_eingangsarchivierung As SqlTypes.SqlInt32
    ''' <summary>
    ''' The two batch status fields are plain SqlInt32 values; this class gives no meaning to
    ''' particular numbers and checks them against no range.
    ''' </summary>
    Private m_iStatus_edoka_batch_ausgang As SqlTypes.SqlInt32
    Private m_iStatus_edoka_batch_eingang As SqlTypes.SqlInt32
    Private m_sLoeschgrund As SqlTypes.SqlString
    Private m_iColdstatus As SqlTypes.SqlInt32
    Private m_sVersandadresse As SqlTypes.SqlString
    Private m_iBarcodenr As SqlTypes.SqlInt32
    Private m_sColddokumentid As SqlTypes.SqlString
    Private m_bAmsdokument As SqlTypes.SqlBoolean
    Private m_iVerantwortlich As SqlTypes.SqlInt32
    Private m_iZustaendiger As SqlTypes.SqlInt32
    Private m_iUnterschriftlinks As SqlTypes.SqlInt32
    Private m_iUnterschriftrechts As SqlTypes.SqlInt32
    Private m_iPostzustellung As SqlTypes.SqlInt32
    Private m_bAktiv As SqlTypes.SqlBoolean
    Private m_iStatusnr As SqlTypes.SqlInt32
    Private m_bZustaendig_kube As SqlTypes.SqlBoolean
    Private m_sZustelladresse As SqlTypes.SqlString
    Private m_bVertraulich As SqlTypes.SqlBoolean
    ''' <summary>
    ''' m_daErstellungsdatum is kept apart from m_daErstelltam; neither setter copies into the
    ''' other, so filling one leaves the other as it was.
    ''' </summary>
    Private m_daErstellungsdatum As SqlTypes.SqlDateTime
    Private m_daArchivierungsdatum As SqlTypes.SqlDateTime
    Private m_daTermin As SqlTypes.SqlDateTime
    Private m_iMutiererteam As SqlTypes.SqlInt32
    Private m_sAnredezustelladresse As SqlTypes.SqlString
    Private m_iDokdurchkubeweitergegeben As SqlTypes.SqlInt32
    Private m_iBck As SqlTypes.SqlInt32
    ''' <summary>
    ''' SqlInt32 arithmetic propagates Null and checks overflow: SqlInt32.Null + 5 gives Null, and
    ''' SqlInt32.MaxValue + 1 throws OverflowException instead of wrapping to a negative number.
    ''' This matters if the minutes or days held in these fields are summed.
    ''' </summary>
    Private m_iBearbeitungszeit_in_minuten As SqlTypes.SqlInt32
    Private m_iMonierung_in_tagen As SqlTypes.SqlInt32
    Private m_iAufbewahrung_elektronisch As SqlTypes.SqlInt32
    Private m_iAufbewahrung_phaysisch As SqlTypes.SqlInt32
    Private m_iIn_edoka_datenbank As SqlTypes.SqlInt32
    Private m_iBearbeitung_nach_abschluss As SqlTypes.SqlInt32
    Private m_sColdfolder As SqlTypes.SqlString
    Private m_sColdschema As SqlTypes.SqlString
    Private m_daErinnerungam As SqlTypes.SqlDateTime
    ''' <summary>
    ''' m_sFANummer1, m_sFANummer2 and m_sFanummer3 are three independent string fields. VB names
    ''' ignore case, but the numeric suffixes keep them apart, and each property reads and writes
    ''' only its own field.
    ''' </summary>
    Private m_sFANummer1 As SqlTypes.SqlString
    Private m_sFANummer2 As SqlTypes.SqlString
    Private m_bFapartnerwechsel As SqlTypes.SqlBoolean
    Private m_bFAStatuswechsel As SqlTypes.SqlBoolean
    Private m_bFAVerantwortlicherwechsel As SqlTypes.SqlBoolean
    Private m_sBedRDokumentid As SqlTypes.SqlString
    Private m_bBedRRetourniert As SqlTypes.SqlBoolean
    ''' <summary>
    ''' Day count held as a SqlInt32; nothing here prevents a negative or Null value.
    ''' </summary>
    Private m_iBRVernichtungnachTagen As SqlTypes.SqlInt32
    Private m_bOfficedokumentgeloescht As SqlTypes.SqlBoolean
    Private m_sFanummer3 As SqlTypes.SqlString
    Private m_sVvnr As SqlTypes.SqlString
    Private m_iAnzeigeStatus As SqlTypes.SqlInt32
    Private m_bBl_scan As SqlTypes.SqlBoolean
    ''' <summary>
    ''' Each field above has a property below with the same name minus the m_ prefix, which returns
    ''' the field and assigns it directly. Apart from the Null check on sDokumentid, no setter
    ''' converts, validates or triggers anything.
    ''' </summary>
    Private m_bBldossier As SqlTypes.SqlBoolean

    ''' <summary>
    ''' Only runs the base constructor and assigns no field, so every value starts as its SqlTypes
    ''' Null. A caller must set sDokumentid before SelectOne, and whatever values the procedures
    ''' need before Insert or Update.
    ''' </summary>
    Public Sub New()
      MyBase.New()
    End Sub
    Public Property sDokumentid() As SqlTypes.SqlString
      Get
        Return m_sDokumentid
      End Get
      Set(ByVal value As SqlTypes.SqlString)
        ' Only guard in the class. It rejects SqlString.Null but not any other content. Because
        ' the exception is thrown before the assignment, the previously stored identifier survives
        ' a rejected write. The field can still be Null, but only before the first successful
        ' assignment.
        If value.IsNull Then Throw New ArgumentOutOfRangeException("sDokumentid", "sDokumentid can't be NULL")
        m_sDokumentid = value
      End Set
    End Property

    Public Property iMitarbeiternr() As SqlTypes.SqlInt32
      Get
        Return m_iMitarbeiternr
      End Get
      Set(ByVal value As SqlTypes.SqlInt32)
        ' From here on, setters store whatever they get, Null included. Assigning SqlInt32.Null is
        ' how a caller clears a value, since this class has no reset method.
        m_iMitarbeiternr = value
      End Set
    End Property

    Public Property iMitarbeiternr1() As SqlTypes.SqlInt32
      Get
        Return m_iMitarbeiternr1
      End Get
      Set(ByVal value As SqlTypes.SqlInt32)
        m_iMitarbeiternr1 = value
      End Set
    End Property

    Public Property iNrpar00() As SqlTypes.SqlInt32
      Get
        Return m_iNrpar00
      End Get
      Set(ByVal value As SqlTypes.SqlInt32)
        m_iNrpar00 = value
      End Set
    End Property

    Public Property sDokumentidn() As SqlTypes.SqlString
      Get
        Return m_sDokumentidn
      End Get
      Set(ByVal value As SqlTypes.SqlString)
        m_sDokumentidn = value
      End Set
    End Property

    Public Property sDokumentname() As SqlTypes.SqlString
      Get
        Return m_sDokumentname
      End Get
      Set(ByVal value As SqlTypes.SqlString)
        m_sDokumentname = value
      End Set
    End Property

    Public Property iErsteller() As SqlTypes.SqlInt32
      Get
        Return m_iErsteller
      End Get
      Set(ByVal value As SqlTypes.SqlInt32)
        m_iErsteller = value
      End Set
    End Property

    Public Property iErstellerteam() As SqlTypes.SqlInt32
      Get
        Return m_iErstellerteam
      End Get
      Set(ByVal value As SqlTypes.SqlInt32)
        m_iErstellerteam = value
      End Set
    End Property

    Public Property daErstelltam() As SqlTypes.SqlDateTime
      Get
        Return m_daErstelltam
      End Get
      Set(ByVal value As SqlTypes.SqlDateTime)
        m_daErstelltam = value
      End Set
    End Property

    Public Property iMutierer() As SqlTypes.SqlInt32
      Get
        Return m_iMutierer
      End Get
      Set(ByVal value As SqlTypes.SqlInt32)
        m_iMutierer = value
      End Set
    End Property

    Public Property iMutierertieam() As SqlTypes.SqlInt32
      Get
        Return m_iMutierertieam
      End Get
      Set(ByVal value As SqlTypes.SqlInt32)
        m_iMutierertieam = value
      End Set
    End Property

    Public Property daMutiertam() As SqlTypes.SqlDateTime
      Get
        Return m_daMutiertam
      End Get
      Set(ByVal value As SqlTypes.SqlDateTime)
        m_daMutiertam = value
      End Set
    End Property

    Public Property sSpeicherort() As SqlTypes.SqlString
      Get
        Return m_sSpeicherort
      End Get
      Set(ByVal value As SqlTypes.SqlString)
        m_sSpeicherort = value
      End Set
    End Property

    Public Property bGesperrt() As SqlTypes.SqlBoolean
      Get
        Return m_bGesperrt
      End Get
      Set(ByVal value As SqlTypes.SqlBoolean)
        ' Setting bGesperrt does not touch iGesperrt_durch or daGesperrtam. The three are stored
        ' independently, so a caller changing one must set the others itself to keep them
        ' consistent.
        m_bGesperrt = value
      End Set
    End Property

    Public Property iGesperrt_durch() As SqlTypes.SqlInt32
      Get
        Return m_iGesperrt_durch
      End Get
      Set(ByVal value As SqlTypes.SqlInt32)
        m_iGesperrt_durch = value
      End Set
    End Property

    Public Property daGesperrtam() As SqlTypes.SqlDateTime
      Get
        Return m_daGesperrtam
      End Get
      Set(ByVal value As SqlTypes.SqlDateTime)
        m_daGesperrtam = value
      End Set
    End Property

    Public Property sBezeichnung() As SqlTypes.SqlString
      Get
        Return m_sBezeichnung
      End Get
      Set(ByVal value As SqlTypes.SqlString)
        m_sBezeichnung = value
      End Set
    End Property

    Public Property sBemerkung() As SqlTypes.SqlString
      Get
        Return m_sBemerkung
      End Get
      Set(ByVal value As SqlTypes.SqlString)
        m_sBemerkung = value
      End Set
    End Property

    Public Property bAuserstuebernahme() As SqlTypes.SqlBoolean
      Get
        Return m_bAuserstuebernahme
      End Get
      Set(ByVal value As SqlTypes.SqlBoolean)
        m_bAuserstuebernahme = value
      End Set
    End Property

    Public Property iDokumenttypnr() As SqlTypes.SqlInt32
      Get
        Return m_iDokumenttypnr
      End Get
      Set(ByVal value As SqlTypes.SqlInt32)
        m_iDokumenttypnr = value
      End Set
    End Property

    Public Property bUnvollstaendig() As SqlTypes.SqlBoolean
      Get
        Return m_bUnvollstaendig
      End Get
      Set(ByVal value As SqlTypes.SqlBoolean)
        m_bUnvollstaendig = value
      End Set
    End Property

    Public Property sBemerkunguvm() As SqlTypes.SqlString
      Get
        Return m_sBemerkunguvm
      End Get
      Set(ByVal value As SqlTypes.SqlString)
        m_sBemerkunguvm = value
      End Set
    End Property

    Public Property bBereit_zur_archivierung() As SqlTypes.SqlBoolean
      Get
        Return m_bBereit_zur_archivierung
      End Get
      Set(ByVal value As SqlTypes.SqlBoolean)
        ' Setting the archiving flags does not stamp the matching date or SqlInt32 fields; no
        ' setter here fills a date or number automatically.
        m_bBereit_zur_archivierung = value
      End Set
    End Property

    Public Property bAusgangsarchiviert() As SqlTypes.SqlBoolean
      Get
        Return m_bAusgangsarchiviert
      End Get
      Set(ByVal value As SqlTypes.SqlBoolean)
        m_bAusgangsarchiviert = value
      End Set
    End Property

    Public Property daDatum_ausgangsarchivierung() As SqlTypes.SqlDateTime
      Get
        Return m_daDatum_ausgangsarchivierung
      End Get
      Set(ByVal value As SqlTypes.SqlDateTime)
        m_daDatum_ausgangsarchivierung = value
      End Set
    End Property

    Public Property iMa_ausgangsarchivierung() As SqlTypes.SqlInt32
      Get
        Return m_iMa_ausgangsarchivierung
      End Get
      Set(ByVal value As SqlTypes.SqlInt32)
        m_iMa_ausgangsarchivierung = value
      End Set
    End Property

    Public Property bZu_retournieren() As SqlTypes.SqlBoolean
      Get
        Return m_bZu_retournieren
      End Get
      Set(ByVal value As SqlTypes.SqlBoolean)
        m_bZu_retournieren = value
      End Set
    End Property

    Public Property bEingangsarchiviert() As SqlTypes.SqlBoolean
      Get
        Return m_bEingangsarchiviert
      End Get
      Set(ByVal value As SqlTypes.SqlBoolean)
        m_bEingangsarchiviert = value
      End Set
    End Property

    Public Property daDatum_eingangsarchivierung() As SqlTypes.SqlDateTime
      Get
        Return m_daDatum_eingangsarchivierung
      End Get
      Set(ByVal value As SqlTypes.SqlDateTime)
        m_daDatum_eingangsarchivierung = value
      End Set
    End Property

    Public Property iMa_eingangsarchivierung() As SqlTypes.SqlInt32
      Get
        Return m_iMa_eingangsarchivierung
      End Get
      Set(ByVal value As SqlTypes.SqlInt32)
        m_iMa_eingangsarchivierung = value
      End Set
    End Property

    Public Property iStatus_edoka_batch_ausgang() As SqlTypes.SqlInt32
      Get
        Return m_iStatus_edoka_batch_ausgang
      End Get
      Set(ByVal value As SqlTypes.SqlInt32)
        m_iStatus_edoka_batch_ausgang = value
      End Set
    End Property

    Public Property iStatus_edoka_batch_eingang() As SqlTypes.SqlInt32
      Get
        Return m_iStatus_edoka_batch_eingang
      End Get
      Set(ByVal value As SqlTypes.SqlInt32)
        m_iStatus_edoka_batch_eingang = value
      End Set
    End Property

    Public Property sLoeschgrund() As SqlTypes.SqlString
      Get
        Return m_sLoeschgrund
      End Get
      Set(ByVal value As SqlTypes.SqlString)
        m_sLoeschgrund = value
      End Set
    End Property

    Public Property iColdstatus() As SqlTypes.SqlInt32
      Get
        Return m_iColdstatus
      End Get
      Set(ByVal value As SqlTypes.SqlInt32)
        m_iColdstatus = value
      End Set
    End Property

    Public Property sVersandadresse() As SqlTypes.SqlString
      Get
        Return m_sVersandadresse
      End Get
      Set(ByVal value As SqlTypes.SqlString)
        m_sVersandadresse = value
      End Set
    End Property

    Public Property iBarcodenr() As SqlTypes.SqlInt32
      Get
        Return m_iBarcodenr
      End Get
      Set(ByVal value As SqlTypes.SqlInt32)
        m_iBarcodenr = value
      End Set
    End Property

    Public Property sColddokumentid() As SqlTypes.SqlString
      Get
        Return m_sColddokumentid
      End Get
      Set(ByVal value As SqlTypes.SqlString)
        m_sColddokumentid = value
      End Set
    End Property

    Public Property bAmsdokument() As SqlTypes.SqlBoolean
      Get
        Return m_bAmsdokument
      End Get
      Set(ByVal value As SqlTypes.SqlBoolean)
        m_bAmsdokument = value
      End Set
    End Property

    Public Property iVerantwortlich() As SqlTypes.SqlInt32
      Get
        Return m_iVerantwortlich
      End Get
      Set(ByVal value As SqlTypes.SqlInt32)
        m_iVerantwortlich = value
      End Set
    End Property

    Public Property iZustaendiger() As SqlTypes.SqlInt32
      Get
        Return m_iZustaendiger
      End Get
      Set(ByVal value As SqlTypes.SqlInt32)
        m_iZustaendiger = value
      End Set
    End Property

    Public Property iUnterschriftlinks() As SqlTypes.SqlInt32
      Get
        Return m_iUnterschriftlinks
      End Get
      Set(ByVal value As SqlTypes.SqlInt32)
        m_iUnterschriftlinks = value
      End Set
    End Property

    Public Property iUnterschriftrechts() As SqlTypes.SqlInt32
      Get
        Return m_iUnterschriftrechts
      End Get
      Set(ByVal value As SqlTypes.SqlInt32)
        m_iUnterschriftrechts = value
      End Set
    End Property

    Public Property iPostzustellung() As SqlTypes.SqlInt32
      Get
        Return m_iPostzustellung
      End Get
      Set(ByVal value As SqlTypes.SqlInt32)
        m_iPostzustellung = value
      End Set
    End Property

    Public Property bAktiv() As SqlTypes.SqlBoolean
      Get
        Return m_bAktiv
      End Get
      Set(ByVal value As SqlTypes.SqlBoolean)
        m_bAktiv = value
      End Set
    End Property

    Public Property iStatusnr() As SqlTypes.SqlInt32
      Get
        Return m_iStatusnr
      End Get
      Set(ByVal value As SqlTypes.SqlInt32)
        m_iStatusnr = value
      End Set
    End Property

    Public Property bZustaendig_kube() As SqlTypes.SqlBoolean
      Get
        Return m_bZustaendig_kube
      End Get
      Set(ByVal value As SqlTypes.SqlBoolean)
        m_bZustaendig_kube = value
      End Set
    End Property

    Public Property sZustelladresse() As SqlTypes.SqlString
      Get
        Return m_sZustelladresse
      End Get
      Set(ByVal value As SqlTypes.SqlString)
        m_sZustelladresse = value
      End Set
    End Property

    Public Property bVertraulich() As SqlTypes.SqlBoolean
      Get
        Return m_bVertraulich
      End Get
      Set(ByVal value As SqlTypes.SqlBoolean)
        m_bVertraulich = value
      End Set
    End Property

    Public Property daErstellungsdatum() As SqlTypes.SqlDateTime
      Get
        Return m_daErstellungsdatum
      End Get
      Set(ByVal value As SqlTypes.SqlDateTime)
        m_daErstellungsdatum = value
      End Set
    End Property

    Public Property daArchivierungsdatum() As SqlTypes.SqlDateTime
      Get
        Return m_daArchivierungsdatum
      End Get
      Set(ByVal value As SqlTypes.SqlDateTime)
        m_daArchivierungsdatum = value
      End Set
    End Property

    Public Property daTermin() As SqlTypes.SqlDateTime
      Get
        Return m_daTermin
      End Get
      Set(ByVal value As SqlTypes.SqlDateTime)
        m_daTermin = value
      End Set
    End Property

    Public Property iMutiererteam() As SqlTypes.SqlInt32
      Get
        Return m_iMutiererteam
      End Get
      Set(ByVal value As SqlTypes.SqlInt32)
        m_iMutiererteam = value
      End Set
    End Property

    Public Property sAnredezustelladresse() As SqlTypes.SqlString
      Get
        Return m_sAnredezustelladresse
      End Get
      Set(ByVal value As SqlTypes.SqlString)
        m_sAnredezustelladresse = value
      End Set
    End Property

    Public Property iDokdurchkubeweitergegeben() As SqlTypes.SqlInt32
      Get
        Return m_iDokdurchkubeweitergegeben
      End Get
      Set(ByVal value As SqlTypes.SqlInt32)
        m_iDokdurchkubeweitergegeben = value
      End Set
    End Property

    Public Property iBck() As SqlTypes.SqlInt32
      Get
        Return m_iBck
      End Get
      Set(ByVal value As SqlTypes.SqlInt32)
        m_iBck = value
      End Set
    End Property

    Public Property iBearbeitungszeit_in_minuten() As SqlTypes.SqlInt32
      Get
        Return m_iBearbeitungszeit_in_minuten
      End Get
      Set(ByVal value As SqlTypes.SqlInt32)
        m_iBearbeitungszeit_in_minuten = value
      End Set
    End Property

    Public Property iMonierung_in_tagen() As SqlTypes.SqlInt32
      Get
        Return m_iMonierung_in_tagen
      End Get
      Set(ByVal value As SqlTypes.SqlInt32)
        m_iMonierung_in_tagen = value
      End Set
    End Property

    Public Property iAufbewahrung_elektronisch() As SqlTypes.SqlInt32
      Get
        Return m_iAufbewahrung_elektronisch
      End Get
      Set(ByVal value As SqlTypes.SqlInt32)
        m_iAufbewahrung_elektronisch = value
      End Set
    End Property

    Public Property iAufbewahrung_phaysisch() As SqlTypes.SqlInt32
      Get
        Return m_iAufbewahrung_phaysisch
      End Get
      Set(ByVal value As SqlTypes.SqlInt32)
        m_iAufbewahrung_phaysisch = value
      End Set
    End Property

    Public Property iIn_edoka_datenbank() As SqlTypes.SqlInt32
      Get
        Return m_iIn_edoka_datenbank
      End Get
      Set(ByVal value As SqlTypes.SqlInt32)
        m_iIn_edoka_datenbank = value
      End Set
    End Property

    Public Property iBearbeitung_nach_abschluss() As SqlTypes.SqlInt32
      Get
        Return m_iBearbeitung_nach_abschluss
      End Get
      Set(ByVal value As SqlTypes.SqlInt32)
        m_iBearbeitung_nach_abschluss = value
      End Set
    End Property

    Public Property sColdfolder() As SqlTypes.SqlString
      Get
        Return m_sColdfolder
      End Get
      Set(ByVal value As SqlTypes.SqlString)
        m_sColdfolder = value
      End Set
    End Property

    Public Property sColdschema() As SqlTypes.SqlString
      Get
        Return m_sColdschema
      End Get
      Set(ByVal value As SqlTypes.SqlString)
        m_sColdschema = value
      End Set
    End Property

    Public Property daErinnerungam() As SqlTypes.SqlDateTime
      Get
        Return m_daErinnerungam
      End Get
      Set(ByVal value As SqlTypes.SqlDateTime)
        m_daErinnerungam = value
      End Set
    End Property

    Public Property sFANummer1() As SqlTypes.SqlString
      Get
        Return m_sFANummer1
      End Get
      Set(ByVal value As SqlTypes.SqlString)
        m_sFANummer1 = value
      End Set
    End Property

    Public Property sFANummer2() As SqlTypes.SqlString
      Get
        Return m_sFANummer2
      End Get
      Set(ByVal value As SqlTypes.SqlString)
        m_sFANummer2 = value
      End Set
    End Property

    Public Property bFapartnerwechsel() As SqlTypes.SqlBoolean
      Get
        Return m_bFapartnerwechsel
      End Get
      Set(ByVal value As SqlTypes.SqlBoolean)
        m_bFapartnerwechsel = value
      End Set
    End Property

    Public Property bFAStatuswechsel() As SqlTypes.SqlBoolean
      Get
        Return m_bFAStatuswechsel
      End Get
      Set(ByVal value As SqlTypes.SqlBoolean)
        m_bFAStatuswechsel = value
      End Set
    End Property

    Public Property bFAVerantwortlicherwechsel() As SqlTypes.SqlBoolean
      Get
        Return m_bFAVerantwortlicherwechsel
      End Get
      Set(ByVal value As SqlTypes.SqlBoolean)
        m_bFAVerantwortlicherwechsel = value
      End Set
    End Property

    Public Property sBedRDokumentid() As SqlTypes.SqlString
      Get
        Return m_sBedRDokumentid
      End Get
      Set(ByVal value As SqlTypes.SqlString)
        m_sBedRDokumentid = value
      End Set
    End Property

    Public Property bBedRRetourniert() As SqlTypes.SqlBoolean
      Get
        Return m_bBedRRetourniert
      End Get
      Set(ByVal value As SqlTypes.SqlBoolean)
        m_bBedRRetourniert = value
      End Set
    End Property

    Public Property iBRVernichtungnachTagen() As SqlTypes.SqlInt32
      Get
        Return m_iBRVernichtungnachTagen
      End Get
      Set(ByVal value As SqlTypes.SqlInt32)
        m_iBRVernichtungnachTagen = value
      End Set
    End Property

    Public Property bOfficedokumentgeloescht() As SqlTypes.SqlBoolean
      Get
        Return m_bOfficedokumentgeloescht
      End Get
      Set(ByVal value As SqlTypes.SqlBoolean)
        m_bOfficedokumentgeloescht = value
      End Set
    End Property

    Public Property sFanummer3() As SqlTypes.SqlString
      Get
        Return m_sFanummer3
      End Get
      Set(ByVal value As SqlTypes.SqlString)
        m_sFanummer3 = value
      End Set
    End Property

    Public Property sVvnr() As SqlTypes.SqlString
      Get
        Return m_sVvnr
      End Get
      Set(ByVal value As SqlTypes.SqlString)
        m_sVvnr = value
      End Set
    End Property

    Public Property iAnzeigeStatus() As SqlTypes.SqlInt32
      Get
        Return m_iAnzeigeStatus
      End Get
      Set(ByVal value As SqlTypes.SqlInt32)
        m_iAnzeigeStatus = value
      End Set
    End Property

    Public Property bBl_scan() As SqlTypes.SqlBoolean
      Get
        Return m_bBl_scan
      End Get
      Set(ByVal value As SqlTypes.SqlBoolean)
        m_bBl_scan = value
      End Set
    End Property

    Public Property bBldossier() As SqlTypes.SqlBoolean
      Get
        Return m_bBldossier
      End Get
      Set(ByVal value As SqlTypes.SqlBoolean)
        m_bBldossier = value
      End Set
    End Property
    ''' <summary>
    ''' Returns True unconditionally, so the result carries nothing from ProzedurMitAllenWerten, and
    ''' any failure has to show up some other way, such as an exception. Only the procedure name is
    ''' passed; which values reach pr_dokument_Insert, and in what form, is decided inside that
    ''' inherited method.
    ''' </summary>
    Public Function Insert() As Boolean
      ' Insert and Update differ only in this procedure name, so any change to how values are sent
      ' affects both.
      ProzedurMitAllenWerten("pr_dokument_Insert")
      Return True
    End Function
    ''' <summary>
    ''' Writes every property back to the row of sDokumentid.
    ''' </summary>
    Public Function Update() As Boolean
      ' Unlike SelectOne, no parameter is built here; the method depends entirely on
      ' ProzedurMitAllenWerten for the procedure's inputs, and the True below is again a constant.
      ProzedurMitAllenWerten("pr_dokument_Update")
      Return True
    End Function
    ''' <summary>
    ''' Reloads every property from the row of sDokumentid.
    ''' </summary>
    Public Function SelectOne() As DataTable
      ' Reads m_sDokumentid directly rather than through the property, and the
      ' SqlParameter(String, Object) constructor infers the SQL type from the SqlString value. If
      ' the identifier was never assigned, the parameter carries a Null SqlString. The procedure's
      ' result goes through Prozedur and then Laden, and the DataTable Laden returns is passed
      ' back unchanged.
      Return Laden(Prozedur("pr_dokument_SelectOne", New SqlClient.SqlParameter("@dokumentid", m_sDokumentid)))
    End Function
End Class
End Namespace
