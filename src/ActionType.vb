' Numbers six kinds of action with explicit values from 1 to 6, so reordering members keeps each
' integer, and no member has value 0.
Imports System.Data.SqlClient
Imports Word = Microsoft.Office.Interop.Word
Imports office = Microsoft.Office.Interop.Word
Imports Microsoft.Office.Core
Imports EDKB12WS.edokadb
Imports System.ServiceProcess
Imports Microsoft.Office.Interop

Public Enum ActionType
    AnzeigePartnerdossier = 1
    DokumentAnzeige = 2
    DokumentErstellung = 3
    DokumentBearbeitung = 4
    Statusmutation = 5
    HostDokumentAnzeige = 6

End Enum
