Imports System.Data.SqlClient

Namespace edokadb
    ''' <summary>
    ''' The document type's macros, in their order.
    ''' </summary>
    Public Class clsMyDokumentDaten
        Inherits clsDBInteractionBase

        Public Function Select_IDVMakros(ByVal dokumenttypnr As Integer) As DataTable
            Return Prozedur("pr_idv_makro_Select", New SqlParameter("@dokumenttypnr", dokumenttypnr))
        End Function
    End Class
End Namespace
