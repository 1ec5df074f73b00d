Imports System.Text
Imports System.Threading

''' <summary>
''' The service's jobs, run through Service1 and ModMain against the database stand-in.
''' </summary>
Public Class DienstTests
    ''' <summary>
    ''' Template in the line format the service fills: a PROTECTION line, two PAGE lines (so two
    ''' pages, which the barcode test counts), field Ort with the preset value Bern, bookmark Betrag
    ''' and field Kunde with macro Pruefen. Kunde and Betrag are filled from the request's dokwerte,
    ''' while Ort keeps Bern.
    ''' </summary>
    Private Const Vorlage As String = "PROTECTION|2|pw" & vbLf & "PAGE|Kopf" & vbLf & "FIELD|Ort|Bern||" & vbLf &
        "PAGE|" & vbLf & "BOOKMARK|Betrag|" & vbLf & "FIELD|Kunde|||Pruefen"

    ''' <summary>
    ''' The tests read 3 as document created and 2 as request rejected or failed.
    ''' </summary>
    Private Shared Function Status(ByVal rowid As Integer) As Integer
        Return Wert("select status from edk_data where rowid = @p0", rowid)
    End Function

    ''' <summary>
    ''' The request's type number carries the 900000000 offset and the dokument table stores it
    ''' without, so 900000042 looks up type 42. Rows(0) throws if no document was created for the
    ''' type.
    ''' </summary>
    Private Shared Function Dokument(ByVal typ As Integer) As DataRow
        Return Tabelle("select * from dokument where dokumenttypnr = @p0", typ - 900000000).Rows(0)
    End Function

    ''' <summary>
    ''' Decodes the stored document bytes as UTF-8, so the template lines can be checked as text.
    ''' </summary>
    Private Shared Function Datei(ByVal id As String) As String
        Return Encoding.UTF8.GetString(Wert("select dokument from doks where dokumentid = @p0", id))
    End Function

    ''' <summary>
    ''' Polls every 200 ms until the request reaches status 2 or higher or 60 seconds pass, then
    ''' reads the status once more. On a timeout the test gets a status below 2 and its assertion
    ''' fails instead of hanging.
    ''' </summary>
    Private Shared Function Abwarten(ByVal rowid As Integer) As Integer
        Dim bis = Now.AddSeconds(60)
        Do While Status(rowid) < 2 And Now < bis
            Thread.Sleep(200)
        Loop
        Return Status(rowid)
    End Function

    ''' <summary>
    ''' Runs the real timer via OnStart, so requests are picked up without calling the tick
    ''' directly.
    ''' </summary>
    <Fact>
    Public Sub Start_liest_Einstellungen_und_pollt()
        Dim typ = Dokumenttyp(Vorlage)
        Dim d As New Dienst
        d.Starten()
        Try
            ' Both values come from the shipped Parameters.xml that Start loads.
            Assert.Equal(2000, Globals.Param.TimerInterval)
            Assert.Equal("/tmp/edkb12ws", Globals.Param.WorkDir)
            Dim log = String.Join(vbLf, New EventLog("Log_EDKB07").Entries.Cast(Of EventLogEntry).Select(Function(e) e.Message))
            Assert.Contains("EDKB12 gestartet", log)
            Assert.Contains("Initial Catalog=edoka;User ID=edkb12;Password=*****", log)
            Assert.DoesNotContain("Password=edkb12", log)
            Assert.Equal(3, Abwarten(Einreihen(Anfrage(typ))))
            ' An invalid request names no creator: status 2 and no message, not even to the
            ' creator of the request before it; the service then goes on polling.
            Dim meldungen = Wert("select count(*) from edk_meldung")
            Assert.Equal(2, Abwarten(Einreihen("<action><parameters>")))
            Assert.Equal(meldungen, Wert("select count(*) from edk_meldung"))
            Assert.Equal(3, Abwarten(Einreihen(Anfrage(typ))))
            ' The tick enables the timer again once no request is left; stop after that.
            Thread.Sleep(1000)
        Finally
            ' Stopping in Finally keeps the timer from running on into other tests when an
            ' assertion fails.
            d.Anhalten()
        End Try
    End Sub

    <Fact>
    Public Sub Anfrage_wird_Dokument_mit_Meldung()
        Dim typ = Dokumenttyp(Vorlage)
        ' The journal's highest entry number before the run, so Journal(stand) returns only this
        ' run's entries.
        Dim stand = JournalStand()
        Dim rowid = Einreihen(Anfrage(typ))
        ' One tick, run synchronously, so the status can be checked right after.
        Verarbeiten()
        Assert.Equal(3, Status(rowid))
        Dim dok = Dokument(typ)
        Dim id As String = dok("dokumentid")
        ' The id is OFFEDK000, the four-digit current year, then nine digits: 22 characters in
        ' total.
        Assert.Matches("^OFFEDK000" & Now.Year & "\d{9}$", id)
        ' Characters 7 to 21 (000, the year and the first eight of the nine digits) give the check
        ' digit, which is the last character. Pruefziffer pads with a leading space, which Trim
        ' removes.
        Assert.Equal(Trim(New EDKB12WS.clsDivFnkt().Pruefziffer(Mid(id, 7, 15))), Right(id, 1))
        ' The prefix EDK_ comes from the office_vorlage row. Application 1 gives .doc.
        Assert.Equal("EDK_" & id & ".doc", dok("dokumentname"))
        ' The request's fanummer3 value 4242 is written into fanummer1 and fanummer3 with
        ' different labels.
        Assert.Equal("Ordernr: 4242", dok("fanummer1"))
        Assert.Equal("Avalog: 4242", dok("fanummer3"))
        Assert.Equal("schema", dok("coldschema"))
        ' Creator 7 is the staff member with TG7 from the request. Team 5 and signature 11 match
        ' the profil row inserted for that staff member.
        Assert.Equal(7, dok("ersteller"))
        Assert.Equal(5, dok("erstellerteam"))
        Assert.Equal(11, dok("unterschriftlinks"))
        ' The document's status row is the one of statustyp 3, 'erstellt' in dokumenttyp_status.
        Assert.Equal(Wert("select statusnr from status where dokumentid = @p0 and statustyp = 3", id), dok("statusnr"))
        Assert.Equal(2L, Wert("select count(*) from statushistory where dokumentid = @p0", id))
        Assert.Equal(5L, Wert("select count(*) from dokument_coldindex where dokumentid = @p0 and indextyp = 1", id))
        Assert.Equal("Hans Muster", Wert("select wert from dokumentinformation i join vorlagenfeld v using (vorlagenfeldnr) where dokumentid = @p0 and feldname = 'Kunde'", id))
        Dim text = Datei(id)
        Assert.Contains("FIELD|Kunde|Hans Muster||Pruefen", text)
        Assert.Contains("BOOKMARK|Betrag|100.00", text)
        Assert.Contains("FIELD|Ort|Bern||", text)
        Assert.Contains("HEADERBOOKMARK|Dokumentid|" & id, text)
        Assert.Contains("VARIABLE|Kunde|Hans Muster", text)
        Assert.Contains("PROTECTION|2|pw", text)
        Assert.Contains("MACRO|Pruefen", text)
        Assert.EndsWith("MACRO|Makro1" & vbLf, text, StringComparison.Ordinal)
        ' The success message goes to the creator (7) with status 3.
        Dim meldung = Tabelle("select * from edk_meldung where dokumentid = @p0", id).Rows(0)
        Assert.Equal(3, meldung("status"))
        Assert.Equal(7, meldung("mitarbeiter"))
        Assert.Equal("Dokument für Partner 4711 erstellt", meldung("betreff"))
        ' The message names the type without the offset.
        Assert.Equal("Das Dokument Typ " & (typ - 900000000) & " für Partner 4711 wurde erstellt.", meldung("meldung"))
        Dim eintraege = Journal(stand)
        Assert.Contains("EDKB12: Start ", eintraege)
        Assert.Contains("EDKB12: Ende ", eintraege)
        Assert.DoesNotContain("Fehler", eintraege)
        ' A template without protection stays unprotected after a protected one.
        typ = Dokumenttyp(Vorlage.Substring(Vorlage.IndexOf(vbLf) + 1))
        Einreihen(Anfrage(typ))
        Verarbeiten()
        Assert.StartsWith("PROTECTION|-1|" & vbLf, Datei(Dokument(typ)("dokumentid")))
    End Sub

    <Fact>
    Public Sub Fehlende_Vorlagendatei_gibt_Status_2_und_Fehlermeldung()
        Dim typ = Dokumenttyp(Vorlage)
        ' The template file row shares its number with the type, so this makes the template lookup
        ' fail.
        Tabelle("delete from office_vorlage_datei where office_vorlage_dateinr = @p0", typ - 900000000)
        Dim stand = JournalStand()
        Dim rowid = Einreihen(Anfrage(typ))
        Verarbeiten()
        Assert.Equal(2, Status(rowid))
        Assert.Equal(0L, Wert("select count(*) from dokument where dokumenttypnr = @p0", typ - 900000000))
        ' Takes the two newest messages in order: with a highest meldungnr of 10, rows 9 and 10.
        ' The error report comes first, then the notice to the creator.
        Dim meldungen = Tabelle("select * from edk_meldung where meldungnr > (select coalesce(max(meldungnr), 0) - 2 from edk_meldung) order by meldungnr")
        Dim fehler = meldungen.Rows(0), nok = meldungen.Rows(1)
        ' The error goes to staff member 1, inserted by Dokumenttyp, not to the creator.
        Assert.Equal(1, fehler("mitarbeiter"))
        Assert.Equal("EDKB12: Fehler", fehler("betreff"))
        Assert.StartsWith("EDKB12 meldet: EDKB12::Fehler:: Office_Vorlage_Get_From_DB::", fehler("meldung"))
        Assert.Equal(2, nok("status"))
        Assert.Equal("Dokument für Partner 4711 nicht erstellt", nok("betreff"))
        Assert.Contains("EDKB12::Fehler:: Office_Vorlage_Get_From_DB::", Journal(stand))
    End Sub

    <Fact>
    Public Sub Zu_retournierendes_Dokument_bekommt_Barcode_je_Seite()
        ' With zuRetournieren set, each PAGE gets a barcode TEXTBOX. The template has two pages,
        ' so there are two boxes.
        Dim typ = Dokumenttyp(Vorlage, zuRetournieren:=True)
        Einreihen(Anfrage(typ))
        Verarbeiten()
        Dim id As String = Dokument(typ)("dokumentid")
        Dim boxen = Datei(id).Split(vbLf).Where(Function(z) z.StartsWith("TEXTBOX|")).ToArray()
        Assert.Equal(2, boxen.Length)
        For Each box In boxen
            ' Each box ends with the font name and size from the applikation row, followed by the
            ' Bar25I encoding of the document id.
            Assert.EndsWith("|Barcode 25i|24|" & EDKB12WS.ModMain.Bar25I(id), box)
        Next
    End Sub

    <Fact>
    Public Sub Dateiendung_aus_Vorlage_oder_Office2010_Tabelle()
        ' Without the Office 2010 check, application 4 gives .docx.
        Dim typ = Dokumenttyp(Vorlage, anwendungnr:=4)
        Einreihen(Anfrage(typ))
        Verarbeiten()
        Assert.EndsWith(".docx", Dokument(typ)("dokumentname"))
        ' With the check on, the same application yields .docm, taken from the
        ' office2010_vorlage_datei row.
        Globals.Param.CheckOffice2010_Vorlage = True
        Dim cs = Globals.Param.connectionstring
        Try
            typ = Dokumenttyp(Vorlage, anwendungnr:=4)
            Dim rowid = Einreihen(Anfrage(typ))
            ' With one connection in the pool, each step must close its own before the next opens.
            Globals.Param.connectionstring = cs & ";Max Pool Size=1"
            Verarbeiten()
            ' The helpers share Globals.Param, so the pool limit is lifted before the test's own
            ' queries run.
            Globals.Param.connectionstring = cs
            Assert.Equal(3, Status(rowid))
            Assert.EndsWith(".docm", Dokument(typ)("dokumentname"))
        Finally
            ' Globals.Param is shared by all tests, so both settings are restored even when an
            ' assertion fails.
            Globals.Param.CheckOffice2010_Vorlage = False
            Globals.Param.connectionstring = cs
        End Try
    End Sub
End Class
