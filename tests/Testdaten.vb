Imports System.Text

''' <summary>
''' Test data in the document database, reached through the shipped settings like the service.
''' </summary>
Module Testdaten
    ''' <summary>
    ''' Creates the shared Globals.Param from Parameters.xml on first use and ensures WorkDir
    ''' exists. Every helper connects through it, so changes a test makes to Globals.Param also
    ''' reach the helpers.
    ''' </summary>
    Function Settings() As EDKB12WS.Parameters
        If Globals.Param Is Nothing Then Globals.Param = New EDKB12WS.Parameters()
        Directory.CreateDirectory(Globals.Param.WorkDir)
        Return Globals.Param
    End Function

    Function Tabelle(ByVal sql As String, ByVal ParamArray werte() As Object) As DataTable
        Using cn As New SqlConnection(Settings().connectionstring), cmd As New SqlCommand(sql, cn)
            For i As Integer = 0 To werte.Length - 1
                cmd.Parameters.AddWithValue("@p" & i, werte(i))
            Next
            Dim t As New DataTable
            cn.Open()
            t.Load(cmd.ExecuteReader())
            Return t
        End Using
    End Function

    ''' <summary>
    ''' Returns the first column of the first row, and throws when the query returns no rows.
    ''' </summary>
    Function Wert(ByVal sql As String, ByVal ParamArray werte() As Object) As Object
        Return Tabelle(sql, werte).Rows(0)(0)
    End Function

    ''' <summary>
    ''' Returns journal entries numbered above seit in order, one per line, for Contains checks.
    ''' </summary>
    Function Journal(ByVal seit As Integer) As String
        Using cn As New SqlConnection(Settings().connectionstring_Journale), cmd As New SqlCommand("select eintrag from journal where eintragnr > @p0 order by eintragnr", cn)
            cmd.Parameters.AddWithValue("@p0", seit)
            cn.Open()
            Dim r = cmd.ExecuteReader(), s As New StringBuilder
            While r.Read()
                s.AppendLine(r.GetString(0))
            End While
            Return s.ToString()
        End Using
    End Function

    ''' <summary>
    ''' Gives 0 for an empty journal, so Journal(0) then returns every entry.
    ''' </summary>
    Function JournalStand() As Integer
        Using cn As New SqlConnection(Settings().connectionstring_Journale), cmd As New SqlCommand("select coalesce(max(eintragnr), 0) from journal", cn)
            cn.Open()
            Return cmd.ExecuteScalar()
        End Using
    End Function

    ''' <summary>
    ''' Creates staff member, profile, team, partner, template, document type with the fields
    ''' Kunde and Betrag, its status rows and the application row; returns the request's
    ''' DokumentTypNr (with the offset Check_Umfeld subtracts).
    ''' </summary>
    Function Dokumenttyp(ByVal vorlage As String, Optional ByVal zuRetournieren As Boolean = False, Optional ByVal anwendungnr As Integer = 1) As Integer
        ' The next free type number keys every row below, so each call makes a fresh type. Field
        ' numbers are nr*10+1 and nr*10+2: nr 3 gives 31 and 32.
        Dim nr As Integer = Wert("select coalesce(max(dokumenttypnr), 0) + 1 from dokumenttyp")
        ' The shared rows for application, staff, team, profile and partner use on conflict do
        ' nothing, so repeated calls succeed. The per-type rows are new each time.
        Tabelle("insert into applikation values (1, 'pw', 'Barcode 25i', 24) on conflict do nothing;" &
                "insert into mitarbeiter values (7, 'TG7', 'Muster') on conflict do nothing;" &
                "insert into mitarbeiter values (1, 'TG1', 'Support') on conflict do nothing;" &
                "insert into team values (5, 'Team 5') on conflict do nothing;" &
                "insert into profil values (8, 7, 5, 11, 12) on conflict do nothing;" &
                "insert into partner values (4711, 'Partner') on conflict do nothing;" &
                "insert into office_vorlage values (@p0, @p1, 'EDK_', true);" &
                "insert into office_vorlage_datei values (@p0, 'Vorlage', @p2);" &
                "insert into office2010_vorlage_datei values (@p0, 'Vorlage 2010', @p2, 5);" &
                "insert into dokumenttyp values (@p0, @p3, @p0, @p4, 10, 5, 3, 30, 14, 0, 'folder', 'schema');" &
                "insert into vorlagenfeld values (@p0 * 10 + 1, @p0, 'Kunde', 0), (@p0 * 10 + 2, @p0, 'Betrag', 0);" &
                "insert into dokumenttyp_status (dokumenttypnr, sequenz, statustyp, bezeichnung) values (@p0, 1, 1, 'erfasst'), (@p0, 2, 3, 'erstellt'), (@p0, 3, 4, 'versandt');" &
                "insert into idv_makro values (@p0, 1, 'Makro1', false)",
                nr, anwendungnr, Encoding.UTF8.GetBytes(vorlage), "Typ " & nr, zuRetournieren)
        ' Adds the offset the service subtracts again.
        Return 900000000 + nr
    End Function

    ''' <summary>
    ''' Builds a creation request from TG7 for partner 4711, with fanummer3 4242 and the dokwerte
    ''' Kunde and Betrag matching the template's fields.
    ''' </summary>
    Function Anfrage(ByVal dokumentTypNr As Integer, Optional ByVal kunde As String = "Hans Muster") As String
        Return "<action><actionType>DokumentErstellung</actionType><creatorTgNr>TG7</creatorTgNr>" &
            "<sourceApplication>Test</sourceApplication><parameters>" &
            "<parameter><name>creatorTg</name><value>TG7</value></parameter>" &
            "<parameter><name>DokumentTypNr</name><value>" & dokumentTypNr & "</value></parameter>" &
            "<parameter><name>PartnerNr</name><value>4711</value></parameter>" &
            "<parameter><name>fanummer3</name><value>4242</value></parameter></parameters>" &
            "<dokwerte><parameter><name>Kunde</name><value>" & kunde & "</value></parameter>" &
            "<parameter><name>Betrag</name><value>100.00</value></parameter></dokwerte></action>"
    End Function

    Function Einreihen(ByVal anfrage As String) As Integer
        ' Queues the request as UTF-8 bytes and returns the new row's rowid for Status and
        ' Abwarten. The status is left to the table default.
        Return Wert("insert into edk_data (dateiname, edkdaten) values ('anfrage.xml', @p0) returning rowid", Encoding.UTF8.GetBytes(anfrage))
    End Function

    ''' <summary>
    ''' The service, started and stopped as the service control manager would.
    ''' </summary>
    Class Dienst
        Inherits EDKB12WS.Service1
        ''' <summary>
        ''' OnStart and OnStop are protected, so the subclass exposes them to the tests.
        ''' </summary>
        Sub Starten()
            OnStart(New String() {""})
        End Sub
        Sub Anhalten()
            OnStop()
        End Sub
    End Class

    ''' <summary>
    ''' One timer tick: processes every waiting request. The tick enables the timer at its end,
    ''' so the timer is stopped again.
    ''' </summary>
    Sub Verarbeiten()
        Dim d As New Dienst
        ' The handler is called directly with no sender or event args, outside the timer.
        d.CheckTimer_Elapsed(Nothing, Nothing)
        d.Anhalten()
    End Sub
End Module
