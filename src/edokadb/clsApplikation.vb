Namespace edokadb

    ''' <summary>
    ''' Value holder for one application's configuration row, with every setting kept as a nullable
    ''' SqlTypes value. SelectOne loads the row; nothing here saves it.
    ''' </summary>
    Public Class clsApplikation
        Inherits clsDBInteractionBase

#Region " Declarations "
        ''' <summary>
        ''' Every field is an SqlTypes structure whose default value is Null, so each property reads
        ''' as Null until it is assigned. This includes iApplikationsnr, because its guard only runs
        ''' when a value is set.
        ''' </summary>
        Private m_bNet_use As SqlTypes.SqlBoolean
        Private m_bShowlogin As SqlTypes.SqlBoolean
        Private m_bAktiv As SqlTypes.SqlBoolean
        ''' <summary>
        ''' The spelling daLetzer in the first of these three fields differs from the other two, and
        ''' its property daLetzer_ams_run uses the same spelling, so any rename must change the
        ''' field, the property and every caller together.
        ''' </summary>
        Private m_daLetzer_ams_run, m_daLetzter_rdm_run, m_daLetzter_host_run As SqlTypes.SqlDateTime
        Private m_daErstellt_am, m_daMutiert_am, m_daLetzter_cold_run As SqlTypes.SqlDateTime
        Private m_iZeitintervall_in_Minuten As SqlTypes.SqlInt32
        Private m_iAnzahl_Cold_Viewer As SqlTypes.SqlInt32
        Private m_iApplikationsnr As SqlTypes.SqlInt32
        Private m_iBcfont_groesse As SqlTypes.SqlInt32
        Private m_iMandantnr As SqlTypes.SqlInt32
        ''' <summary>
        ''' Declaring several names in one statement gives each the same SqlInt32 type and the same
        ''' Null default; iMutierer only shares this type with the hour counters and is exposed
        ''' through its own property next to the creation and change timestamps.
        ''' </summary>
        Private m_iColdstunden, m_iRdmstunden, m_iAmsstunden, m_iMutierer, m_iHoststunden As SqlTypes.SqlInt32
        Private m_sColdsystem As SqlTypes.SqlString
        Private m_sColduser As SqlTypes.SqlString
        Private m_sColdpassword As SqlTypes.SqlString
        ''' <summary>
        ''' These string settings are grouped only by type, and the order within each declaration
        ''' has no meaning; each one is reached only through the property of the same name without
        ''' the m_ prefix.
        ''' </summary>
        Private m_sPfad_excel_vorlagen, m_sPfad_word_vorlagen, m_sPfad_dokumente, m_sDokument_server, m_sColdstart, m_sVideomenu As SqlTypes.SqlString
        Private m_sColdgui, m_sPasswort_vorlagenverwaltung, m_sLogisches_laufwerk, m_sPfad_temporaer_dokumente, m_sPasswort_report As SqlTypes.SqlString
        Private m_sUser_report, m_sPfad_reportdateien, m_sBarcode_font, m_sMailadresse, m_sVersion, m_sPasswort_wordvorlagen As SqlTypes.SqlString
        Private m_sPasswort_fileserver, m_sUser_fileserver, m_sReport_server, m_sReport_db, m_sPasswort_excelvorlagen As SqlTypes.SqlString
        Private m_cutoverdate As SqlTypes.SqlString
#End Region


