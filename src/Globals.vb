' Holds process-wide shared state that any module can reach: two connection providers, the
' application data table, current employee data, the shared parameter and helper objects, and an
' event log writer used through PrintLog.
Option Strict Off
Option Explicit On
Imports EDKB12WS.edokaDB
Imports word = Microsoft.Office.Interop.Word
Imports office = Microsoft.Office.Core

Module Globals
	Private EVLog As New System.Diagnostics.EventLog("Log_EDKB07")
	Public DivFnkt As New clsDivFnkt
	Public Param As Parameters

	Public conn As New edokadb.clsConnectionProvider
	Public connJournale As New edokadb.clsConnectionProvider
	'Die Applikationsdaten
	Public Applikationsdaten As DataTable
    Public AppldataRow As Integer
    Public sConnectionString As String

	Public Mitarbeiter As New clsMyMitarbeiter
	Public CurrentMitarbeiterdata As New DataTable

	Public profilnr As Integer

    Public TGNummer As String

    Public objAvaloqDokumentWerte As New AvaloqDokumentWerte
    Public PrintLogType As EventLogEntryType


    ''' <summary>
    ''' Assigns the event source on every call before writing. Callers that omit the second argument
    ''' log at Information severity.
    ''' </summary>
    Public Sub PrintLog(ByVal message As String, Optional ByVal eventmessage As EventLogEntryType = EventLogEntryType.Information)
        EVLog.Source = "EDKB12WS"
        EVLog.WriteEntry(message, eventmessage)
    End Sub

End Module
