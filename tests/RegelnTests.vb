''' <summary>
''' The rules the jobs rest on: check digit, barcodes, line ends, request files and settings.
''' </summary>
Public Class RegelnTests

    <Fact>
    Public Sub Pruefziffer_folgt_der_Tabelle()
        Dim f As New EDKB12WS.clsDivFnkt
        ' The result is two characters with a leading space. An empty string gives " 0", a
        ' non-digit counts like 0, and swapping 12 to 21 changes the result, so digit positions
        ' matter.
        Assert.Equal(" 1", f.Pruefziffer("12"))
        Assert.Equal(" 0", f.Pruefziffer(""))
        Assert.Equal(f.Pruefziffer("0"), f.Pruefziffer("x"))
        Assert.NotEqual(f.Pruefziffer("12"), f.Pruefziffer("21"))
    End Sub

    <Fact>
    Public Sub Bar25I_und_Bar25Ics_kodieren_Ziffernpaare()
        ' Non-digits are dropped (" 12-34 " becomes 1234), and each digit pair nn becomes Chr(nn +
        ' 33) between "{" and "} ": 12 gives 45, 34 gives 67.
        Assert.Equal("{" & Chr(45) & Chr(67) & "} ", EDKB12WS.ModMain.Bar25I(" 12-34 "))
        ' An odd count gets a leading zero: 12345 is read as 01 23 45, giving 34, 56, 78.
        Assert.Equal("{" & Chr(34) & Chr(56) & Chr(78) & "} ", EDKB12WS.ModMain.Bar25I("12345"))
        ' 89 gives 122, but 90 gives 161 rather than 123.
        Assert.Equal("{" & Chr(122) & Chr(161) & "} ", EDKB12WS.ModMain.Bar25I("8990"))
        ' Bar25Ics appends a check digit before pairing. 1234 becomes 12348, padded to 01 23 48
        ' (34, 56, 81), and 55 becomes 550, padded to 05 50.
        Assert.Equal("{" & Chr(34) & Chr(56) & Chr(81) & "} ", EDKB12WS.ModMain.Bar25Ics("1234"))
        Assert.Equal("{" & Chr(38) & Chr(83) & "} ", EDKB12WS.ModMain.Bar25Ics("55"))
    End Sub

    <Fact>
    Public Sub Zeilenenden_werden_vereinheitlicht()
        Dim x = "a" & vbCr & "b" & vbCrLf & "c#d"
        ' Bare CR, CRLF and # all become CRLF, while convert_wordfelder turns each into a vertical
        ' tab instead.
        Assert.Equal("a" & vbCrLf & "b" & vbCrLf & "c" & vbCrLf & "d", EDKB12WS.ModMain.convert(x))
        Assert.Equal("a" & vbVerticalTab & "b" & vbVerticalTab & "c" & vbVerticalTab & "d", EDKB12WS.ModMain.convert_wordfelder(x))
    End Sub

    ''' <summary>
    ''' Writes the content to a new temp file, since the parsers read files, not strings.
    ''' </summary>
    Private Shared Function Datei(ByVal inhalt As String) As FileInfo
        Dim pfad = Path.GetTempFileName()
        File.WriteAllText(pfad, inhalt)
        Return New FileInfo(pfad)
    End Function

    <Fact>
    Public Sub Dokumentwerte_letzter_gewinnt_unvollstaendige_fehlen()
        Dim werte As New EDKB12WS.AvaloqDokumentWerte
        ' When a name repeats, the last value wins, and a parameter without a value is left out.
        werte.init(Datei("<action><dokwerte><parameter><name>A</name><value>1</value></parameter>" &
            "<parameter><name>A</name><value>2</value></parameter><parameter><name>B</name></parameter>" &
            "</dokwerte></action>"))
        Assert.Equal("2", werte.getAvaloqDokumentWertByName("A").value)
        Assert.Null(werte.getAvaloqDokumentWertByName("B"))
        werte.clearAvaloqDokumentWerte()
        ' Values are read only under an action root, so the same dokwerte under another root yield
        ' nothing.
        werte.init(Datei("<anderes><dokwerte><parameter><name>A</name><value>1</value></parameter></dokwerte></anderes>"))
        Assert.Null(werte.getAvaloqDokumentWertByName("A"))
    End Sub

    <Fact>
    Public Sub Action_Load_liest_Anfrage_und_lehnt_ungueltige_ab()
        Dim a As New EDKB12WS.Action
        Assert.True(a.Load(Datei(Anfrage(900000042))))
        Assert.Equal(EDKB12WS.ActionType.DokumentErstellung, a.ActionType)
        Assert.Equal("TG7", a.CreatorTgNr)
        Assert.Equal("Test", a.SourceApplication)
        Assert.Equal("900000042", a.GetParameterByName("DokumentTypNr").Value)
        Assert.Equal("4242", a.GetParameterByName("fanummer3").Value)
        ' A missing parameter gives an object whose Name is Nothing, not Nothing itself.
        Assert.Null(a.GetParameterByName("fehlt").Name)
        ' Malformed XML makes Load return False instead of throwing.
        Assert.False(New EDKB12WS.Action().Load(Datei("<action><parameters>")))
    End Sub

    <Fact>
    Public Sub Parameters_DebugMode_und_fehlendes_Element()
        ' Parameters.xml is the shipped file the service reads, so it is restored in Finally.
        Dim pfad = Settings().ApplicationPath() & "Parameters.xml"
        Dim original = File.ReadAllText(pfad)
        Try
            File.WriteAllText(pfad, original.Replace("<DebugMode>false<", "<DebugMode>tRuE<"))
            Assert.True(New EDKB12WS.Parameters().DebugMode)
            File.WriteAllText(pfad, original.Replace("<DebugMode>false<", "<DebugMode>ja<"))
            Assert.False(New EDKB12WS.Parameters().DebugMode)
            File.WriteAllText(pfad, original.Replace("<WorkDir>/tmp/edkb12ws</WorkDir>", ""))
            ' A missing WorkDir element makes the constructor throw NullReferenceException.
            Assert.Throws(Of NullReferenceException)(Function() New EDKB12WS.Parameters())
        Finally
            File.WriteAllText(pfad, original)
        End Try
    End Sub
End Class
