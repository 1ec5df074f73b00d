' Turns pending rows of the edk_data table into archived documents. Check_pendente_Dokumente finds
' the next row id, and Generate_Dokument drives that row through a fixed chain of steps in which a
' False result marks the row failed. The chain writes the row's binary payload to an .edk file and
' parses it into tmpAction and the value list. It then loads employee, document type, partner,
' template, profile and team, inserts the document record with its COLD indexes and status
' history, stores the field values, fills the template in Word and saves the result back to the
' doks table. All steps share the module-level fields (RowId, Filename, Dokumentid, tmpAction, the
' edokadb objects and the DataTables), so they must run in this order, and Generate_Dokument
' resets most of these fields before each row. Set_EDK_Status records progress through sp_edkb12
' and, for failure and success, sends a notification through sp_edkb12_meldung.
Imports System.IO
Imports System.Threading
Imports Microsoft.Office.Interop

Partial Module ModMain

    ''' <summary>
    ''' The edk_data row being processed. Generate_Dokument sets it first, and Get_EDK_Data and
    ''' every Set_EDK_Status call of that run read it.
    ''' </summary>
    Private RowId As Integer
    ''' <summary>
    ''' Path of the temporary .edk file, built from Param.WorkDir, RowId and a timestamp. The
    ''' template copy is written to this path plus FileExtension, and both files are deleted after a
    ''' successful run.
    ''' </summary>
    Private Filename As String
    ''' <summary>
    ''' Full path of the template copy that Word fills. Check_Umfeld sets it only after the template
    ''' bytes were written, and Generate_Word, Save_Doc and Save_To_DB read it.
    ''' </summary>
    Private DokumentFilename As String
    ''' <summary>
    ''' Key of the new document. It is empty until Dokument_Erstellen generates it, so a failure
    ''' message sent before that step carries an empty document id.
    ''' </summary>
    Private Dokumentid As String
    ''' <summary>
    ''' Parsed content of the .edk file, created in Check_EDK_Data. Check_Umfeld and
    ''' Dokument_Erstellen read its named parameters, so they must run after it.
    ''' </summary>
    Private tmpAction As Action
    ''' <summary>
    ''' Word instance created by StartWord and set to Nothing in Generate_Word after Quit.
    ''' </summary>
    Private WithEvents objword As Word.Application
    Private WithEvents docword As Word.Document
    Private Profilnr As Integer
    ''' <summary>
    ''' Signature values from the employee's profile row, or 0 when there is none;
    ''' Dokument_Erstellen copies them into the document record.
    ''' </summary>
    Private Unterschriftlinks As Integer
    Private Unterschriftrechts As Integer
    ''' <summary>
    ''' Team of the profile, or 0 when Get_Team returns no row; used as creator and modifier team of
    ''' the document.
    ''' </summary>
    Private Teamnr As Integer
    ''' <summary>
    ''' Page counter for the barcode loops; Insert_TextFelder and ins_Barcode both reset it to 1
    ''' before walking the pages.
    ''' </summary>
    Private Textboxesi As Integer
    ''' <summary>
    ''' Scratch fields of Bar25I and Bar25Ics. Being module-level, they are shared by both functions
    ''' and overwritten on every call.
    ''' </summary>
    Private BarTextOut As String
    Private BarTextIn As String
    Private DoCheckSum As Integer
    Private TempString As String
    Private CharValue As Long
    Private II As Integer
    Private Sum As Long
    Private barcodeout As Object
    Private CheckSum As Integer
    Private args As String() = Environment.GetCommandLineArgs()
    ''' <summary>
    ''' Holds the edk_data row read by Get_EDK_Data; replaced with a new DataSet at the start of
    ''' each Generate_Dokument run.
    ''' </summary>
    Private EDK_Data As New DataSet
    Private EDK_Daten As New DataTable
    ''' <summary>
    ''' Extension chosen in Check_Umfeld from the application number. It is not reset between rows,
    ''' so a number outside 0 to 11 keeps the previous row's extension, or "" for the first row.
    ''' </summary>
    Private FileExtension As String = ""
    ''' <summary>
    ''' Record objects filled by Check_Umfeld and read by the later steps and by Send_Message.
    ''' Generate_Dokument replaces Partner and Mitarbeiter before each row; the other objects are
    ''' reused across rows.
    ''' </summary>
    Private DokType As New edokadb.clsDokumenttyp
    Private Dok As New edokadb.clsDokument
    Private OfficeVorlage As New edokadb.clsOffice_vorlage
    Private OfficeVorlageDatei As New edokaDB.clsOffice_Vorlage_Datei
    Private Partner As New edokadb.clsPartner
    Private xMitarbeiter As New edokaDB.clsMyMitarbeiter
    Private Mitarbeiter As New edokadb.clsMitarbeiter
    Private Mitarbeiterdata As New DataTable
    ''' <summary>
    ''' Field values of the current document. Dokumentdaten_Zusammenstellen fills it, and
    ''' Generate_Word hands it to the Word steps.
    ''' </summary>
    Private xdata As New DataTable
    Private Dokumentdaten As New DataTable
    Private Profile As New DataTable
    Private Teams As New DataTable
    ''' <summary>
    ''' Set by Dokument_Vervollstaendigen when it removed the document protection, so that the same
    ''' method protects the document again afterwards.
    ''' </summary>
    Private IsProtected As Boolean = False
    ''' <summary>
    ''' VB array bound: this holds 101 entries, indexes 0 to 100.
    ''' </summary>
    Private Textboxes(100) As String

    ''' <summary>
    ''' Returns the RowId of the first pending row, 0 when the procedure returns no rows, and -99 on
    ''' any error. If the query failed, Get_Pendente_EDK_Dokumente returns Nothing, Rows then
    ''' throws, and the catch turns that into -99.
    ''' </summary>
    Function Check_pendente_Dokumente() As Integer
        Try
            EDK_Daten = Get_Pendente_EDK_Dokumente()
            If EDK_Daten.Rows.Count < 1 Then
                Return 0
            Else
                ' This Dim declares a local that shadows the module field, so polling does not
                ' change the RowId of a run in progress.
                Dim RowId As Integer = EDK_Daten.Rows(0)("RowId")
                EDK_Daten.Dispose()
                Return RowId
            End If

        Catch ex As Exception
            Return -99
        End Try


    End Function


    ''' <summary>
    ''' Processes one edk_data row end to end. It sets status 1, resets shared state, then runs
    ''' Get_EDK_Data, Check_EDK_Data, Check_Umfeld, Dokument_Erstellen,
    ''' Dokumentdaten_Zusammenstellen and Generate_Word in that order. The first step that returns
    ''' False sets status 2 and ends the run; after all steps the temporary files are removed and
    ''' status 3 is set. Status 2 and 3 also send the notification through Set_EDK_Status.
    ''' </summary>
    Sub Generate_Dokument(ByVal row As Integer)
        Dim Applikation As edokadb.clsApplikation


        Try
            RowId = row
            ' Partner, creator and document id of the previous request must not reach this
            ' request's message.
            Partner = New edokadb.clsPartner
            Mitarbeiter = New edokadb.clsMitarbeiter
            Dokumentid = ""
            'Status des EDK_Data Datensatzes auf Status 1 (In Arbeit) setzen
            Set_EDK_Status(RowId, 1)
            ' Example: with RowId 17, Str gives " 17", Trim removes the leading space, and the
            ' path becomes WorkDir\17_EDK_<dd_MM_yyyy hh_mm_ss>_.edk. The timestamp has second
            ' resolution and the hh pattern is the 12-hour clock.
            Filename = Param.WorkDir + "\" + Trim(Str(RowId)) + "_EDK_" + Format(Now(), "dd_MM_yyyy hh_mm_ss") _
                       + "_.edk"
            DivFnkt.InsertJournale("EDKB12: Start " + Filename, clsDivFnkt.Enum_InfoTyp.Information)

            'Laden der Applikationsdaten
            Applikation = New edokadb.clsApplikation()
            ' Loads application 1 into Applikationsdaten; Dokument_Vervollstaendigen later reads
            ' the Word template password from this data.
            Applikation.cpMainConnectionProvider = conn
            Applikation.iApplikationsnr = 1
            Applikationsdaten = Applikation.SelectOne

            'Initialisierung der globalen Variabeln
            EDK_Daten.Dispose()
            EDK_Daten = Nothing
            EDK_Daten = New DataTable()

            EDK_Data.Dispose()
            EDK_Data = Nothing
            EDK_Data = New DataSet()

            xdata.Dispose()
            xdata = Nothing
            xdata = New DataTable()

            Dokumentdaten.Dispose()
            Dokumentdaten = Nothing
            Dokumentdaten = New DataTable()

            Profile.Dispose()
            Profile = Nothing
            Profile = New DataTable()

            Teams.Dispose()
            Teams = Nothing
            Teams = New DataTable()

            Mitarbeiterdata.Dispose()
            Mitarbeiterdata = Nothing
            Mitarbeiterdata = New DataTable()

            ' The remaining record objects are disposed but not replaced; the same instances are
            ' filled again by Check_Umfeld and Dokument_Erstellen.
            DokType.Dispose()
            OfficeVorlage.Dispose()
            OfficeVorlageDatei.Dispose()
            Partner.Dispose()
            xMitarbeiter.Dispose()
            Mitarbeiter.Dispose()
            Mitarbeiterdata.Dispose()
            ' Clears values left from the previous row before Check_EDK_Data initialises the value
            ' list from the new .edk file.
            objAvaloqDokumentWerte.clearAvaloqDokumentWerte()


            'Die Daten aus edk_data am Filenamen schreiben
            If Not Get_EDK_Data() Then
                ' Each step logs its own error. Setting status 2 here also sends the failure
                ' message through Set_EDK_Status's Finally block.
                Set_EDK_Status(RowId, 2)
                Exit Sub
            End If

            'Die Inhalte des Edkfile laden und abgleichen
            If Not Check_EDK_Data() Then
                Set_EDK_Status(RowId, 2)
                Exit Sub
            End If

            'Referenzdaten laden und bestücken
            If Not Check_Umfeld() Then

                Set_EDK_Status(RowId, 2)
                Exit Sub

            End If


            'Dokument erstellen
            If Not Dokument_Erstellen() Then
                Set_EDK_Status(RowId, 2)
                Exit Sub
            End If


            'Werte auslesen und zusammenstellen

            If Not Dokumentdaten_Zusammenstellen() Then

                Set_EDK_Status(RowId, 2)
                Exit Sub
            End If

            'Word erstellen
            If Not Generate_Word() Then

                ' Generate_Word also returns True when Word could not be started, so that case
                ' continues to cleanup and status 3.
                Set_EDK_Status(RowId, 2)
                Exit Sub
            End If

            'DS bereinigen:
            Try
                ' Errors anywhere in this cleanup are swallowed, so a locked or missing file does
                ' not prevent status 3. The second delete removes the filled document, which
                ' Save_To_DB has already copied into doks.
                EDK_Data.Tables.Clear()
                EDK_Daten.Rows.Clear()
                xdata.Rows.Clear()
                Dokumentdaten.Rows.Clear()
                Profile.Rows.Clear()
                Teams.Rows.Clear()
                Mitarbeiterdata.Rows.Clear()

                EDK_Data.Dispose()
                EDK_Daten.Dispose()
                DokType.Dispose()
                OfficeVorlage.Dispose()
                OfficeVorlageDatei.Dispose()
                Partner.Dispose()
                xMitarbeiter.Dispose()
                Mitarbeiter.Dispose()
                Mitarbeiterdata.Dispose()

                xdata.Dispose()
                Dokumentdaten.Dispose()
                Profile.Dispose()
                Teams.Dispose()
                ' tmpAction was created in Check_EDK_Data; this cleanup is reached only when every
                ' step succeeded.
                tmpAction.Destroy()

                objAvaloqDokumentWerte.clearAvaloqDokumentWerte()

                File.Delete(Filename)
                File.Delete(Filename + FileExtension)
            Catch

            End Try


            'EDK-Status auf ok setzen
            Set_EDK_Status(RowId, 3)

            ' Logged only on the path that reached status 3; failed runs log through their step or
            ' the catch below.
            DivFnkt.InsertJournale("EDKB12: Ende " + Filename, clsDivFnkt.Enum_InfoTyp.Information)


        Catch ex As Exception
            ' Any exception not handled by a step marks the row failed. The entry is logged with
            ' the Information type, unlike the step errors.
            DivFnkt.InsertJournale("EDKB12: Fehler:: " + ex.Message, clsDivFnkt.Enum_InfoTyp.Information)
            Set_EDK_Status(RowId, 2)

        End Try

    End Sub

    ''' <summary>
    ''' Parses the .edk file written by Get_EDK_Data into a new Action and initialises the document
    ''' value list from the same file. Returns False when parsing fails or anything throws.
    ''' </summary>
    Private Function Check_EDK_Data() As Boolean
        Dim tmpFileInfo As FileInfo
        If Param.DebugMode Then
            DivFnkt.InsertJournale("EDKB12: Start Check_EDK_Data", clsDivFnkt.Enum_InfoTyp.Information)
        End If
        Try

            tmpFileInfo = New FileInfo(Filename)
            tmpAction = New Action()

            ' A False result from Load ends the method without a journal entry of its own.
            If Not tmpAction.Load(tmpFileInfo) Then
                Return False

            End If

            'Werteliste initialisieren
            objAvaloqDokumentWerte.init(tmpFileInfo)

            If Param.DebugMode Then
                DivFnkt.InsertJournale("EDKB12: Ende Check_EDK_Data (True)", clsDivFnkt.Enum_InfoTyp.Information)
            End If
            Return True

        Catch ex As Exception
            DivFnkt.InsertJournale("EDKB12::Fehler:: Check_EDK_Data::" + ex.Message, clsDivFnkt.Enum_InfoTyp.Fehler)
            If Param.DebugMode Then
                DivFnkt.InsertJournale("EDKB12: Ende Check_EDK_Data (False)::" + ex.Message, clsDivFnkt.Enum_InfoTyp.Information)
            End If
            Return False

        End Try

    End Function


    ''' <summary>
    ''' Copies the payload of the current edk_data row into the file at Filename. The function has
    ''' no declared return type, so it returns True or False as Object, which Generate_Dokument
    ''' tests with Not.
    ''' </summary>
    Private Function Get_EDK_Data()
        If Param.DebugMode Then
            DivFnkt.InsertJournale("EDKB12: Start Get_EDK_Data", clsDivFnkt.Enum_InfoTyp.Information)
        End If
        Dim cnAdo As New Data.SqlClient.SqlConnection
        Try

            Dim cmAdo As Data.SqlClient.SqlDataAdapter
            ' The query is built from RowId with Str, e.g. 17 gives "select * from edk_data where
            ' rowid =  17"; the extra space from Str does not affect the SQL.
            cmAdo = New Data.SqlClient.SqlDataAdapter("select * from edk_data where rowid = " & Str(RowId), cnAdo)

            Dim myCB As New Data.SqlClient.SqlCommandBuilder(cmAdo)

            With cnAdo
                .ConnectionString = Param.connectionstring
                .Open()

            End With
            EDK_Data.Tables.Clear()
            cmAdo.Fill(EDK_Data, "EDK_Data")

            'Den Inhalt von Binary in FAS umwandeln
            Dim adorow As DataRow
            ' Rows(0) throws when no row matches, which the catch turns into False. The payload is
            ' read by position, column index 5, so the column order of edk_data matters here.
            adorow = EDK_Data.Tables(0).Rows(0)
            Dim mydata() As Byte
            mydata = adorow(5)
            Dim l As Long
            l = mydata.Length
            ' OpenOrCreate writes from the start of the file; the timestamped name from
            ' Generate_Dokument makes the file new in the normal case.
            Dim fs As New IO.FileStream(Filename, IO.FileMode.OpenOrCreate, IO.FileAccess.Write)
            fs.Write(mydata, 0, l)
            fs.Close()

            fs = Nothing
            cmAdo = Nothing
            myCB = Nothing
            cnAdo.Close()
            cnAdo = Nothing

            If Param.DebugMode Then
                DivFnkt.InsertJournale("EDKB12: Ende Get_EDK_Data (True)", clsDivFnkt.Enum_InfoTyp.Information)
            End If

            Return True

        Catch ex As Exception
            ' Closes the connection on the error path as well, since the success path closes it
            ' only after the write.
            cnAdo.Close()
            DivFnkt.InsertJournale("EDKB12::Fehler:: Get_EDK_Data::" + ex.Message, clsDivFnkt.Enum_InfoTyp.Fehler)
            If Param.DebugMode Then
                DivFnkt.InsertJournale("EDKB12: Ende Get_EDK_Data (False)::" + ex.Message, clsDivFnkt.Enum_InfoTyp.Information)
            End If
            Return False


        End Try

    End Function

    Private Function Get_Pendente_EDK_Dokumente() As DataTable
        If Param.DebugMode Then
            DivFnkt.InsertJournale("EDKB12: Start Get_Pendente_EDK_Dokumente", clsDivFnkt.Enum_InfoTyp.Information)
        End If

        Dim myCommand As New SqlClient.SqlCommand

        myCommand.CommandText = "sp_edkb12"
        myCommand.CommandType = CommandType.StoredProcedure
        Dim tmpTable As New DataTable
        Dim tmpAdapter As New SqlClient.SqlDataAdapter(myCommand)

        Try
            With myCommand
                .Connection = conn.scoDBConnection
                ' In this SqlParameter constructor the arguments are name, type, size, direction,
                ' isNullable, precision, scale, source column, row version and finally the value,
                ' so the value sent is the last argument.
                .Parameters.Add(New SqlClient.SqlParameter("@fnkt", SqlDbType.Int, 4, ParameterDirection.Input, True, 10, 0, "", DataRowVersion.Proposed, 1))
                .Parameters.Add(New SqlClient.SqlParameter("@rowid", SqlDbType.Int, 225, ParameterDirection.Input, True, 10, 0, "", DataRowVersion.Proposed, 0))
                .Parameters.Add(New SqlClient.SqlParameter("@status", SqlDbType.Int, 225, ParameterDirection.Input, True, 10, 0, "", DataRowVersion.Proposed, 0))
                ' Fill opens the shared connection itself when it is closed and closes it again
                ' afterwards.
                tmpAdapter.Fill(tmpTable)

                Return tmpTable
            End With

        Catch ex As Exception
            Try
                DivFnkt.InsertJournale("EDKB12::Fehler:: Get_Pendente_EDK_Dokumente::" + ex.Message, clsDivFnkt.Enum_InfoTyp.Fehler)
                If Param.DebugMode Then
                    DivFnkt.InsertJournale("EDKB12: Ende Get_Pendente_EDK_Dokumente (False)::" + ex.Message, clsDivFnkt.Enum_InfoTyp.Information)
                End If
            Catch
            End Try

        Finally
            myCommand.Dispose()
            tmpAdapter.Dispose()
        End Try
    End Function

    Private Function Set_EDK_Status(ByVal edkRowid As Integer, ByVal status As Integer) As DataTable
        If Param.DebugMode Then
            DivFnkt.InsertJournale("EDKB12: Start Set_EDK_Status", clsDivFnkt.Enum_InfoTyp.Information)
        End If

        Dim myCommand As New SqlClient.SqlCommand

        myCommand.CommandText = "sp_edkb12"
        myCommand.CommandType = CommandType.StoredProcedure
        Dim tmpTable As New DataTable
        Dim tmpAdapter As New SqlClient.SqlDataAdapter(myCommand)

        Try
            With myCommand
                .Connection = conn.scoDBConnection
                .Parameters.Add(New SqlClient.SqlParameter("@fnkt", SqlDbType.Int, 4, ParameterDirection.Input, True, 10, 0, "", DataRowVersion.Proposed, 2))
                .Parameters.Add(New SqlClient.SqlParameter("@rowid", SqlDbType.Int, 225, ParameterDirection.Input, True, 10, 0, "", DataRowVersion.Proposed, edkRowid))
                .Parameters.Add(New SqlClient.SqlParameter("@status", SqlDbType.Int, 225, ParameterDirection.Input, True, 10, 0, "", DataRowVersion.Proposed, status))
                tmpAdapter.Fill(tmpTable)
                Return tmpTable
            End With

        Catch ex As Exception
            DivFnkt.InsertJournale("EDKB12::Fehler:: Set_EDK_Status::" + ex.Message, clsDivFnkt.Enum_InfoTyp.Fehler)
            If Param.DebugMode Then
                DivFnkt.InsertJournale("EDKB12: Ende Set_EDK_Status (False)::" + ex.Message, clsDivFnkt.Enum_InfoTyp.Information)
            End If
        Finally
            myCommand.Dispose()
            tmpAdapter.Dispose()
            ' The message is sent in Finally, so it goes out even when the status update itself
            ' failed. Status 1 sends none.
            If status = 2 Then
                Send_Message(False, 2)
            End If
            If status = 3 Then
                Send_Message(True, 3)
            End If
        End Try

    End Function


    ''' <summary>
    ''' Builds the notification from the OK or NOK templates in Param and passes it to
    ''' sp_edkb12_meldung together with the status, the creator's employee number and Dokumentid.
    ''' Errors are only logged.
    ''' </summary>
    Private Sub Send_Message(ByVal ok As Boolean, ByVal status As Integer)
        Dim Betreff As String
        Dim Meldung As String
        If ok Then
            Betreff = Param.OKMeldungBetreff
            Meldung = Param.OKMeldung
        Else
            Betreff = Param.NOKMeldungBetreff
            Meldung = Param.NOKMeldung
        End If

        ' Placeholders are replaced by plain text: a subject "Partner #Partnernr#" with partner
        ' number 4711 becomes "Partner 4711". Str adds a leading space, which Trim removes. Only
        ' the message text replaces #Dokumenttyp#.
        Betreff = Betreff.Replace("#Partnernr#", Trim(Str(Partner.iNRPAR00.Value)))
        Meldung = Meldung.Replace("#Dokumenttyp#", Trim(DokType.sBezeichnung.Value))
        Meldung = Meldung.Replace("#Partnernr#", Trim(Str(Partner.iNRPAR00.Value)))

        Dim myCommand As New SqlClient.SqlCommand

        myCommand.CommandText = "sp_edkb12_meldung"
        myCommand.CommandType = CommandType.StoredProcedure
        Dim tmpTable As New DataTable
        Dim tmpAdapter As New SqlClient.SqlDataAdapter(myCommand)

        Try
            With myCommand
                .Connection = conn.scoDBConnection
                .Parameters.Add(New SqlClient.SqlParameter("@status", SqlDbType.Int, 225, ParameterDirection.Input, True, 10, 0, "", DataRowVersion.Proposed, status))
                ' Before Check_Umfeld has run, Mitarbeiter is still the fresh object created in
                ' Generate_Dokument.
                .Parameters.Add(New SqlClient.SqlParameter("@mitarbeiter", SqlDbType.Int, 4, ParameterDirection.Input, True, 10, 0, "", DataRowVersion.Proposed, Mitarbeiter.iMitarbeiternr.Value))
                .Parameters.Add(New SqlClient.SqlParameter("@betreff", SqlDbType.VarChar, 255, ParameterDirection.Input, True, 10, 0, "", DataRowVersion.Proposed, Betreff))
                .Parameters.Add(New SqlClient.SqlParameter("@meldung", SqlDbType.VarChar, 1024, ParameterDirection.Input, True, 10, 0, "", DataRowVersion.Proposed, Meldung))
                ' Dokumentid is "" when the failure happened before Dokument_Erstellen.
                .Parameters.Add(New SqlClient.SqlParameter("@dokumentid", SqlDbType.VarChar, 22, ParameterDirection.Input, True, 10, 0, "", DataRowVersion.Proposed, Dokumentid))
                tmpAdapter.Fill(tmpTable)
            End With

        Catch ex As Exception
            DivFnkt.InsertJournale("EDKB12::Fehler:: Send_Message::" + ex.Message, clsDivFnkt.Enum_InfoTyp.Fehler)
            If Param.DebugMode Then
                DivFnkt.InsertJournale("EDKB12: Ende Send_Message (False)::" + ex.Message, clsDivFnkt.Enum_InfoTyp.Information)
            End If
        Finally
            myCommand.Dispose()
            tmpAdapter.Dispose()
        End Try

    End Sub

    ''' <summary>
    ''' Loads the reference data the later steps depend on, in a fixed order. The employee comes
    ''' from the creatorTg parameter, then the document type, then the partner, then the template of
    ''' that document type. It then chooses the file extension and writes the template file, then
    ''' reads the employee's profile and the profile's team. Any exception, including a missing
    ''' employee row, returns False.
    ''' </summary>
    Private Function Check_Umfeld() As Boolean
        If Param.DebugMode Then
            DivFnkt.InsertJournale("EDKB12: Start Check_Umfeld", clsDivFnkt.Enum_InfoTyp.Information)
        End If
        Try
            If Param.DebugMode Then
                DivFnkt.InsertJournale("EDKB12: Start Check_Umfeld::Mitarbeiter", clsDivFnkt.Enum_InfoTyp.Information)
            End If

            ' The TG number comes from the .edk parameters, so Check_EDK_Data must have run before
            ' this step.
            xMitarbeiter.xtgnummer = tmpAction.GetParameterByName("creatorTg").Value


            Mitarbeiter.cpMainConnectionProvider = conn
            conn.OpenConnection()

            xMitarbeiter.cpMainConnectionProvider = conn
            ' SelectWithTGNummer returns a table; Rows(0) below throws when no employee matches,
            ' and the catch returns False.
            Mitarbeiterdata = xMitarbeiter.SelectWithTGNummer

            conn.CloseConnection(True)

            Mitarbeiter.cpMainConnectionProvider = conn
            conn.OpenConnection()
            Mitarbeiter.iMitarbeiternr = CInt(Mitarbeiterdata.Rows(0)("Mitarbeiternr"))
            Mitarbeiter.SelectOne()
            conn.CloseConnection(True)

            If Param.DebugMode Then
                DivFnkt.InsertJournale("EDKB12: Start Check_Umfeld::Dokumenttyp", clsDivFnkt.Enum_InfoTyp.Information)
            End If

            DokType.cpMainConnectionProvider = conn
            conn.OpenConnection()
            ' The .edk carries the type number with an offset that is subtracted here, e.g.
            ' 900000042 becomes type 42.
            DokType.iDokumenttypnr = tmpAction.GetParameterByName("DokumentTypNr").Value - 900000000

            DokType.SelectOne()
            conn.CloseConnection(True)

            'Partner
            If Param.DebugMode Then
                DivFnkt.InsertJournale("EDKB12: Start Check_Umfeld::Partner", clsDivFnkt.Enum_InfoTyp.Information)
            End If

            Partner.cpMainConnectionProvider = conn
            conn.OpenConnection()
            Partner.iNRPAR00 = CInt(tmpAction.GetParameterByName("PartnerNr").Value)
            Partner.SelectOne()
            conn.CloseConnection(True)

            ' Office-Vorlagen

            If Param.DebugMode Then
                DivFnkt.InsertJournale("EDKB12: Start Check_Umfeld::Office-Vorlage", clsDivFnkt.Enum_InfoTyp.Information)
            End If
            OfficeVorlage.cpMainConnectionProvider = conn
            conn.OpenConnection()
            ' The template number comes from the document type just loaded, so DokType.SelectOne
            ' must run before this.
            OfficeVorlage.iOffice_vorlagenr = DokType.iOffice_vorlagenr.Value
            OfficeVorlage.SelectOne()
            conn.CloseConnection(True)

            ' Feststellen des Dokumenttyps anhand der Vorlage
            If Param.DebugMode Then
                DivFnkt.InsertJournale("EDKB12: Start Check_Umfeld::Auslesen Office-Vorlage", clsDivFnkt.Enum_InfoTyp.Information)
            End If


            If Param.DebugMode Then
                DivFnkt.InsertJournale("EDKB12: Start Check_Umfeld::Param.CheckOffice2010_Vorlage:" + Param.CheckOffice2010_Vorlage.ToString(), clsDivFnkt.Enum_InfoTyp.Information)
            End If

            ' With Param.CheckOffice2010_Vorlage set, the application number comes from the
            ' Office2010 template table through Get_Applikationnr, which returns 0 when no row
            ' matches. In that case 0 maps to .doc.
            If Param.CheckOffice2010_Vorlage Then
                Dim Applikationsnr As Integer
                Applikationsnr = Get_Applikationnr(OfficeVorlage.iOffice_vorlagenr.Value)

                DivFnkt.InsertJournale("EDKB12: Start Check_Umfeld::Appl-Nr:" + Applikationsnr.ToString(), clsDivFnkt.Enum_InfoTyp.Information)

                Select Case Applikationsnr
                    Case 0
                        FileExtension = ".doc"
                    Case 1
                        FileExtension = ".doc"
                    Case 2
                        FileExtension = ".xls"
                    Case 3
                        FileExtension = ".pdf"
                    Case 4
                        FileExtension = ".docx"
                    Case 5
                        FileExtension = ".docm"
                    Case 6
                        FileExtension = ".dotx"
                    Case 7
                        FileExtension = ".dotm"
                    Case 8
                        FileExtension = ".xlsx"
                    Case 9
                        FileExtension = ".xlsm"
                    Case 10
                        FileExtension = ".xltx"
                    Case 11
                        FileExtension = ".xltm"

                End Select
            Else
                ' Without the Office2010 switch, the same number-to-extension mapping is applied
                ' to the template's own iAnwendungnr.
                Select Case OfficeVorlage.iAnwendungnr.Value
                    Case 0
                        FileExtension = ".doc"
                    Case 1
                        FileExtension = ".doc"
                    Case 2
                        FileExtension = ".xls"
                    Case 3
                        FileExtension = ".pdf"
                    Case 4
                        FileExtension = ".docx"
                    Case 5
                        FileExtension = ".docm"
                    Case 6
                        FileExtension = ".dotx"
                    Case 7
                        FileExtension = ".dotm"
                    Case 8
                        FileExtension = ".xlsx"
                    Case 9
                        FileExtension = ".xlsm"
                    Case 10
                        FileExtension = ".xltx"
                    Case 11
                        FileExtension = ".xltm"

                End Select
            End If

            If Param.DebugMode Then
                DivFnkt.InsertJournale("EDKB12: Start Check_Umfeld:: Office_Voralge: " + OfficeVorlage.iOffice_vorlagenr.Value.ToString(), clsDivFnkt.Enum_InfoTyp.Information)
                DivFnkt.InsertJournale("EDKB12: Start Check_Umfeld:: Dokumenttyp: " + FileExtension, clsDivFnkt.Enum_InfoTyp.Information)
            End If

            ' The template bytes are written next to the .edk file, e.g.
            ' ...\17_EDK_<timestamp>_.edk.docx. An empty return means the copy failed and the step
            ' fails.
            If Office_Vorlage_Get_From_DB(OfficeVorlage.iOffice_vorlagenr.Value, Filename + FileExtension) = "" Then
                Return False
            Else
                DokumentFilename = Filename + FileExtension

            End If

            If Param.DebugMode Then
                DivFnkt.InsertJournale("EDKB12: Start Check_Umfeld::Profil", clsDivFnkt.Enum_InfoTyp.Information)
            End If

            ' Profil
            Profile = Get_Profil(Mitarbeiter.iMitarbeiternr.Value)

            ' An employee without a profile row gets profile, signature and team values of 0
            ' instead of an error.
            If Profile.Rows.Count < 1 Then
                Profilnr = 0
                Unterschriftlinks = 0
                Unterschriftrechts = 0
            Else
                Profilnr = Profile.Rows(0)("Profilnr")
                Unterschriftlinks = Profile.Rows(0)("Unterschriftlinks")
                Unterschriftrechts = Profile.Rows(0)("Unterschriftrechts")
            End If

            Profile.Dispose()

            ' Team
            If Param.DebugMode Then
                DivFnkt.InsertJournale("EDKB12: Start Check_Umfeld::Teams", clsDivFnkt.Enum_InfoTyp.Information)
            End If
            ' Profilnr is 0 when no profile was found; Get_Team is still called with it.
            Teams = Get_Team(Profilnr)
            If Teams.Rows.Count = 0 Then
                Teamnr = 0
            Else
                Teamnr = Teams.Rows(0)("Teamnr")

            End If
            Teams.Dispose()

            If Param.DebugMode Then
                DivFnkt.InsertJournale("EDKB12: Ende Check_Umfeld (True)", clsDivFnkt.Enum_InfoTyp.Information)
            End If

            Return True

        Catch ex As Exception
            DivFnkt.InsertJournale("EDKB12::Fehler:: Check_Umfeld::" + ex.Message, clsDivFnkt.Enum_InfoTyp.Fehler)
            If Param.DebugMode Then
                DivFnkt.InsertJournale("EDKB12: Ende Check_Umfeld (False)::" + ex.Message, clsDivFnkt.Enum_InfoTyp.Information)
            End If
            Return False

        End Try

    End Function

    ''' <summary>
    ''' Writes the stored template file with number office_vorlagenr to the given path and returns
    ''' that path. It returns "" when the query finds no row or anything throws. The Filename
    ''' parameter shadows the module field.
    ''' </summary>
    Function Office_Vorlage_Get_From_DB(office_vorlagenr As Integer, Filename As String) As String
        'Alte Prozedur für Word-Vorlagen
        'Mit dem Parameter Param.CheckOffice2010_Vorlage
        'kann aber auf die neue Datenstruktur verzweigt werden
        'Die Steuerung erfolgt Global aus der Eigenschaft CheckOffice2010_Vorlage

        If Param.DebugMode Then
            DivFnkt.InsertJournale("EDKB12: Start Office_Vorlage_Get_From_DB", clsDivFnkt.Enum_InfoTyp.Information)
        End If

        Dim mySQL As String
        ' Str adds a leading space, which Trim removes, e.g. 12 becomes "12". The table name
        ' switches with Param.CheckOffice2010_Vorlage.
        mySQL = "Select * From office_vorlage_datei where office_vorlage_Dateinr=" & Trim(Str(office_vorlagenr))
        If Param.CheckOffice2010_Vorlage Then
            mySQL = "Select * from Office2010_Vorlage_datei where office_vorlage_dateinr=" & Trim(Str(office_vorlagenr))
        End If

        Dim cnAdo As New Data.SqlClient.SqlConnection
        Dim cmAdo As Data.SqlClient.SqlDataAdapter
        cmAdo = New Data.SqlClient.SqlDataAdapter(mySQL, cnAdo)

        Dim myCB As New Data.SqlClient.SqlCommandBuilder(cmAdo)

        Dim MyDataTable As New Data.DataSet

        Try

            With cnAdo
                .ConnectionString = Param.connectionstring
                .Open()

            End With
            cmAdo.Fill(MyDataTable, "docs")
            'Den Inhalt von Binari in FAS umwandeln
            Dim adorow As DataRow
            ' Rows(0) throws when the template number is unknown, which the catch turns into "".
            ' The file content is taken from column index 2.
            adorow = MyDataTable.Tables(0).Rows(0)
            Dim mydata() As Byte
            mydata = adorow(2)
            Dim l As Long
            l = mydata.Length
            Dim fs As New IO.FileStream(Filename, IO.FileMode.OpenOrCreate, IO.FileAccess.Write)
            fs.Write(mydata, 0, l)
            fs.Close()
            fs = Nothing


            If Param.DebugMode Then
                DivFnkt.InsertJournale("EDKB12: Ende GOffice_Vorlage_Get_From_DB (True)", clsDivFnkt.Enum_InfoTyp.Information)
            End If

            Return Filename

        Catch ex As Exception
            DivFnkt.InsertJournale("EDKB12::Fehler:: Office_Vorlage_Get_From_DB::" + ex.Message, clsDivFnkt.Enum_InfoTyp.Fehler)
            If Param.DebugMode Then
                DivFnkt.InsertJournale("EDKB12: Ende GOffice_Vorlage_Get_From_DB (False)::" + ex.Message, clsDivFnkt.Enum_InfoTyp.Information)
            End If
            Return ""

        Finally
            ' Closes the connection on both paths, after the return value has been set.
            cnAdo.Close()
        End Try
    End Function


    ''' <summary>
    ''' Returns the value of column index 3 of the Office2010 template row with number Dateinr,
    ''' converted implicitly to Integer. It returns 0 when there is no row or any error occurs.
    ''' </summary>
    Function Get_Applikationnr(Dateinr As Integer) As Integer
        Try

            Dim edokacnAdo As New Data.SqlClient.SqlConnection
            Dim edokacmAdo As Data.SqlClient.SqlDataAdapter
            edokacmAdo = New Data.SqlClient.SqlDataAdapter("Select * From Office2010_Vorlage_datei where Office_Vorlage_Dateinr=" & Dateinr.ToString(), edokacnAdo)

            Dim edokamyCB As New Data.SqlClient.SqlCommandBuilder(edokacmAdo)

            Dim myDataTable As New Data.DataSet

            Try
                With edokacnAdo
                    .ConnectionString = Param.connectionstring
                    .Open()
                End With
                edokacmAdo.Fill(myDataTable, "docs")
                If myDataTable.Tables(0).Rows.Count > 0 Then
                    ' A Return inside the inner Try still runs the Finally, so the connection is
                    ' closed before the value leaves.
                    Return myDataTable.Tables(0).Rows(0)(3)
                Else
                    Return 0
                End If
            Catch ex As Exception
                DivFnkt.InsertJournale("EDKB12::Fehler:: Get_Applikationnr::" + ex.Message, clsDivFnkt.Enum_InfoTyp.Fehler)
            Finally
                edokacnAdo.Close()
            End Try
            ' Reached only when the inner catch handled an error; the method then ends with 0.
            edokamyCB = Nothing
            myDataTable = Nothing
            edokacmAdo = Nothing
            edokacnAdo.Close()
            edokacnAdo = Nothing

        Catch ex As Exception
            Return 0
        End Try

        Return 0
    End Function


    ''' <summary>
    ''' Creates the document record for the current row. It fills all fields from constants and the
    ''' loaded reference data, inserts the record, and adds COLD folder and schema when available.
    ''' It then writes the FA numbers, the COLD index entries and the status history, and stores the
    ''' resulting status number. Returns True or False as Object; any exception returns False.
    ''' </summary>
    Private Function Dokument_Erstellen()
        If Param.DebugMode Then
            DivFnkt.InsertJournale("EDKB12: Start Dokument_Erstellen", clsDivFnkt.Enum_InfoTyp.Information)
        End If

        Try

            Dok.cpMainConnectionProvider = conn

            ' Dokumentid generieren
            Dokumentid = DivFnkt.Generate_Key()
            Dok.sDokumentid = Dokumentid

            ' Feldwerte an Dok übergeben
            Dok.bAktiv = 1
            Dok.bAmsdokument = 0
            Dok.bAuserstuebernahme = 0
            Dok.bAusgangsarchiviert = 0
            Dok.iStatus_edoka_batch_ausgang = Nothing
            ' The due date is assigned as a string and left to the record class to convert.
            Dok.daTermin = "01.01.1900"
            Dok.bBereit_zur_archivierung = 1
            Dok.bEingangsarchiviert = 0
            Dok.bGesperrt = 0
            Dok.bUnvollstaendig = 0
            Dok.iBck = 1
            Dok.iColdstatus = 0
            Dok.iUnterschriftlinks = Unterschriftlinks
            Dok.iUnterschriftrechts = Unterschriftrechts
            Dok.iVerantwortlich = Mitarbeiter.iMitarbeiternr.Value
            Dok.bVertraulich = 0
            Dok.sZustelladresse = ""
            Dok.sAnredezustelladresse = ""
            Dok.iZustaendiger = Mitarbeiter.iMitarbeiternr.Value
            Dok.iPostzustellung = 0
            Dok.bZustaendig_kube = 0
            Dok.iMa_ausgangsarchivierung = 0
            Dok.iMa_eingangsarchivierung = 0
            Dok.sBemerkung = ""
            Dok.sColddokumentid = ""
            Dok.iDokdurchkubeweitergegeben = 0
            Dok.sBedRDokumentid = ""
            Dok.bBldossier = 0
            ' Retention, processing time and reminder settings are copied from the document type
            ' loaded in Check_Umfeld.
            Dok.iDokumenttypnr = DokType.iDokumenttypnr
            Dok.bZu_retournieren = DokType.bZu_retournieren
            Dok.iAufbewahrung_elektronisch = DokType.iAufbewahrungsfrist_elektronisch
            Dok.iAufbewahrung_phaysisch = DokType.iAufbewahrungsfrist_physisch
            Dok.iBearbeitung_nach_abschluss = DokType.iTage_mutation
            Dok.iBearbeitungszeit_in_minuten = DokType.iDbearbeitungszeit
            Dok.iMonierung_in_tagen = DokType.iAnzahl_tage
            Dok.sBezeichnung = DokType.sBezeichnung
            Dok.iNrpar00 = Partner.iNRPAR00
            Dok.daArchivierungsdatum = Now
            Dok.iErsteller = Mitarbeiter.iMitarbeiternr.Value
            Dok.iMutierer = Dok.iErsteller
            Dok.iMitarbeiternr = Dok.iErsteller
            Dok.daMutiertam = Now()
            Dok.daErstelltam = Now()
            Dok.iMutierertieam = Teamnr
            Dok.iErstellerteam = Teamnr
            Dok.daErstellungsdatum = Dok.daArchivierungsdatum
            ' Example: template prefix <prefix> and extension .docx give
            ' <prefix><Dokumentid>.docx.
            Dok.sDokumentname = OfficeVorlage.sPrefix_dokumentname.Value + Dokumentid + FileExtension
            Dok.iAnzeigeStatus = 0

            'Speichern des Dokuments
            conn.OpenConnection()
            ' The record is inserted before the steps below, which refer to it by Dokumentid.
            Dok.Insert()
            conn.CloseConnection(True)

            ' Cold-Werte auslesen
            Try
                ' Folder and schema come from columns 0 and 1 of the first row. Any failure here
                ' is ignored, and the document then stays without them.
                Dim t1 As DataTable
                t1 = Cold_Werte(Dok.iDokumenttypnr.Value)
                Dok.sColdfolder = CStr(t1.Rows(0)(0))
                Dok.sColdschema = CStr(t1.Rows(0)(1))
                conn.OpenConnection()
                Dok.Update()
                conn.CloseConnection(True)
            Catch
            End Try

            'FAnummer updaten
            Update_FANummer(tmpAction.GetParameterByName("fanummer3").Value)

            ' Index type 1 is written for every document; the second entry below only when the
            ' document type requires returning.
            Dok.SelectOne()
            COLD_Index_Sichern(1, Dokumentid)
            ' Doppelablage

            If Dok.bZu_retournieren.Value Then
                COLD_Index_Sichern(2, Dokumentid)
            End If
            ' Status auf Dokument erstellt schreiben, da Dok kopiert wurde
            Dok.iStatusnr = Dokumentstatus_erstellen_und_Status_Setzen(Dokumentid, True)
            conn.OpenConnection()
            Dok.Update()
            conn.CloseConnection(True)

            If Param.DebugMode Then
                DivFnkt.InsertJournale("EDKB12: Ende Dokument_Erstellen (True)", clsDivFnkt.Enum_InfoTyp.Information)
            End If

            Return True

        Catch ex As Exception
            DivFnkt.InsertJournale("EDKB12::Fehler:: Dokument_Erstellen::" + ex.Message, clsDivFnkt.Enum_InfoTyp.Fehler)
            If Param.DebugMode Then
                DivFnkt.InsertJournale("EDKB12: Ende Dokument_Erstellen (False)::" + ex.Message, clsDivFnkt.Enum_InfoTyp.Information)
            End If

            Return False

        End Try


    End Function


    Private Function Get_Team(ByVal teamProfilnr As Integer) As DataTable
        If Param.DebugMode Then
            DivFnkt.InsertJournale("EDKB12: Start Get_Team", clsDivFnkt.Enum_InfoTyp.Information)
        End If

        Dim myCommand As New SqlClient.SqlCommand
        Dim tmpTable As New DataTable
        Dim tmpAdapter As New SqlClient.SqlDataAdapter(myCommand)

        myCommand.CommandText = "dbo.sp_dokumentbearbeitung_team"
        myCommand.CommandType = CommandType.StoredProcedure
        myCommand.Connection = conn.scoDBConnection
        Try
            With myCommand

                .Parameters.Add(New SqlClient.SqlParameter("@profilnr", SqlDbType.Int, 4, ParameterDirection.Input, True, 10, 0, "", DataRowVersion.Proposed, teamProfilnr))
                .Parameters.Add(New SqlClient.SqlParameter("@mitarbeiternr", SqlDbType.Int, 4, ParameterDirection.Input, True, 10, 0, "", DataRowVersion.Proposed, 0))
                tmpAdapter.Fill(tmpTable)
                If Param.DebugMode Then
                    DivFnkt.InsertJournale("EDKB12: Ende Get_Team (True)", clsDivFnkt.Enum_InfoTyp.Information)
                End If
                Return tmpTable
            End With

        Catch ex As Exception
            DivFnkt.InsertJournale("EDKB12::Fehler:: Get_Team::" + ex.Message, clsDivFnkt.Enum_InfoTyp.Fehler)
            If Param.DebugMode Then
                DivFnkt.InsertJournale("EDKB12: Ende Get_Team (False)::" + ex.Message, clsDivFnkt.Enum_InfoTyp.Information)
            End If

        Finally
            conn.CloseConnection(True)
            myCommand.Dispose()
            tmpAdapter.Dispose()

        End Try
    End Function


    ''' <summary>
    ''' Returns the profile rows of the employee through sp_edkb12_profil, or Nothing on error.
    ''' Check_Umfeld reads Profilnr and the two signature columns from the first row.
    ''' </summary>
    Private Function Get_Profil(ByVal Mitarbeiternr As Integer) As DataTable
        If Param.DebugMode Then
            DivFnkt.InsertJournale("EDKB12: Get_ProfilGet_Team", clsDivFnkt.Enum_InfoTyp.Information)
        End If
        Dim myCommand As New SqlClient.SqlCommand
        Dim tmpTable As New DataTable
        Dim tmpAdapter As New SqlClient.SqlDataAdapter(myCommand)
        myCommand.CommandText = "dbo.sp_edkb12_profil"
        myCommand.CommandType = CommandType.StoredProcedure
        myCommand.Connection = conn.scoDBConnection

        Try
            With myCommand
                .Parameters.Add(New SqlClient.SqlParameter("@mitarbeiternr", SqlDbType.Int, 4, ParameterDirection.Input, True, 10, 0, "", DataRowVersion.Proposed, Mitarbeiternr))
                tmpAdapter.Fill(tmpTable)
                If Param.DebugMode Then
                    DivFnkt.InsertJournale("EDKB12: Ende Get_Profil (True)", clsDivFnkt.Enum_InfoTyp.Information)
                End If
                Return tmpTable

            End With
        Catch ex As Exception
            DivFnkt.InsertJournale("EDKB12::Fehler:: Get_Profil::" + ex.Message, clsDivFnkt.Enum_InfoTyp.Fehler)
            If Param.DebugMode Then
                DivFnkt.InsertJournale("EDKB12: Ende Get_Profil (False)::" + ex.Message, clsDivFnkt.Enum_InfoTyp.Information)
            End If

        Finally
            conn.CloseConnection(True)
            myCommand.Dispose()
            tmpAdapter.Dispose()

        End Try
    End Function


    ''' <summary>
    ''' Builds the field values of the new document in three stages. First the field list is loaded
    ''' and filled from the .edk values. Then the fields that are not COLD index fields are saved.
    ''' Finally the stored values are read back into xdata and Dokumentdaten.
    ''' </summary>
    Private Function Dokumentdaten_Zusammenstellen() As Boolean
        If Param.DebugMode Then
            DivFnkt.InsertJournale("EDKB12: Start Dokumentdaten_Zusammenstellen", clsDivFnkt.Enum_InfoTyp.Information)
        End If

        Try
            ' Saving must happen before the reload, because the reload reads the values stored
            ' under Dokumentid.
            xdata = DokumentwertListe_laden(Dokumentid)
            Dokumentwerte_Sichern()
            xdata = Nothing
            xdata = Dokumentwerte(Dokumentid)
            ' Dokumentdaten gets its own table from a second call rather than sharing xdata's
            ' instance.
            Dokumentdaten = Dokumentwerte(Dokumentid)

            If Param.DebugMode Then
                DivFnkt.InsertJournale("EDKB12: Ende Dokumentdaten_Zusammenstellen (True)", clsDivFnkt.Enum_InfoTyp.Information)
            End If

            Return True

        Catch ex As Exception
            DivFnkt.InsertJournale("EDKB12::Fehler:: Dokumentdaten_Zusammenstellen::" + ex.Message, clsDivFnkt.Enum_InfoTyp.Fehler)
            If Param.DebugMode Then
                DivFnkt.InsertJournale("EDKB12: Ende Dokumentdaten_Zusammenstellen (False)::" + ex.Message, clsDivFnkt.Enum_InfoTyp.Information)
            End If
            Return False

        End Try
    End Function


    Private Function Update_FANummer(ByVal fanummer3 As String) As DataTable
        If Param.DebugMode Then
            DivFnkt.InsertJournale("EDKB12: Start Get_EDK_Data", clsDivFnkt.Enum_InfoTyp.Information)
        End If

        Dim myCommand As New SqlClient.SqlCommand

        myCommand.CommandText = "sp_edoka_import_update_fanummer"
        myCommand.CommandType = CommandType.StoredProcedure
        Dim tmpTable As New DataTable
        Dim tmpAdapter As New SqlClient.SqlDataAdapter(myCommand)

        Try
            With myCommand
                .Connection = conn.scoDBConnection
                .Parameters.Add(New SqlClient.SqlParameter("@dokumentid", SqlDbType.VarChar, 225, ParameterDirection.Input, True, 10, 0, "", DataRowVersion.Proposed, Dokumentid))
                .Parameters.Add(New SqlClient.SqlParameter("@fanummer2", SqlDbType.VarChar, 225, ParameterDirection.Input, True, 10, 0, "", DataRowVersion.Proposed, ""))
                'Ordernr:: ändern auf fanummer1
                If fanummer3 <> "" Then
                    ' Example: fanummer3 "12345" sends @fanummer1 "Ordernr: 12345" and @fanummer3
                    ' "Avalog: 12345". An empty value sends "" for both.
                    .Parameters.Add(New SqlClient.SqlParameter("@fanummer1", SqlDbType.VarChar, 225, ParameterDirection.Input, True, 10, 0, "", DataRowVersion.Proposed, "Ordernr: " & fanummer3))
                    .Parameters.Add(New SqlClient.SqlParameter("@fanummer3", SqlDbType.VarChar, 225, ParameterDirection.Input, True, 10, 0, "", DataRowVersion.Proposed, "Avalog: " & fanummer3))
                Else
                    .Parameters.Add(New SqlClient.SqlParameter("@fanummer1", SqlDbType.VarChar, 225, ParameterDirection.Input, True, 10, 0, "", DataRowVersion.Proposed, ""))
                    .Parameters.Add(New SqlClient.SqlParameter("@fanummer3", SqlDbType.VarChar, 225, ParameterDirection.Input, True, 10, 0, "", DataRowVersion.Proposed, ""))
                End If
                tmpAdapter.Fill(tmpTable)
                Return tmpTable
            End With

        Catch ex As Exception
            DivFnkt.InsertJournale("EDKB12::Fehler:: Get_EDK_Data::" + ex.Message, clsDivFnkt.Enum_InfoTyp.Fehler)
            If Param.DebugMode Then
                DivFnkt.InsertJournale("EDKB12: Ende Get_EDK_Data (False)::" + ex.Message, clsDivFnkt.Enum_InfoTyp.Information)
            End If
        Finally
            myCommand.Dispose()
            tmpAdapter.Dispose()

        End Try

    End Function

    ''' <summary>
    ''' Returns the archive schema rows of a document type through sp_archiv_getschema_doc, or
    ''' Nothing on error. The number is sent as a VarChar parameter.
    ''' </summary>
    Private Function Cold_Werte(ByVal dokumenttypnr As Integer) As DataTable
        If Param.DebugMode Then
            DivFnkt.InsertJournale("EDKB12: Start Cold_Werte", clsDivFnkt.Enum_InfoTyp.Information)
        End If

        Dim myCommand As New SqlClient.SqlCommand

        myCommand.CommandText = "sp_archiv_getschema_doc"
        myCommand.CommandType = CommandType.StoredProcedure
        Dim tmpTable As New DataTable
        Dim tmpAdapter As New SqlClient.SqlDataAdapter(myCommand)

        Try
            With myCommand
                .Connection = conn.scoDBConnection
                .Parameters.Add(New SqlClient.SqlParameter("@dokumenttypnr", SqlDbType.VarChar, 22, ParameterDirection.Input, True, 10, 0, "", DataRowVersion.Proposed, dokumenttypnr))
                tmpAdapter.Fill(tmpTable)
                If Param.DebugMode Then
                    DivFnkt.InsertJournale("EDKB12: Ende Cold_Werte(True)", clsDivFnkt.Enum_InfoTyp.Information)
                End If
                Return tmpTable
            End With

        Catch ex As Exception
            DivFnkt.InsertJournale("EDKB12::Fehler:: Cold_Werte::" + ex.Message, clsDivFnkt.Enum_InfoTyp.Fehler)
            If Param.DebugMode Then
                DivFnkt.InsertJournale("EDKB12: Ende Cold_Werte (False)::" + ex.Message, clsDivFnkt.Enum_InfoTyp.Information)
            End If

        Finally
            myCommand.Dispose()
            tmpAdapter.Dispose()

        End Try
    End Function
    ''' <summary>
    ''' Writes the COLD index entry of type indextyp for document dokid through
    ''' SP_Dokument_Cold_Index. Errors are only logged, and the result is then Nothing.
    ''' </summary>
    Function COLD_Index_Sichern(ByVal indextyp As Integer, ByVal dokid As String) As DataTable
        If Param.DebugMode Then
            DivFnkt.InsertJournale("EDKB12: Start COLD_Index_Sichern", clsDivFnkt.Enum_InfoTyp.Information)
        End If

        Dim myCommand As New SqlClient.SqlCommand

        myCommand.CommandText = "dbo.SP_Dokument_Cold_Index"
        myCommand.CommandType = CommandType.StoredProcedure
        Dim tmpTable As New DataTable
        Dim tmpAdapter As New SqlClient.SqlDataAdapter(myCommand)
        myCommand.Connection = conn.scoDBConnection
        Try
            With myCommand
                .Parameters.Add(New SqlClient.SqlParameter("@dokumentid", SqlDbType.VarChar, 22, ParameterDirection.Input, True, 10, 0, "", DataRowVersion.Proposed, dokid))
                .Parameters.Add(New SqlClient.SqlParameter("@indextyp", SqlDbType.Int, 4, ParameterDirection.Input, True, 10, 0, "", DataRowVersion.Proposed, indextyp))
                tmpAdapter.Fill(tmpTable)
            End With
            If Param.DebugMode Then
                DivFnkt.InsertJournale("EDKB12: Ende COLD_Index_Sichern (True)", clsDivFnkt.Enum_InfoTyp.Information)
            End If
            Return tmpTable
        Catch ex As Exception
            DivFnkt.InsertJournale("EDKB12::Fehler:: COLD_Index_Sichern::" + ex.Message, clsDivFnkt.Enum_InfoTyp.Fehler)
            If Param.DebugMode Then
                DivFnkt.InsertJournale("EDKB12: Ende COLD_Index_Sichern (False)::" + ex.Message, clsDivFnkt.Enum_InfoTyp.Information)
            End If
        Finally
            myCommand.Dispose()
            tmpAdapter.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Writes one COLD index value, field indexfeld of index type Indextyp, for document dokid. It
    ''' opens the shared connection before the call and closes it in Finally.
    ''' </summary>
    Public Function Update_DokumentColdIndexwert(ByVal dokid As String,
                                                 ByVal Indextyp As Integer,
                                                 ByVal indexfeld As Integer,
                                                 ByVal wert As String) As DataTable
        If Param.DebugMode Then
            DivFnkt.InsertJournale("EDKB12: Start Update_DokumentColdIndexwert", clsDivFnkt.Enum_InfoTyp.Information)
        End If

        Dim myCommand As New SqlClient.SqlCommand

        myCommand.CommandText = "dbo.SP_Archiv_Update_DokumentColdIndexwert"
        myCommand.CommandType = CommandType.StoredProcedure
        Dim tmpTable As New DataTable
        conn.OpenConnection()
        Dim tmpAdapter As New SqlClient.SqlDataAdapter(myCommand)

        myCommand.Parameters.Add(New SqlClient.SqlParameter("@dokumentid", SqlDbType.VarChar, 255, ParameterDirection.Input, True, 10, 0, "", DataRowVersion.Proposed, dokid))
        myCommand.Parameters.Add(New SqlClient.SqlParameter("@indextyp", SqlDbType.Int, 4, ParameterDirection.Input, True, 10, 0, "", DataRowVersion.Proposed, Indextyp))
        myCommand.Parameters.Add(New SqlClient.SqlParameter("@indexfeld", SqlDbType.Int, 4, ParameterDirection.Input, True, 10, 0, "", DataRowVersion.Proposed, indexfeld))
        myCommand.Parameters.Add(New SqlClient.SqlParameter("@wert", SqlDbType.VarChar, 255, ParameterDirection.Input, True, 10, 0, "", DataRowVersion.Proposed, wert))

        myCommand.Connection = conn.scoDBConnection

        Try
            tmpAdapter.Fill(tmpTable)
            If Param.DebugMode Then
                DivFnkt.InsertJournale("EDKB12: Ende Update_DokumentColdIndexwert (True)", clsDivFnkt.Enum_InfoTyp.Information)
            End If

            Return tmpTable

        Catch ex As Exception
            DivFnkt.InsertJournale("EDKB12::Fehler:: Update_DokumentColdIndexwert::" + ex.Message, clsDivFnkt.Enum_InfoTyp.Fehler)

            If Param.DebugMode Then
                DivFnkt.InsertJournale("EDKB12: Ende Update_DokumentColdIndexwert (False)::" + ex.Message, clsDivFnkt.Enum_InfoTyp.Information)
            End If

        Finally
            myCommand.Dispose()
            tmpAdapter.Dispose()
            conn.CloseConnection(True)

        End Try

    End Function

    Private Function DokumentwertListe_laden(ByVal dokid As String) As DataTable
        If Param.DebugMode Then
            DivFnkt.InsertJournale("EDKB12: Start DokumentwertListe_laden", clsDivFnkt.Enum_InfoTyp.Information)
        End If

        Dim myCommand As New SqlClient.SqlCommand

        Dim tmpTable As New DataTable
        Dim tmpAdapter As New SqlClient.SqlDataAdapter(myCommand)
        myCommand.CommandText = "dbo.SP_Dokumentbearbeitung_Dokumentwerte"
        myCommand.CommandType = CommandType.StoredProcedure
        myCommand.Connection = conn.scoDBConnection
        Dim tmpAvaloqDokumentWert As AvaloqDokumentWert
        Try
            myCommand.Parameters.Add(New SqlClient.SqlParameter("@dokumentid", SqlDbType.VarChar, 22, ParameterDirection.Input, True, 10, 0, "", DataRowVersion.Proposed, dokid))
            myCommand.Parameters.Add(New SqlClient.SqlParameter("@dokumenttypnr", SqlDbType.Int, 4, ParameterDirection.Input, True, 10, 0, "", DataRowVersion.Proposed, DokType.iDokumenttypnr.Value))
            myCommand.Parameters.Add(New SqlClient.SqlParameter("@CreateNew", SqlDbType.Int, 4, ParameterDirection.Input, True, 10, 0, "", DataRowVersion.Proposed, 1))

            tmpAdapter.Fill(tmpTable)

            For i = 0 To tmpTable.Rows.Count - 1

                ' A DBNull name skips the lookup, and the row keeps the value the procedure
                ' returned.
                If tmpTable.Rows(i)(0) IsNot DBNull.Value Then
                    tmpAvaloqDokumentWert = objAvaloqDokumentWerte.getAvaloqDokumentWertByName(CStr(tmpTable.Rows(i)(0)))
                End If

                If tmpAvaloqDokumentWert IsNot Nothing Then

                    tmpTable.Rows(i)(2) = tmpAvaloqDokumentWert.value
                End If
                ' Reset per row, so a row with a DBNull name cannot take over the value found for
                ' the previous row.
                tmpAvaloqDokumentWert = Nothing
            Next

            If Param.DebugMode Then
                DivFnkt.InsertJournale("EDKB12: Ende DokumentwertListe_laden (True)", clsDivFnkt.Enum_InfoTyp.Information)
            End If
            Return tmpTable

        Catch ex As Exception
            DivFnkt.InsertJournale("EDKB12::Fehler:: DokumentwertListe_laden::" + ex.Message, clsDivFnkt.Enum_InfoTyp.Fehler)
            If Param.DebugMode Then
                DivFnkt.InsertJournale("EDKB12: Ende DokumentwertListe_laden (False)::" + ex.Message, clsDivFnkt.Enum_InfoTyp.Information)
            End If

        Finally
            myCommand.Dispose()
            tmpAdapter.Dispose()

        End Try


    End Function

    ''' <summary>
    ''' Saves a single field value of up to 255 characters for the current Dokumentid through
    ''' SP_Dokument_Information_Wert.
    ''' </summary>
    Sub Dokumentwert_Sichern(ByVal wert As String, ByVal feldnr As Integer)
        If Param.DebugMode Then
            DivFnkt.InsertJournale("EDKB12: Start Dokumentwert_Sichern", clsDivFnkt.Enum_InfoTyp.Information)
        End If
        Dim myCommand As New SqlClient.SqlCommand
        myCommand.CommandText = "dbo.SP_Dokument_Information_Wert"
        myCommand.CommandType = CommandType.StoredProcedure
        myCommand.Connection = conn.scoDBConnection
        ' ExecuteNonQuery needs an open connection, so it is opened here and closed in Finally.
        ' Open throws outside the Try if the shared connection is already open.
        myCommand.Connection.Open()

        Try
            myCommand.Parameters.Add(New SqlClient.SqlParameter("@dokumentid", SqlDbType.VarChar, 22, ParameterDirection.Input, True, 10, 0, "", DataRowVersion.Proposed, Dokumentid))
            myCommand.Parameters.Add(New SqlClient.SqlParameter("@vorlagenfeldnr", SqlDbType.Int, 4, ParameterDirection.Input, True, 10, 0, "", DataRowVersion.Proposed, feldnr))
            myCommand.Parameters.Add(New SqlClient.SqlParameter("@value", SqlDbType.VarChar, 255, ParameterDirection.Input, True, 10, 0, "", DataRowVersion.Proposed, wert))
            myCommand.ExecuteNonQuery()

            If Param.DebugMode Then
                DivFnkt.InsertJournale("EDKB12: Ende Dokumentwert_Sichern (True)", clsDivFnkt.Enum_InfoTyp.Information)
            End If

        Catch ex As Exception
            DivFnkt.InsertJournale("EDKB12::Fehler:: Dokumentwert_Sichern::" + ex.Message, clsDivFnkt.Enum_InfoTyp.Fehler)
            If Param.DebugMode Then
                DivFnkt.InsertJournale("EDKB12: Ende Dokumentwert_Sichern (False)::" + ex.Message, clsDivFnkt.Enum_InfoTyp.Information)
            End If

        Finally
            myCommand.Connection.Close()
            myCommand.Dispose()
        End Try


    End Sub


    ''' <summary>
    ''' Saves each row of xdata whose cold_indexfeld is 0 or null as a field value of the current
    ''' document. Each row uses its own command and connection open and close, and a failing row is
    ''' logged while the loop goes on.
    ''' </summary>
    Sub Dokumentwerte_Sichern()
        If Param.DebugMode Then
            DivFnkt.InsertJournale("EDKB12: Start Dokumentwerte_Sichern", clsDivFnkt.Enum_InfoTyp.Information)
        End If

        For i = 0 To xdata.Rows.Count - 1
            ' A null cold_indexfeld is written back into the row as 0, so the comparison below
            ' sees a number and the row is saved.
            If xdata.Rows(i)("cold_indexfeld") Is DBNull.Value Then xdata.Rows(i)("cold_indexfeld") = 0
            If (xdata.Rows(i)("cold_indexfeld") = 0) Then

                Dim myCommand As New SqlClient.SqlCommand
                myCommand.CommandText = "dbo.SP_Dokument_Information_Wert"
                myCommand.CommandType = CommandType.StoredProcedure
                myCommand.Connection = conn.scoDBConnection
                myCommand.Connection.Open()

                Try
                    myCommand.Parameters.Add(New SqlClient.SqlParameter("@dokumentid", SqlDbType.VarChar, 22, ParameterDirection.Input, True, 10, 0, "", DataRowVersion.Proposed, Dokumentid))
                    myCommand.Parameters.Add(New SqlClient.SqlParameter("@vorlagenfeldnr", SqlDbType.Int, 4, ParameterDirection.Input, True, 10, 0, "", DataRowVersion.Proposed, xdata.Rows(i)("vorlagenfeldnr")))
                    ' Values here may be up to 8000 characters, unlike the 255 of
                    ' Dokumentwert_Sichern.
                    myCommand.Parameters.Add(New SqlClient.SqlParameter("@value", SqlDbType.VarChar, 8000, ParameterDirection.Input, True, 10, 0, "", DataRowVersion.Proposed, xdata.Rows(i)("feldwert")))
                    myCommand.ExecuteNonQuery()

                Catch ex As Exception
                    DivFnkt.InsertJournale("EDKB12::Fehler:: Dokumentwerte_Sichern::" + ex.Message, clsDivFnkt.Enum_InfoTyp.Fehler)
                    If Param.DebugMode Then
                        DivFnkt.InsertJournale("EDKB12: Ende Dokumentwerte_Sichern (False)::" + ex.Message, clsDivFnkt.Enum_InfoTyp.Information)
                    End If

                Finally
                    myCommand.Connection.Close()
                    myCommand.Dispose()
                End Try

            End If

        Next

        ' xdata is disposed here; Dokumentdaten_Zusammenstellen replaces it right after this call.
        xdata.Dispose()
        If Param.DebugMode Then
            DivFnkt.InsertJournale("EDKB12: Ende Dokumentwerte_Sichern (True)", clsDivFnkt.Enum_InfoTyp.Information)
        End If
    End Sub

    Private Function Dokumentwerte(ByVal dokid As String) As DataTable
        If Param.DebugMode Then
            DivFnkt.InsertJournale("EDKB12: Start Dokumentwerte", clsDivFnkt.Enum_InfoTyp.Information)
        End If

        Dim myCommand As New SqlClient.SqlCommand
        myCommand.CommandText = "dbo.SP_Dokumentwerte"
        myCommand.CommandType = CommandType.StoredProcedure
        Dim tmpTable As New DataTable
        Dim tmpAdapter As New SqlClient.SqlDataAdapter(myCommand)

        myCommand.Connection = conn.scoDBConnection
        myCommand.Parameters.Add(New SqlClient.SqlParameter("@dokumentid", SqlDbType.VarChar, 22, ParameterDirection.Input, True, 10, 0, "", DataRowVersion.Proposed, dokid))
        myCommand.Parameters.Add(New SqlClient.SqlParameter("@ierrorcode", SqlDbType.Int, 4, ParameterDirection.Input, True, 10, 0, "", DataRowVersion.Proposed, 0))
        Try
            tmpAdapter.Fill(tmpTable)
            Return tmpTable

        Catch ex As Exception
            DivFnkt.InsertJournale("EDKB12::Fehler:: Dokumentwerte::" + ex.Message, clsDivFnkt.Enum_InfoTyp.Fehler)
            If Param.DebugMode Then
                DivFnkt.InsertJournale("EDKB12: Ende Dokumentwerte (False)::" + ex.Message, clsDivFnkt.Enum_InfoTyp.Information)
            End If

        Finally
            myCommand.Dispose()
            tmpAdapter.Dispose()

        End Try
    End Function


    ''' <summary>
    ''' Creates the status rows of the new document and writes a status history entry for each row
    ''' up to the first one whose type, column 2, is 3 or 11. It returns that row's status number
    ''' from column 0. When no row has such a type, or anything throws, it logs an error and returns
    ''' 0.
    ''' </summary>
    Private Function Dokumentstatus_erstellen_und_Status_Setzen(ByVal dokid As String, ByVal erstellen As Boolean, Optional ByVal BLKunde As Integer = 0) As Integer
        If Param.DebugMode Then
            DivFnkt.InsertJournale("EDKB12: Start Dokumentstatus_erstellen_und_Status_Setzen", clsDivFnkt.Enum_InfoTyp.Information)
        End If

        Try
            Dim tmpTable As New DataTable
            Dim tmpdatetime As DateTime
            ' History timestamps start five seconds in the past and rise by one second per entry,
            ' so the entries keep their row order by time.
            tmpdatetime = DateAdd(DateInterval.Second, -5, Now())

            Dim tmpboolean As Boolean = False
            If erstellen Then
                Create_Dokumentstatus(BLKunde)
            End If

            tmpTable = Get_Dokumentstatus()


            ' First pass only checks whether any row has type 3 or 11; without one, no history is
            ' written at all.
            For i = 0 To tmpTable.Rows.Count - 1
                Dim j As Integer = Integer.Parse(tmpTable.Rows(i)(2).ToString())
                If j = 3 Then
                    tmpboolean = True
                ElseIf j = 11 Then
                    tmpboolean = True
                End If
            Next

            If tmpboolean Then

                ' Example: types 1, 2, 3 give entries at now-5s, now-4s and now-3s, and the third
                ' row's status number is returned.
                For i = 0 To tmpTable.Rows.Count - 1
                    insert_history_status(tmpTable.Rows(i)(0), dokid, Mitarbeiter.iMitarbeiternr.Value, tmpdatetime)
                    tmpdatetime = DateAdd(DateInterval.Second, 1, tmpdatetime)
                    If (tmpTable.Rows(i)(2) = 3) Or (tmpTable.Rows(i)(2) = 11) Then
                        Return tmpTable.Rows(i)(0)
                    End If


                Next

            Else

            End If

            If Param.DebugMode Then
                DivFnkt.InsertJournale("EDKB12: Ende Dokumentstatus_erstellen_und_Status_Setzen (True)", clsDivFnkt.Enum_InfoTyp.Information)
            End If

        Catch ex As Exception


        End Try

        ' Reached only when no row matched or an exception occurred; the function then returns the
        ' Integer default 0.
        DivFnkt.InsertJournale("EDKB12::Fehler:: Dokumentstatus_erstellen_und_Status_Setzen::", clsDivFnkt.Enum_InfoTyp.Fehler)

        If Param.DebugMode Then
            DivFnkt.InsertJournale("EDKB12: Ende Dokumentstatus_erstellen_und_Status_Setzen (False)", clsDivFnkt.Enum_InfoTyp.Information)
        End If
    End Function


    Private Function Create_Dokumentstatus(Optional ByVal blkunde As Integer = 0) As DataTable
        If Param.DebugMode Then
            DivFnkt.InsertJournale("EDKB12: Start Create_Dokumentstatus", clsDivFnkt.Enum_InfoTyp.Information)
        End If

        Dim myCommand As New SqlClient.SqlCommand
        Dim tmpTable As New DataTable
        Dim tmpAdapter As New SqlClient.SqlDataAdapter(myCommand)
        myCommand.CommandText = "dbo.sp_dokumentberabeigung_status_erstellen"
        myCommand.CommandType = CommandType.StoredProcedure
        myCommand.Connection = conn.scoDBConnection

        Try

            'Dokumentid uebergeben
            myCommand.Parameters.Add(New SqlClient.SqlParameter("@dokumentid", SqlDbType.VarChar, 22, ParameterDirection.Input, True, 10, 0, "", DataRowVersion.Proposed, Dokumentid))
            'BCK zuordnen, Standardwert 0
            myCommand.Parameters.Add(New SqlClient.SqlParameter("@bck", SqlDbType.Int, 4, ParameterDirection.Input, True, 10, 0, "", DataRowVersion.Proposed, 0))

            'BLsequenz uebergeben, standardwert 0
            If blkunde = 0 Then
                ' Any nonzero blkunde sends @blsequenz 1; 0 sends 0.
                myCommand.Parameters.Add(New SqlClient.SqlParameter("@blsequenz", SqlDbType.Int, 4, ParameterDirection.Input, True, 10, 0, "", DataRowVersion.Proposed, 0))
            Else
                myCommand.Parameters.Add(New SqlClient.SqlParameter("@blsequenz", SqlDbType.Int, 4, ParameterDirection.Input, True, 10, 0, "", DataRowVersion.Proposed, 1))
            End If

            tmpAdapter.Fill(tmpTable)
            If Param.DebugMode Then
                DivFnkt.InsertJournale("EDKB12: Ende Create_Dokumentstatus (True)", clsDivFnkt.Enum_InfoTyp.Information)
            End If
            Return tmpTable

        Catch ex As Exception
            DivFnkt.InsertJournale("EDKB12::Fehler:: Create_Dokumentstatus::" + ex.Message, clsDivFnkt.Enum_InfoTyp.Fehler)
            If Param.DebugMode Then
                DivFnkt.InsertJournale("EDKB12: Ende Create_Dokumentstatus (False)::" + ex.Message, clsDivFnkt.Enum_InfoTyp.Information)
            End If
        Finally
            conn.CloseConnection(True)
            myCommand.Dispose()
            tmpAdapter.Dispose()

        End Try

    End Function

    ''' <summary>
    ''' Returns the status rows of the module field Dokumentid, not of a passed id, through
    ''' sp_edoka_import_get_dokumentstatus; returns Nothing on error.
    ''' </summary>
    Private Function Get_Dokumentstatus() As DataTable
        If Param.DebugMode Then
            DivFnkt.InsertJournale("EDKB12: Start Get_Dokumentstatus", clsDivFnkt.Enum_InfoTyp.Information)
        End If

        Dim myCommand As New SqlClient.SqlCommand
        Dim tmpTable As New DataTable
        Dim tmpAdapter As New SqlClient.SqlDataAdapter(myCommand)
        myCommand.CommandText = "dbo.sp_edoka_import_get_dokumentstatus"
        myCommand.CommandType = CommandType.StoredProcedure
        myCommand.Connection = conn.scoDBConnection

        Try

            myCommand.Parameters.Add(New SqlClient.SqlParameter("@dokumentid", SqlDbType.VarChar, 22, ParameterDirection.Input, True, 10, 0, "", DataRowVersion.Proposed, Dokumentid))
            tmpAdapter.Fill(tmpTable)
            If Param.DebugMode Then
                DivFnkt.InsertJournale("EDKB12: Ende Get_Dokumentstatus (True)", clsDivFnkt.Enum_InfoTyp.Information)
            End If

            Return tmpTable

        Catch ex As Exception
            DivFnkt.InsertJournale("EDKB12::Fehler:: Get_Dokumentstatus::" + ex.Message, clsDivFnkt.Enum_InfoTyp.Fehler)
            If Param.DebugMode Then
                DivFnkt.InsertJournale("EDKB12: Ende Get_Dokumentstatus (False)::" + ex.Message, clsDivFnkt.Enum_InfoTyp.Information)
            End If

        Finally
            conn.CloseConnection(True)
            myCommand.Dispose()
            tmpAdapter.Dispose()

        End Try
    End Function

    ''' <summary>
    ''' Inserts one status history row with a new key from the key table. Mandant is 1, the modifier
    ''' is the current employee, and the responsible employee and both timestamps are taken from the
    ''' arguments. Errors are only logged.
    ''' </summary>
    Sub insert_history_status(statusnr As Integer, dokid As String, Verantwortlicher As Integer, datumzeit As DateTime)
        If Param.DebugMode Then
            DivFnkt.InsertJournale("EDKB12: Start insert_history_status", clsDivFnkt.Enum_InfoTyp.Information)
        End If
        Try
            Dim tmpStatushistory As New edokadb.clsStatushistory
            Dim myKey As New edokadb.clsMyKey_Tabelle
            myKey.cpMainConnectionProvider = conn
            Dim tmpKey As Long
            tmpKey = myKey.get_dbkey("statushistory")

            tmpStatushistory.cpMainConnectionProvider = conn
            tmpStatushistory.iStatushistorynr = tmpKey
            tmpStatushistory.iStatus = statusnr
            tmpStatushistory.iMandantnr = 1
            tmpStatushistory.iMutierer = Mitarbeiter.iMitarbeiternr.Value
            tmpStatushistory.bAktiv = True
            tmpStatushistory.daErstellt_am = datumzeit
            tmpStatushistory.daMutiert_am = datumzeit
            tmpStatushistory.sDokumentid = dokid
            tmpStatushistory.iVerantwortlich = Verantwortlicher

            ' Errors from opening and closing the connection are ignored, so the insert is
            ' attempted in either connection state.
            Try
                conn.OpenConnection()
            Catch
            End Try
            tmpStatushistory.Insert()
            Try
                conn.CloseConnection(True)
            Catch
            End Try


            myKey.Dispose()
            tmpStatushistory.Dispose()

            If Param.DebugMode Then
                DivFnkt.InsertJournale("EDKB12: Ende insert_history_status (True)", clsDivFnkt.Enum_InfoTyp.Information)
            End If

        Catch ex As Exception
            DivFnkt.InsertJournale("EDKB12::Fehler:: insert_history_status::" + ex.Message, clsDivFnkt.Enum_InfoTyp.Fehler)
            If Param.DebugMode Then
                DivFnkt.InsertJournale("EDKB12: Ende insert_history_status (False)::" + ex.Message, clsDivFnkt.Enum_InfoTyp.Information)
            End If

        End Try
    End Sub


    ''' <summary>
    ''' Opens the template copy in Word, fills and completes it, saves and closes it, quits Word and
    ''' stores the file in doks. If Word cannot be started it returns True without producing a
    ''' document. A failure in Save_Doc or any exception returns False.
    ''' </summary>
    Private Function Generate_Word() As Boolean
        If Param.DebugMode Then
            DivFnkt.InsertJournale("EDKB12: Start Generate_Word", clsDivFnkt.Enum_InfoTyp.Information)
        End If

        ' Dokumentenfelder auslesen

        Try
            If Not StartWord() Then
                Return True
            End If

            'Datei final öffnen
            objword.Documents.Open(DokumentFilename)

            'Das generierte Dokument ist das aktuelle aktive in Word
            docword = objword.ActiveDocument
            'Verhindern, dass vor dem Speichern das NormalDOT aktualisiert wird
            objword.NormalTemplate.Saved = True
            ' StartWord hid Word; it is shown here, and Dokument_Vervollstaendigen and the macros
            ' run with Word visible.
            objword.Visible = True

            'Basisinformationen füllen
            If Not Word_Werte_Auslesen(xdata) Then
                ' A failure of Word_Werte_Auslesen or of Dokument_Vervollstaendigen is logged but
                ' does not stop saving the document.
                DivFnkt.InsertJournale("EDKB12::Fehler:: Generate_Word: Word_Werte_auslesen", clsDivFnkt.Enum_InfoTyp.Fehler)
                If Param.DebugMode Then
                    DivFnkt.InsertJournale("EDKB12::Fehler:: Generate_Word: Word_Werte_auslesen", clsDivFnkt.Enum_InfoTyp.Information)
                End If
            End If

            If Not Dokument_Vervollstaendigen(xdata) Then
                DivFnkt.InsertJournale("EDKB12::Fehler:: Generate_Word: Dokument_Vervollstaendigen", clsDivFnkt.Enum_InfoTyp.Fehler)
                If Param.DebugMode Then
                    DivFnkt.InsertJournale("EDKB12::Fehler:: Generate_Word: Dokument_Vervollstaendigen", clsDivFnkt.Enum_InfoTyp.Information)
                End If
            End If


            ' The active document is taken again, since the macros run in
            ' Dokument_Vervollstaendigen act on Word's active document.
            docword = objword.ActiveDocument
            docword.Save()
            docword.Close()
            docword = Nothing
            ' The first argument of Quit is SaveChanges, so no other open document is saved; the
            ' filled document was saved just before.
            objword.Quit(False)
            objword = Nothing

            'Datei speichern in DB
            If Save_Doc() Then
                If Param.DebugMode Then
                    DivFnkt.InsertJournale("EDKB12: Ende Generate_Word (True)", clsDivFnkt.Enum_InfoTyp.Information)
                End If

                Return True
            Else
                DivFnkt.InsertJournale("EDKB12::Fehler:: Generate_Word: Save_Doc", clsDivFnkt.Enum_InfoTyp.Fehler)
                If Param.DebugMode Then
                    DivFnkt.InsertJournale("EDKB12::Fehler:: Generate_Word: Save_Doc", clsDivFnkt.Enum_InfoTyp.Information)
                End If


                Return False
            End If


        Catch ex As Exception
            DivFnkt.InsertJournale("EDKB12::Fehler:: Generate_Word::" + ex.Message, clsDivFnkt.Enum_InfoTyp.Fehler)
            If Param.DebugMode Then
                DivFnkt.InsertJournale("EDKB12: Ende Generate_Word (False)::" + ex.Message, clsDivFnkt.Enum_InfoTyp.Information)
            End If

            Return False

        End Try


    End Function

    ''' <summary>
    ''' Starts a new Word instance in objword and turns off automatic saving with SaveInterval 0.
    ''' Returns False only when creation or the option fails.
    ''' </summary>
    Private Function StartWord() As Boolean
        If Param.DebugMode Then
            DivFnkt.InsertJournale("EDKB12: Start StartWord", clsDivFnkt.Enum_InfoTyp.Information)
        End If

        Try

            objword = CType(CreateObject("Word.application", ""), Word.Application)
            objword.Application.Options.SaveInterval = 0

            If Param.DebugMode Then
                DivFnkt.InsertJournale("EDKB12: Ende StartWord (True)", clsDivFnkt.Enum_InfoTyp.Information)
            End If

        Catch ex As Exception
            DivFnkt.InsertJournale("EDKB12::Fehler:: StartWord::" + ex.Message, clsDivFnkt.Enum_InfoTyp.Fehler)
            If Param.DebugMode Then
                DivFnkt.InsertJournale("EDKB12: Ende StartWord (False)::" + ex.Message, clsDivFnkt.Enum_InfoTyp.Information)
            End If
            Return False

        Finally
            ' Runs on both paths and hides Word; Generate_Word makes it visible again after
            ' opening the document.
            objword.Visible = False
        End Try

        Return True


    End Function


    ''' <summary>
    ''' Completes the open document. It removes protection if set, fills fields and header, and adds
    ''' barcodes when the document type requires returning. It then protects again, runs the field
    ''' macros, switches to print view and runs the type's additional macros. Any exception returns
    ''' False.
    ''' </summary>
    Public Function Dokument_Vervollstaendigen(ByVal xdata As DataTable) As Boolean
        If Param.DebugMode Then
            DivFnkt.InsertJournale("EDKB12: Start Dokument_Vervollstaendigen", clsDivFnkt.Enum_InfoTyp.Information)
        End If

        Try

            'Dokument aufmachen und entschützen
            IsProtected = False
            If docword.ProtectionType <> Word.WdProtectionType.wdNoProtection Then
                With docword
                    ' The template password comes from the application data loaded at the start of
                    ' Generate_Dokument.
                    .Unprotect(Applikationsdaten.Rows(AppldataRow)("passwort_wordvorlagen"))
                    IsProtected = True
                End With
            End If

            Fill_Dokument()

            ' Barcodes are added when the document is to be returned or the type has a conditional
            ' return setting above 0.
            If DokType.bZu_retournieren.Value Or DokType.iDoktypbedingteretournierung.Value > 0 Then
                Generate_Barcodes()
            Else
                ' Header auflösen
                Try
                    objword.ActiveWindow.ActivePane.View.SeekView = Word.WdSeekView.wdSeekMainDocument
                Catch
                End Try

            End If

            ' Protection reinsetzen
            If IsProtected Then
                Try
                    ' Protection allows only form fields, and the NoReset argument True keeps the
                    ' values already entered. Failures are ignored.
                    docword.Protect(Word.WdProtectionType.wdAllowOnlyFormFields, True, Applikationsdaten.Rows(AppldataRow)("passwort_wordvorlagen"))
                Catch
                End Try
            End If

            FeldMakros()

            ' With no split pane the active pane is switched to print view; otherwise the window
            ' view is switched.
            If objword.ActiveWindow.View.SplitSpecial = Word.WdSpecialPane.wdPaneNone Then
                objword.ActiveWindow.ActivePane.View.Type = Word.WdViewType.wdPrintView
            Else
                objword.ActiveWindow.View.Type = Word.WdViewType.wdPrintView

            End If

            ' Zusätzliche Funktionen laden
            IDV_makros_bearbeiten()

            If Param.DebugMode Then
                DivFnkt.InsertJournale("EDKB12: Ende Dokument_Vervollstaendigen (True)", clsDivFnkt.Enum_InfoTyp.Information)
            End If

            Return True

        Catch ex As Exception
            DivFnkt.InsertJournale("EDKB12::Fehler:: Dokument_Vervollstaendigen::" + ex.Message, clsDivFnkt.Enum_InfoTyp.Fehler)
            If Param.DebugMode Then
                DivFnkt.InsertJournale("EDKB12: Ende Dokument_Vervollstaendigen (False)::" + ex.Message, clsDivFnkt.Enum_InfoTyp.Information)
            End If

            Return False

        End Try

    End Function


    ''' <summary>
    ''' Inserts the header when the template asks for one, then transfers the field values into the
    ''' document. Returns False if either throws.
    ''' </summary>
    Private Function Fill_Dokument() As Boolean
        If Param.DebugMode Then
            DivFnkt.InsertJournale("EDKB12: Start Fill_Dokument", clsDivFnkt.Enum_InfoTyp.Information)
        End If
        Try

            ' Kopfzeile generieren
            If OfficeVorlage.bKopfzeile_generieren.Value Then
                If Param.DebugMode Then
                    DivFnkt.InsertJournale("EDKB12: Vor Insert Kopfzeile", clsDivFnkt.Enum_InfoTyp.Information)
                End If
                Insert_Kopfzeile()
                If Param.DebugMode Then
                    DivFnkt.InsertJournale("EDKB12: Nach Insert Kopfzeile", clsDivFnkt.Enum_InfoTyp.Information)
                End If

            End If

            ' Felder mit Werten füllen usw.
            Dokumentwerte_Uebertragen()
            If Param.DebugMode Then
                DivFnkt.InsertJournale("EDKB12: Ende Fill_Dokument (True)", clsDivFnkt.Enum_InfoTyp.Information)
            End If

            Return True

        Catch ex As Exception
            DivFnkt.InsertJournale("EDKB12::Fehler:: Fill_Dokument::" + ex.Message, clsDivFnkt.Enum_InfoTyp.Fehler)
            If Param.DebugMode Then
                DivFnkt.InsertJournale("EDKB12: Ende Fill_Dokument (False)::" + ex.Message, clsDivFnkt.Enum_InfoTyp.Information)
            End If

            Return False

        End Try
    End Function


    Private Sub Insert_Kopfzeile()
        ' Every failing line below is skipped without a message, so a missing header leaves the
        ' document unchanged.
        On Error Resume Next
        objword.Selection.HomeKey(Unit:=Word.WdUnits.wdStory)
        If objword.ActiveWindow.View.SplitSpecial <> Word.WdSpecialPane.wdPaneNone Then
            objword.ActiveWindow.Panes(2).Close()
        End If
        ' Header editing through SeekView needs print layout, so normal and outline views are
        ' switched first.
        If objword.ActiveWindow.ActivePane.View.Type = Word.WdViewType.wdNormalView Or objword.ActiveWindow.ActivePane.View.Type = Word.WdViewType.wdOutlineView Then
            objword.ActiveWindow.ActivePane.View.Type = Word.WdViewType.wdPrintView
        End If
        objword.ActiveWindow.ActivePane.View.SeekView = Word.WdSeekView.wdSeekCurrentPageHeader
        set_headerbookmark()

        ' Returns to the main text so that the following filling steps work in the body.
        objword.ActiveWindow.ActivePane.View.SeekView = Word.WdSeekView.wdSeekMainDocument

    End Sub

    ''' <summary>
    ''' Normalises line breaks to CR LF. Each CR, with a following LF if present, becomes "#", then
    ''' every "#" becomes CR LF. Example: "a" CR "b" CR LF "c" gives "a" CR LF "b" CR LF "c". A "#"
    ''' already in the input also becomes a line break, and a lone LF is left as it is.
    ''' </summary>
    Function convert(ByVal x As String) As String
        Dim pos As Integer
        Dim y As String
        y = x
        pos = InStr(y, vbCr)
        Do While pos > 0
            y = Left(y, pos - 1) + "#" + Right(y, Len(y) - pos)
            ' The "#" now sits at pos, so the LF to drop is at pos+1.
            If Mid(y, pos + 1, 1) = vbLf Then y = Left(y, pos) + Right(y, Len(y) - (pos + 1))

            pos = InStr(y, vbCr)
        Loop

        pos = InStr(y, "#")
        Do While pos > 0
            y = Left(y, pos - 1) + vbCrLf + Right(y, Len(y) - pos)
            pos = InStr(y, "#")
        Loop
        convert = y
    End Function

    ''' <summary>
    ''' Same as convert, but the breaks become vertical tab characters, which Word shows as line
    ''' breaks inside one paragraph. A "#" in the input is turned into a line break as well.
    ''' </summary>
    Function convert_wordfelder(ByVal x As String) As String
        Dim pos As Integer
        Dim y As String
        y = x
        pos = InStr(y, vbCr)
        Do While pos > 0
            y = Left(y, pos - 1) + "#" + Right(y, Len(y) - pos)
            If Mid(y, pos + 1, 1) = vbLf Then y = Left(y, pos) + Right(y, Len(y) - (pos + 1))

            pos = InStr(y, vbCr)
        Loop
        pos = InStr(y, "#")
        Do While pos > 0
            y = Left(y, pos - 1) + vbVerticalTab + Right(y, Len(y) - pos)
            pos = InStr(y, "#")
        Loop
        convert_wordfelder = y
    End Function


    ''' <summary>
    ''' Stores the filled document under Dokumentid and logs the outcome.
    ''' </summary>
    Function Save_Doc() As Boolean
        If Param.DebugMode Then
            DivFnkt.InsertJournale("EDKB12: Start Save_Doc", clsDivFnkt.Enum_InfoTyp.Information)
        End If

        If Save_To_DB(Dokumentid, DokumentFilename) Then
            If Param.DebugMode Then
                DivFnkt.InsertJournale("EDKB12: Ende Save_Doc (True)", clsDivFnkt.Enum_InfoTyp.Information)
            End If
            Return True
        Else
            DivFnkt.InsertJournale("EDKB12::Fehler:: Save_Doc::", clsDivFnkt.Enum_InfoTyp.Fehler)
            If Param.DebugMode Then
                DivFnkt.InsertJournale("EDKB12: Ende Save_Doc (False)::", clsDivFnkt.Enum_InfoTyp.Information)
            End If

            Return False

        End If

    End Function

    ''' <summary>
    ''' Reads the whole file into memory and stores it in doks. It inserts a new row when none
    ''' exists for the document and otherwise replaces the file bytes of the existing row. The body
    ''' reads the module fields Dokumentid and DokumentFilename; Save_Doc passes the same values as
    ''' arguments.
    ''' </summary>
    Function Save_To_DB(ByVal sDokumentID As String, ByVal sDokumentName As String) As Boolean
        If Param.DebugMode Then
            DivFnkt.InsertJournale("EDKB12: Start Save_To_DB", clsDivFnkt.Enum_InfoTyp.Information)
        End If

        Try

            Dim doksnAdo As New Data.SqlClient.SqlConnection
            Dim doksmAdo As Data.SqlClient.SqlDataAdapter

            doksmAdo = New Data.SqlClient.SqlDataAdapter("select * from doks where dokumentid=@dokumentid", doksnAdo)
            ' A Nothing Dokumentid is sent as "" rather than as a missing value.
            doksmAdo.SelectCommand.Parameters.AddWithValue("@dokumentid", If(Dokumentid, ""))

            Dim doksmyCB As New Data.SqlClient.SqlCommandBuilder(doksmAdo)

            Dim myDataTable As New Data.DataSet

            ' FileMode.Open throws when the file does not exist, which the outer catch turns into
            ' False.
            Dim fs As New IO.FileStream(DokumentFilename, IO.FileMode.Open, IO.FileAccess.Read)

            ' The array has the file's length, e.g. a file of 2048 bytes gives indexes 0 to 2047.
            Dim myData(fs.Length - 1) As Byte
            Try
                fs.Read(myData, 0, fs.Length)
                fs.Close()

                With doksnAdo
                    .ConnectionString = Param.connectionstring
                    .Open()
                End With

                doksmAdo.Fill(myDataTable, "docs")

                Dim row As DataRow

                ' The SqlCommandBuilder derives the insert and update commands from the select.
                ' Column 0 is the document id and column 1 the file bytes.
                If myDataTable.Tables(0).Rows.Count = 0 Then
                    row = myDataTable.Tables(0).NewRow
                    row(0) = Dokumentid
                    row(1) = myData
                    myDataTable.Tables(0).Rows.Add(row)
                    doksmAdo.Update(myDataTable, "docs")
                Else
                    row = myDataTable.Tables(0).Rows(0)
                    row(1) = myData
                    doksmAdo.Update(myDataTable, "docs")

                End If
            Catch ex As Exception
                DivFnkt.InsertJournale("EDKB12::Fehler:: Save_To_DB::" + ex.Message, clsDivFnkt.Enum_InfoTyp.Fehler)
                doksnAdo.Close()
                ' On a read or database error the connection is closed and False returned; the
                ' success path below closes it too.
                Return False
            End Try

            fs = Nothing
            doksmyCB = Nothing
            myDataTable = Nothing
            doksmAdo = Nothing
            doksnAdo.Close()
            doksnAdo = Nothing

            If Param.DebugMode Then
                DivFnkt.InsertJournale("EDKB12: Ende Save_To_DB (True)", clsDivFnkt.Enum_InfoTyp.Information)
            End If

            Return True
        Catch ex As Exception
            DivFnkt.InsertJournale("EDKB12::Fehler:: Save_To_DB::" + ex.Message, clsDivFnkt.Enum_InfoTyp.Fehler)
            If Param.DebugMode Then
                DivFnkt.InsertJournale("EDKB12: Ende Save_To_DB (False)::" + ex.Message, clsDivFnkt.Enum_InfoTyp.Information)
            End If
            Return False

        End Try


    End Function


    ''' <summary>
    ''' Order matters: old text fields are removed first, new fields are placed on every page, then
    ''' the barcodes are written into them.
    ''' </summary>
    Private Sub Generate_Barcodes()
        delete_Textfelder()
        Insert_TextFelder()
        ins_Barcode()
    End Sub


    ''' <summary>
    ''' Goes to every page of the active document and calls insert_Textfield there, returning to the
    ''' main text after each page.
    ''' </summary>
    Private Sub Insert_TextFelder()
        Dim numTextboxes As Long

        ' The page count comes from the built-in property "Number of Pages"; with no such property
        ' the loop below runs zero times.
        For Each item In objword.ActiveDocument.BuiltInDocumentProperties
            Select Case UCase(item.Name)
                Case "NUMBER OF PAGES"
                    numTextboxes = item.value
            End Select
        Next
        ' Voraussetzung für Doppelablage

        Dim Seite As String
        Dim i As Integer
        Textboxesi = 1
        objword.Selection.HomeKey(Unit:=Word.WdUnits.wdStory)

        For i = 1 To numTextboxes

            ' Str puts a leading space before positive numbers, e.g. Str(3) is " 3", which is
            ' removed before GoTo.
            Seite = Str(i)
            If Left(Seite, 1) = " " Then Seite = Right(Seite, Len(Seite) - 1)
            objword.Selection.GoTo(What:=Word.WdGoToItem.wdGoToPage, Name:=Seite)


            insert_Textfield()
            objword.ActiveWindow.ActivePane.View.SeekView = Word.WdSeekView.wdSeekMainDocument

        Next
    End Sub
    ''' <summary>
    ''' Goes to every page, opens that page's header or footer and writes the barcode for the page
    ''' number. Textboxesi rises by one per page, starting from 1.
    ''' </summary>
    Private Sub ins_Barcode()
        Dim numTextboxes As Long



        For Each item In objword.ActiveDocument.BuiltInDocumentProperties
            If UCase(item.Name) = "NUMBER OF PAGES" Then
                numTextboxes = item.value
            End If
        Next
        objword.Selection.HomeKey(Unit:=Word.WdUnits.wdStory)

        Textboxesi = 1

        Dim Seite As String
        Dim i As Integer

        For i = 1 To numTextboxes
            Seite = Str(i)
            If Left(Seite, 1) = " " Then Seite = Right(Seite, Len(Seite) - 1)
            objword.Selection.GoTo(What:=Word.WdGoToItem.wdGoToPage, Name:=Seite)
            HeaderFooterAnzeigen()
            insert_Barcode(i)
            ' Voraussetzung für Doppelablage
            Textboxesi = Textboxesi + 1
            objword.ActiveWindow.ActivePane.View.SeekView = Word.WdSeekView.wdSeekMainDocument
        Next


    End Sub


    ''' <summary>
    ''' Makes sure a header or footer of the current page is open. It closes a split pane, switches
    ''' to print view, and opens the header. Then it flips to the footer when the selection is in a
    ''' header, otherwise back to the header. In the normal case the method ends in the footer.
    ''' </summary>
    Private Sub HeaderFooterAnzeigen()
        If objword.ActiveWindow.View.SplitSpecial <> Word.WdSpecialPane.wdPaneNone Then
            objword.ActiveWindow.Panes(2).Close()
        End If
        If objword.ActiveWindow.ActivePane.View.Type = Word.WdViewType.wdNormalView Or objword.ActiveWindow.ActivePane.View.Type = Word.WdViewType.wdOutlineView Then
            objword.ActiveWindow.ActivePane.View.Type = Word.WdViewType.wdPrintView
        End If


        objword.ActiveWindow.ActivePane.View.SeekView = Word.WdSeekView.wdSeekCurrentPageHeader

        If objword.Selection.HeaderFooter.IsHeader Then
            objword.ActiveWindow.ActivePane.View.SeekView = Word.WdSeekView.wdSeekCurrentPageFooter
        Else
            objword.ActiveWindow.ActivePane.View.SeekView = Word.WdSeekView.wdSeekCurrentPageHeader
        End If


    End Sub


    ''' <summary>
    ''' Turns the digits of a text into barcode font characters. Non-digits are dropped and an odd
    ''' count gets a leading 0. Each two-digit pair n becomes Chr(n + 33) below 90 and Chr(n + 71)
    ''' from 90 up. The result is wrapped as "{...} ". Example: "12-3" gives digits "0123", pairs 01
    ''' and 23, characters Chr(34) and Chr(56), so the result is "{" followed by a double quote,
    ''' "8", "}" and a space.
    ''' </summary>
    Function Bar25I(ByVal BarTextIn As String) As String


        BarTextOut = ""

        BarTextIn = RTrim(LTrim(BarTextIn))

        TempString = ""
        For II = 1 To Len(BarTextIn)
            If IsNumeric(Mid(BarTextIn, II, 1)) Then
                TempString = TempString + Mid(BarTextIn, II, 1)
            End If

        Next II


        If ((Len(TempString) Mod 2) = 1) Then
            TempString = "0" & TempString
        End If

        For II = 1 To Len(TempString) Step 2
            CharValue = Mid(TempString, II, 2)
            If CharValue < 90 Then
                BarTextOut = BarTextOut & Chr(CharValue + 33)
            Else
                BarTextOut = BarTextOut & Chr(CharValue + 71)
            End If

        Next II
        ' The opening and closing braces and the trailing space are added around the encoded pairs
        ' in every result.
        barcodeout = "{" + BarTextOut + "} "

        Return barcodeout

    End Function
    ''' <summary>
    ''' Same encoding as Bar25I, with a check digit appended before pairing. Positions 1, 3, 5 count
    ''' three times and the others once, and the check digit is 10 minus the sum modulo 10, with 10
    ''' becoming 0. Example: "123" gives 3·1 + 2 + 3·3 = 14 and check digit 6. "1236" then forms
    ''' pairs 12 and 36, which become "-" and "E", so the result is "{-E} ".
    ''' </summary>
    Function Bar25Ics(ByVal BarTextIn As String) As String


        BarTextOut = ""

        BarTextIn = RTrim(LTrim(BarTextIn))

        TempString = ""
        For II = 1 To Len(BarTextIn)
            If IsNumeric(Mid(BarTextIn, II, 1)) Then
                TempString = TempString + Mid(BarTextIn, II, 1)
            End If
        Next II


        ' Padding to an odd digit count makes the count even once the check digit is appended, so
        ' the pairs come out complete.
        If ((Len(TempString) Mod 2) = 0) Then
            TempString = "0" & TempString
        End If

        Sum = 0
        For II = 1 To Len(TempString)
            CharValue = Mid(TempString, II, 1)
            If ((II Mod 2) = 1) Then
                Sum = Sum + 3 * CharValue
            Else
                Sum = Sum + CharValue
            End If
        Next II

        CheckSum = 10 - (Sum Mod 10)
        If CheckSum = 10 Then CheckSum = 0
        TempString = TempString & Chr(48 + CheckSum)


        For II = 1 To Len(TempString) Step 2
            CharValue = Mid(TempString, II, 2)
            If CharValue < 90 Then
                BarTextOut = BarTextOut & Chr(CharValue + 33)
            Else
                BarTextOut = BarTextOut & Chr(CharValue + 71)
            End If
        Next II


        barcodeout = "{" + BarTextOut + "} "

        Return barcodeout

    End Function


    ''' <summary>
    ''' Runs the additional macros registered for the document type. Rows marked ist_in_dll only
    ''' bring Word to the front and make it visible, while the other rows run the named macro in
    ''' Word. A failing macro is logged in debug mode, and the loop goes on.
    ''' </summary>
    Function IDV_makros_bearbeiten() As Boolean
        If Param.DebugMode Then
            DivFnkt.InsertJournale("EDKB12: Start IDV_makros_bearbeiten", clsDivFnkt.Enum_InfoTyp.Information)
        End If
        Try
            Dim rowindex As Long
            Dim myDokDaten As New edokadb.clsMyDokumentDaten
            myDokDaten.cpMainConnectionProvider = conn
            Dim makros As DataTable = myDokDaten.Select_IDVMakros(DokType.iDokumenttypnr.Value)
            For rowindex = 0 To makros.Rows.Count - 1
                Try
                    If makros.Rows(rowindex)("ist_in_dll") = True Then
                        Try
                            objword.Activate()
                        Catch
                            ' If activation fails, it is retried once after 100 ms; a second
                            ' failure reaches the per-macro catch.
                            Thread.Sleep(100)
                            objword.Activate()
                        End Try
                        objword.Visible = True
                    Else
                        If Param.DebugMode Then
                            DivFnkt.InsertJournale("EDKB12: Start IDV_makros_bearbeiten:Makro: " & makros.Rows(rowindex)("makro"), clsDivFnkt.Enum_InfoTyp.Information)
                        End If
                        objword.Run(makros.Rows(rowindex)("makro"))
                    End If
                Catch ex As Exception
                    If Param.DebugMode Then
                        DivFnkt.InsertJournale("EDKB12: IDV_makros_bearbeiten:: Fehler beim Makro-Aufruf::" & makros.Rows(rowindex)("makro") & "::" & ex.Message, clsDivFnkt.Enum_InfoTyp.Information)
                    End If
                End Try

            Next

            If Param.DebugMode Then
                DivFnkt.InsertJournale("EDKB12: Ende IDV_makros_bearbeiten (True)", clsDivFnkt.Enum_InfoTyp.Information)
            End If

            Return True

        Catch ex As Exception
            DivFnkt.InsertJournale("EDKB12::Fehler:: IDV_makros_bearbeiten::" + ex.Message, clsDivFnkt.Enum_InfoTyp.Fehler)
            If Param.DebugMode Then
                DivFnkt.InsertJournale("EDKB12: Ende IDV_makros_bearbeiten (False)::" + ex.Message, clsDivFnkt.Enum_InfoTyp.Information)
            End If
            Return False

        End Try


    End Function


End Module
