Namespace edokadb
    ''' <summary>
    ''' Template file. ModMain reads the file bytes with its own select, so this class loads nothing.
    ''' </summary>
    Public Class clsOffice_Vorlage_Datei
        Inherits clsDBInteractionBase
    End Class
End Namespace
