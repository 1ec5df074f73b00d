' Collects the name/value pairs under action/dokwerte/parameter in an XML file into an in-memory
' list and looks them up by name. init appends without clearing, so clearAvaloqDokumentWerte is
' needed between files or earlier entries stay in the list.
Imports System.IO
Imports System.Xml


Public Class AvaloqDokumentWerte
    Sub New()
    End Sub
    Private arrDokumentWerte As New ArrayList
    Private objDokumentWert As AvaloqDokumentWert

    Public Function init(ByVal xmlImportFile As FileInfo)
        Dim xmlDokument As XmlDocument
        Dim xmlParameterNode As XmlNodeList
        Dim xmlDokumentWerteNode As XmlNode

        Try
            xmlDokument = New XmlDocument
            xmlDokument.XmlResolver = Nothing
            xmlDokument.Load(xmlImportFile.FullName)
            xmlParameterNode = xmlDokument.SelectNodes("action/dokwerte/parameter")
            If xmlParameterNode.Count > 0 Then

                For Each xmlDokumentWerteNode In xmlParameterNode
                    Try
                        Dim sName As String
                        Dim sValue As String

                        ' An entry lacking a name or value child throws here, and the empty Catch
                        ' drops just that entry while the remaining entries are still read.
                        sName = xmlDokumentWerteNode.SelectSingleNode("name").InnerText
                        sValue = xmlDokumentWerteNode.SelectSingleNode("value").InnerText
                        objDokumentWert = New AvaloqDokumentWert(sName, sValue)
                        arrDokumentWerte.Add(objDokumentWert)
                    Catch ex As Exception

                    End Try
                Next

            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Public Function getAvaloqDokumentWertByName(ByVal name As String) As AvaloqDokumentWert
        Dim aDokwert As AvaloqDokumentWert
        aDokwert = Nothing
        ' The loop does not stop at a match, so with duplicate names the last one wins; with no
        ' match the result is Nothing.
        For i As Integer = 0 To arrDokumentWerte.Count - 1
            If arrDokumentWerte(i).name = name Then
                aDokwert = arrDokumentWerte(i)
            End If
        Next
        Return aDokwert
    End Function

    Public Sub clearAvaloqDokumentWerte()
        arrDokumentWerte.Clear()
    End Sub

End Class
