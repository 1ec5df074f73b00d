Imports System.Data.SqlClient

Namespace edokadb
    ''' <summary>
    ''' Key table: get_dbkey raises the counter of the named key and returns its new value.
    ''' </summary>
    Public Class clsMyKey_Tabelle
        Inherits clsDBInteractionBase

        Public Function get_dbkey(ByVal Tablename As String) As Long
            Return Prozedur("pr_key_tabelle_get_dbkey", New SqlParameter("@beschreibung", Tablename)).Rows(0)(0)
        End Function
    End Class
End Namespace