#Region " Properties "

        ''' <summary>
        ''' Apart from this one, every property accepts Null, so any setting except the application
        ''' number can be left empty.
        ''' </summary>
        Public Property iApplikationsnr() As SqlTypes.SqlInt32
            Get
                ' SqlInt32 is a structure, so the caller receives a copy, and changing that copy
                ' does not change the number this object sends from SelectOne.
                Return m_iApplikationsnr
            End Get
            Set(ByVal Value As SqlTypes.SqlInt32)
                ' The check runs before the assignment, so a rejected Null leaves the earlier
                ' number in place. The exception names iApplikationsnr as its parameter, and this
                ' is the only setter that rejects any value.
                If Value.IsNull Then
                    Throw New ArgumentOutOfRangeException("iApplikationsnr", "iApplikationsnr can't be NULL")
                End If
                ' This is reached only for a non-Null value; for example, assigning 7 stores 7
                ' here, and the next SelectOne call passes 7 as @applikationsnr.
                m_iApplikationsnr = Value
            End Set
        End Property

        ''' <summary>
        ''' The version text is stored and returned unchanged; nothing compares it with any other
        ''' value or parses it.
        ''' </summary>
        Public Property sVersion() As SqlTypes.SqlString
            Get
                Return m_sVersion
            End Get
            Set(ByVal Value As SqlTypes.SqlString)
                m_sVersion = Value
            End Set
        End Property

        ''' <summary>
        ''' No check is made that the server name is reachable or well formed; the value is held
        ''' exactly as assigned, Null included.
        ''' </summary>
        Public Property sDokument_server() As SqlTypes.SqlString
            Get
                Return m_sDokument_server
            End Get
            Set(ByVal Value As SqlTypes.SqlString)
                m_sDokument_server = Value
            End Set
        End Property

        ''' <summary>
        ''' SqlBoolean has three states, and Null is neither True nor False. Reading Value on a Null
        ''' SqlBoolean throws SqlNullValueException, so callers should test IsNull first. The same
        ''' applies to bShowlogin and bAktiv.
        ''' </summary>
        Public Property bNet_use() As SqlTypes.SqlBoolean
            Get
                Return m_bNet_use
            End Get
            Set(ByVal Value As SqlTypes.SqlBoolean)
                m_bNet_use = Value
            End Set
        End Property

        ''' <summary>
        ''' The drive setting is held as free text, so a value with or without a trailing colon or
        ''' separator is kept exactly as given.
        ''' </summary>
        Public Property sLogisches_laufwerk() As SqlTypes.SqlString
            Get
                Return m_sLogisches_laufwerk
            End Get
            Set(ByVal Value As SqlTypes.SqlString)
                m_sLogisches_laufwerk = Value
            End Set
        End Property

        ''' <summary>
        ''' None of the path properties check that the folder exists or normalise separators, so
        ''' callers that build file names from them must handle missing or trailing separators
        ''' themselves.
        ''' </summary>
        Public Property sPfad_dokumente() As SqlTypes.SqlString
            Get
                Return m_sPfad_dokumente
            End Get
            Set(ByVal Value As SqlTypes.SqlString)
                m_sPfad_dokumente = Value
            End Set
        End Property

        Public Property sPfad_word_vorlagen() As SqlTypes.SqlString
            Get
                Return m_sPfad_word_vorlagen
            End Get
            Set(ByVal Value As SqlTypes.SqlString)
                m_sPfad_word_vorlagen = Value
            End Set
        End Property

        Public Property sPfad_excel_vorlagen() As SqlTypes.SqlString
            Get
                Return m_sPfad_excel_vorlagen
            End Get
            Set(ByVal Value As SqlTypes.SqlString)
                m_sPfad_excel_vorlagen = Value
            End Set
        End Property

        Public Property sPfad_temporaer_dokumente() As SqlTypes.SqlString
            Get
                Return m_sPfad_temporaer_dokumente
            End Get
            Set(ByVal Value As SqlTypes.SqlString)
                m_sPfad_temporaer_dokumente = Value
            End Set
        End Property

        ''' <summary>
        ''' The file server user and the password in sPasswort_fileserver are separate fields with
        ''' no shared setter, so one can be assigned or left Null without the other.
        ''' </summary>
        Public Property sUser_fileserver() As SqlTypes.SqlString
            Get
                Return m_sUser_fileserver
            End Get
            Set(ByVal Value As SqlTypes.SqlString)
                m_sUser_fileserver = Value
            End Set
        End Property

        Public Property sPasswort_fileserver() As SqlTypes.SqlString
            Get
                Return m_sPasswort_fileserver
            End Get
            Set(ByVal Value As SqlTypes.SqlString)
                m_sPasswort_fileserver = Value
            End Set
        End Property

        Public Property sPasswort_wordvorlagen() As SqlTypes.SqlString
            Get
                Return m_sPasswort_wordvorlagen
            End Get
            Set(ByVal Value As SqlTypes.SqlString)
                m_sPasswort_wordvorlagen = Value
            End Set
        End Property

        ''' <summary>
        ''' The Word and Excel template passwords are independent fields; assigning one does not
        ''' affect the other.
        ''' </summary>
        Public Property sPasswort_excelvorlagen() As SqlTypes.SqlString
            Get
                Return m_sPasswort_excelvorlagen
            End Get
            Set(ByVal Value As SqlTypes.SqlString)
                m_sPasswort_excelvorlagen = Value
            End Set
        End Property

        ''' <summary>
        ''' The report database and report server are stored separately, and nothing combines them
        ''' into a connection string here.
        ''' </summary>
        Public Property sReport_db() As SqlTypes.SqlString
            Get
                Return m_sReport_db
            End Get
            Set(ByVal Value As SqlTypes.SqlString)
                m_sReport_db = Value
            End Set
        End Property

        Public Property sReport_server() As SqlTypes.SqlString
            Get
                Return m_sReport_server
            End Get
            Set(ByVal Value As SqlTypes.SqlString)
                m_sReport_server = Value
            End Set
        End Property


        Public Property sPfad_reportdateien() As SqlTypes.SqlString
            Get
                Return m_sPfad_reportdateien
            End Get
            Set(ByVal Value As SqlTypes.SqlString)
                m_sPfad_reportdateien = Value
            End Set
        End Property

        ''' <summary>
        ''' The report user and sPasswort_report are kept unchanged and independent, and either may
        ''' be Null while the other holds a value.
        ''' </summary>
        Public Property sUser_report() As SqlTypes.SqlString
            Get
                Return m_sUser_report
            End Get
            Set(ByVal Value As SqlTypes.SqlString)
                m_sUser_report = Value
            End Set
        End Property

        Public Property sPasswort_report() As SqlTypes.SqlString
            Get
                Return m_sPasswort_report
            End Get
            Set(ByVal Value As SqlTypes.SqlString)
                m_sPasswort_report = Value
            End Set
        End Property

        ''' <summary>
        ''' The font name is kept as plain text; nothing here checks that a font by that name is
        ''' installed.
        ''' </summary>
        Public Property sBarcode_font() As SqlTypes.SqlString
            Get
                Return m_sBarcode_font
            End Get
            Set(ByVal Value As SqlTypes.SqlString)
                m_sBarcode_font = Value
            End Set
        End Property

        ''' <summary>
        ''' The barcode font and its size are set independently. Nothing here ties a size to a font
        ''' or rejects zero or negative sizes.
        ''' </summary>
        Public Property iBcfont_groesse() As SqlTypes.SqlInt32
            Get
                Return m_iBcfont_groesse
            End Get
            Set(ByVal Value As SqlTypes.SqlInt32)
                m_iBcfont_groesse = Value
            End Set
        End Property

        ''' <summary>
        ''' The address is stored as given, with no format check, so an empty or malformed value
        ''' passes through unchanged.
        ''' </summary>
        Public Property sMailadresse() As SqlTypes.SqlString
            Get
                Return m_sMailadresse
            End Get
            Set(ByVal Value As SqlTypes.SqlString)
                m_sMailadresse = Value
            End Set
        End Property

        Public Property bShowlogin() As SqlTypes.SqlBoolean
            Get
                Return m_bShowlogin
            End Get
            Set(ByVal Value As SqlTypes.SqlBoolean)
                m_bShowlogin = Value
            End Set
        End Property

        ''' <summary>
        ''' The client number is only a stored value; SelectOne sends the application number alone,
        ''' so this field plays no part in choosing which row is loaded.
        ''' </summary>
        Public Property iMandantnr() As SqlTypes.SqlInt32
            Get
                Return m_iMandantnr
            End Get
            Set(ByVal Value As SqlTypes.SqlInt32)
                m_iMandantnr = Value
            End Set
        End Property


        ''' <summary>
        ''' Setting this flag has no effect on SelectOne, which passes only the application number,
        ''' so an inactive row is requested the same way as an active one.
        ''' </summary>
        Public Property bAktiv() As SqlTypes.SqlBoolean
            Get
                Return m_bAktiv
            End Get
            Set(ByVal Value As SqlTypes.SqlBoolean)
                m_bAktiv = Value
            End Set
        End Property

        ''' <summary>
        ''' Neither timestamp is filled in automatically, and no check ties daMutiert_am to a moment
        ''' after daErstellt_am; both keep exactly what the caller assigns.
        ''' </summary>
        Public Property daErstellt_am() As SqlTypes.SqlDateTime
            Get
                Return m_daErstellt_am
            End Get
            Set(ByVal Value As SqlTypes.SqlDateTime)
                m_daErstellt_am = Value
            End Set
        End Property

        Public Property daMutiert_am() As SqlTypes.SqlDateTime
            Get
                Return m_daMutiert_am
            End Get
            Set(ByVal Value As SqlTypes.SqlDateTime)
                m_daMutiert_am = Value
            End Set
        End Property

        ''' <summary>
        ''' Any Int32 or Null is accepted, and nothing links this number to daMutiert_am, so a
        ''' caller recording a change must set both.
        ''' </summary>
        Public Property iMutierer() As SqlTypes.SqlInt32
            Get
                Return m_iMutierer
            End Get
            Set(ByVal Value As SqlTypes.SqlInt32)
                m_iMutierer = Value
            End Set
        End Property

        ''' <summary>
        ''' The last-run timestamps are stored exactly as given, and Null is allowed. SqlDateTime
        ''' covers a narrower range than DateTime, so converting an out-of-range DateTime throws
        ''' before the value ever reaches this setter.
        ''' </summary>
        Public Property daLetzter_cold_run() As SqlTypes.SqlDateTime
            Get
                Return m_daLetzter_cold_run
            End Get
            Set(ByVal Value As SqlTypes.SqlDateTime)
                m_daLetzter_cold_run = Value
            End Set
        End Property


        Public Property daLetzer_ams_run() As SqlTypes.SqlDateTime
            Get
                Return m_daLetzer_ams_run
            End Get
            Set(ByVal Value As SqlTypes.SqlDateTime)
                m_daLetzer_ams_run = Value
            End Set
        End Property

        ''' <summary>
        ''' Like the other last-run fields, this one is stored only when assigned and never updated
        ''' by this class itself.
        ''' </summary>
        Public Property daLetzter_rdm_run() As SqlTypes.SqlDateTime
            Get
                Return m_daLetzter_rdm_run
            End Get
            Set(ByVal Value As SqlTypes.SqlDateTime)
                m_daLetzter_rdm_run = Value
            End Set
        End Property

        Public Property daLetzter_host_run() As SqlTypes.SqlDateTime
            Get
                Return m_daLetzter_host_run
            End Get
            Set(ByVal Value As SqlTypes.SqlDateTime)
                m_daLetzter_host_run = Value
            End Set
        End Property

        ''' <summary>
        ''' The hour fields accept Null, zero and negative values, because their setters perform no
        ''' checks.
        ''' </summary>
        Public Property iRdmstunden() As SqlTypes.SqlInt32
            Get
                Return m_iRdmstunden
            End Get
            Set(ByVal Value As SqlTypes.SqlInt32)
                m_iRdmstunden = Value
            End Set
        End Property

        Public Property iColdstunden() As SqlTypes.SqlInt32
            Get
                Return m_iColdstunden
            End Get
            Set(ByVal Value As SqlTypes.SqlInt32)
                m_iColdstunden = Value
            End Set
        End Property

        Public Property iAmsstunden() As SqlTypes.SqlInt32
            Get
                Return m_iAmsstunden
            End Get
            Set(ByVal Value As SqlTypes.SqlInt32)
                m_iAmsstunden = Value
            End Set
        End Property

        ''' <summary>
        ''' With these four counters and the four last-run timestamps kept in separate fields,
        ''' nothing here pairs a run time with its hour count or computes elapsed time from them.
        ''' </summary>
        Public Property iHoststunden() As SqlTypes.SqlInt32
            Get
                Return m_iHoststunden
            End Get
            Set(ByVal Value As SqlTypes.SqlInt32)
                m_iHoststunden = Value
            End Set
        End Property

        Public Property sColdsystem() As SqlTypes.SqlString
            Get
                Return m_sColdsystem
            End Get
            Set(ByVal Value As SqlTypes.SqlString)
                m_sColdsystem = Value
            End Set
        End Property

        ''' <summary>
        ''' The cold user, the password in sColdpassword and the system name in sColdsystem are
        ''' three independent fields with no shared validation.
        ''' </summary>
        Public Property sColduser() As SqlTypes.SqlString
            Get
                Return m_sColduser
            End Get
            Set(ByVal Value As SqlTypes.SqlString)
                m_sColduser = Value
            End Set
        End Property

        Public Property sColdpassword() As SqlTypes.SqlString
            Get
                Return m_sColdpassword
            End Get
            Set(ByVal Value As SqlTypes.SqlString)
                m_sColdpassword = Value
            End Set
        End Property

        Public Property sColdgui() As SqlTypes.SqlString
            Get
                Return m_sColdgui
            End Get
            Set(ByVal Value As SqlTypes.SqlString)
                m_sColdgui = Value
            End Set
        End Property

        ''' <summary>
        ''' This password is separate from the Word and Excel template passwords, so setting it
        ''' leaves those unchanged.
        ''' </summary>
        Public Property sPasswort_vorlagenverwaltung() As SqlTypes.SqlString
            Get
                Return m_sPasswort_vorlagenverwaltung
            End Get
            Set(ByVal Value As SqlTypes.SqlString)
                m_sPasswort_vorlagenverwaltung = Value
            End Set
        End Property

        ''' <summary>
        ''' No bounds are enforced, so a count of zero, a negative count or Null is stored as given.
        ''' </summary>
        Public Property iAnzahl_Cold_Viewer() As SqlTypes.SqlInt32
            Get
                Return m_iAnzahl_Cold_Viewer
            End Get
            Set(ByVal Value As SqlTypes.SqlInt32)
                m_iAnzahl_Cold_Viewer = Value
            End Set
        End Property

        ''' <summary>
        ''' Any Int32 is accepted here, including Null, zero or a negative number. A caller that
        ''' uses this as a timer interval has to guard against those values itself. As an example of
        ''' the scale, 15 minutes converted to milliseconds is 900000.
        ''' </summary>
        Public Property iZeitintervall_in_Minuten() As SqlTypes.SqlInt32
            Get
                Return m_iZeitintervall_in_Minuten
            End Get
            Set(ByVal Value As SqlTypes.SqlInt32)
                m_iZeitintervall_in_Minuten = Value
            End Set
        End Property

        ''' <summary>
        ''' Stored as plain text and never run or parsed by this class.
        ''' </summary>
        Public Property sColdstart() As SqlTypes.SqlString
            Get
                Return m_sColdstart
            End Get
            Set(ByVal Value As SqlTypes.SqlString)
                m_sColdstart = Value
            End Set
        End Property

        ''' <summary>
        ''' Held unchanged like the other string settings, with Null allowed.
        ''' </summary>
        Public Property sVideomenu() As SqlTypes.SqlString
            Get
                Return m_sVideomenu
            End Get
            Set(ByVal Value As SqlTypes.SqlString)
                m_sVideomenu = Value
            End Set
        End Property

#End Region

#Region " Methods "
        ''' <summary>
        ''' Set iApplikationsnr before calling this, because the lookup key is read from the field
        ''' at call time; if it was never set, the field still holds its Null default.
        ''' </summary>
        Public Function SelectOne() As DataTable
            ' The result is only returned and never copied into the properties above, so after the
            ' call every property still holds its earlier value; for example, with number 3 set
            ' the procedure receives @applikationsnr = 3, and reading sVersion afterwards gives
            ' whatever was assigned before, not the loaded column.
            Return Laden(Prozedur("pr_applikation_SelectOne", New SqlClient.SqlParameter("@applikationsnr", m_iApplikationsnr)))
        End Function
#End Region

    End Class
End Namespace
