' Helpers for document keys and journaling. Generate_Key combines a database counter, the current
' year and a check digit from Pruefziffer. InsertJournale writes a message to the console and a
' journal table, and it passes errors on to a stored procedure through Send_Message. Generate_Key
' and InsertJournale open their connection just before the database call and close it in Finally.
' The journal entry object is one field reused by every InsertJournale call.
Imports System.Data
Imports System.Data.SqlClient
Imports EDKB12WS.EDOKADB

Public Class clsDivFnkt

    Dim clsjournaleintrag As EDOKADB.clsJournaleintrag = New EDOKADB.clsJournaleintrag

    ''' <summary>
    ''' The key is the prefix OFFEDK000, the year, the counter zero-padded to eight digits, then the
    ''' check digit of the last 15 characters. For counter 42 and a four-digit year YYYY it is
    ''' OFFEDK000YYYY00000042 plus one digit, 22 characters, and the check digit covers
    ''' 000YYYY00000042. A counter of more than eight digits is not cut, so the key grows.
    ''' </summary>
    Public Function Generate_Key() As String
        Dim auftragKey As String
        Dim ourKey As String
        Dim clsKeyTabelle As EDOKADB.clsMyKey_Tabelle = New EDOKADB.clsMyKey_Tabelle
        clsKeyTabelle.cpMainConnectionProvider = conn

        conn.OpenConnection()
        Dim MyNumber As Long
        Try
            MyNumber = clsKeyTabelle.get_dbkey("dokument")
        Finally
            conn.CloseConnection(True)
        End Try
        Generate_Key = "OFFEDK000"
        auftragKey = Str(Microsoft.VisualBasic.Year(Now()))
        ' Str puts a leading space before non-negative numbers; this loop and the two like it
        ' remove that space.
        Do While Left(auftragKey, 1) = " "
            auftragKey = Microsoft.VisualBasic.Right(auftragKey, Microsoft.VisualBasic.Len(auftragKey) - 1)
        Loop
        Generate_Key = Generate_Key & auftragKey
        auftragKey = Str(MyNumber)
        Do While Left(auftragKey, 1) = " "
            auftragKey = Microsoft.VisualBasic.Right(auftragKey, Microsoft.VisualBasic.Len(auftragKey) - 1)
        Loop
        Do While Len(auftragKey) < 8
            auftragKey = "0" & auftragKey
        Loop
        Generate_Key = Generate_Key & auftragKey
        ourKey = Pruefziffer(Microsoft.VisualBasic.Right(Generate_Key, 15))
        Do While Left(ourKey, 1) = " "
            ourKey = Microsoft.VisualBasic.Right(ourKey, Microsoft.VisualBasic.Len(ourKey) - 1)
        Loop
        Generate_Key = Generate_Key & ourKey
    End Function

    ''' <summary>
    ''' Builds a 10x10 table whose first row is the digits listed below, and each further row is the
    ''' previous row rotated left by one place. Starting from carry 0, each character of zahl picks
    ''' the row and the carry picks the column, and that cell becomes the new carry. A final carry c
    ''' maps to 0 when c is 0 and otherwise to 10 - c, so carry 3 gives 7. Non-digits count as 0
    ''' through Val.
    ''' </summary>
    Public Function Pruefziffer(ByVal zahl As String) As String
        Dim Key_faktor(0 To 9, 0 To 9) As Integer
        Dim pruefregister(0 To 9) As Integer
        Dim strVerschlüsselung As String, dummy As String
        Dim x As Long, y As Long
        Dim ziffer As Integer, pruefvar As Integer, I As Integer

        strVerschlüsselung = "0,9,4,6,8,2,7,1,3,5"

        dummy = strVerschlüsselung
        For x = 0 To 9
            For y = 0 To 9
                Key_faktor(x, y) = Mid(dummy, y * 2 + 1, 1)
            Next y
            dummy = Left(strVerschlüsselung, 1)
            strVerschlüsselung = Microsoft.VisualBasic.Right(strVerschlüsselung, Microsoft.VisualBasic.Len(strVerschlüsselung) - 2)
            strVerschlüsselung = strVerschlüsselung & "," & dummy
            dummy = strVerschlüsselung

        Next x

        pruefregister(0) = 0
        pruefregister(1) = 9
        pruefregister(2) = 8
        pruefregister(3) = 7
        pruefregister(4) = 6
        pruefregister(5) = 5
        pruefregister(6) = 4
        pruefregister(7) = 3
        pruefregister(8) = 2
        pruefregister(9) = 1
        pruefvar = 0

        For I = 1 To Len(zahl)
            ziffer = Val(Mid(zahl, I, 1))
            pruefvar = Key_faktor(ziffer, pruefvar)
        Next I


        Pruefziffer = Str(pruefregister(pruefvar))
    End Function

    Public Enum Enum_InfoTyp
        Keine = 0
        Information = 1
        Warnung = 2
        Fehler = 3
    End Enum

    ''' <summary>
    ''' Writes to the console and inserts a journal entry through connJournale; only Fehler also
    ''' calls Send_Message, so the other types differ in nothing else.
    ''' </summary>
    Public Sub InsertJournale(ByVal Message As String, ByVal sTyp As Enum_InfoTyp)
        clsjournaleintrag.iJournalnr = -2
        clsjournaleintrag.daDatumzeit = Now()
        clsjournaleintrag.sEintrag = Message
        clsjournaleintrag.cpMainConnectionProvider = connJournale
        Console.WriteLine(Message)
        connJournale.OpenConnection()
        Try
            clsjournaleintrag.Insert()
        Finally
            connJournale.CloseConnection(True)
        End Try
        If sTyp = Enum_InfoTyp.Fehler Then
            Call Send_Message(Message)
        End If
    End Sub

    ''' <summary>
    ''' Puts the message into the configured template at #Message# and runs the stored procedure
    ''' through a data adapter, whose Fill opens and closes the connection itself when it is closed.
    ''' A failure is journaled as Warnung, which never calls Send_Message, so an error here cannot
    ''' repeat endlessly.
    ''' </summary>
    Private Sub Send_Message(ByVal message As String)
        Dim strBetreff As String
        Dim strMessage As String
        Dim Cmd As SqlCommand
        Dim dTab As DataTable

        strBetreff = Param.FehlermeldungBetreff
        strMessage = Param.FehlerMeldungMeldung
        strMessage = strMessage.Replace("#Message#", message)
        Cmd = New SqlCommand
        Cmd.CommandText = "sp_edkb12_meldung"
        Cmd.CommandType = CommandType.StoredProcedure
        dTab = New DataTable
        Dim myDa As New SqlDataAdapter(Cmd)
        Try
            With Cmd
                .Connection = conn.scoDBConnection

                .Parameters.Add(New SqlParameter("@status", SqlDbType.Int, 225, ParameterDirection.Input, True, 10, 0, "", DataRowVersion.Proposed, -1))
                .Parameters.Add(New SqlParameter("@mitarbeiter", SqlDbType.Int, 4, ParameterDirection.Input, True, 10, 0, "", DataRowVersion.Proposed, Param.MaNrFehlermeldung))
                .Parameters.Add(New SqlParameter("@betreff", SqlDbType.VarChar, 255, ParameterDirection.Input, True, 10, 0, "", DataRowVersion.Proposed, strBetreff))
                .Parameters.Add(New SqlParameter("@meldung", SqlDbType.VarChar, 1024, ParameterDirection.Input, True, 10, 0, "", DataRowVersion.Proposed, strMessage))
                .Parameters.Add(New SqlParameter("@dokumentid", SqlDbType.VarChar, 22, ParameterDirection.Input, True, 10, 0, "", DataRowVersion.Proposed, ""))

                myDa.Fill(dTab)

            End With
        Catch ex As Exception
            Call DivFnkt.InsertJournale("EDKB12::Fehler:: Send_Message::" & ex.Message, clsDivFnkt.Enum_InfoTyp.Warnung)
            If Param.DebugMode Then Call DivFnkt.InsertJournale("EDKB12: Ende Send_Message (False)::" & ex.Message, clsDivFnkt.Enum_InfoTyp.Information)
        Finally
            Cmd.Dispose()
            myDa.Dispose()
        End Try

    End Sub

End Class
