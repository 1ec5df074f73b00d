Partial Module ModMain

    ''' <summary>
    ''' Sets a document variable for every field of xdata (name in column 0, value in column 2, DBNull
    ''' as ""). The template's fields and macros read the base information from these variables.
    ''' </summary>
    Function Word_Werte_Auslesen(ByVal xdata As DataTable) As Boolean
        If Param.DebugMode Then
            DivFnkt.InsertJournale("EDKB12: Start Word_Werte_Auslesen", clsDivFnkt.Enum_InfoTyp.Information)
        End If
        Try
            Dim vorhanden As Boolean
            For Each row As DataRow In xdata.Rows
                If row(0) Is DBNull.Value Then Continue For
                Dim name As String = row(0)
                Dim wert As String = If(row(2) Is DBNull.Value, "", CStr(row(2)))
                vorhanden = False
                For Each v As Microsoft.Office.Interop.Word.Variable In docword.Variables
                    If UCase(v.Name) = UCase(name) Then
                        v.Value = wert
                        vorhanden = True
                    End If
                Next
                If Not vorhanden Then docword.Variables.Add(name, wert)
            Next
            If Param.DebugMode Then
                DivFnkt.InsertJournale("EDKB12: Ende Word_Werte_Auslesen (True)", clsDivFnkt.Enum_InfoTyp.Information)
            End If
            Return True
        Catch ex As Exception
            DivFnkt.InsertJournale("EDKB12::Fehler:: Word_Werte_Auslesen::" + ex.Message, clsDivFnkt.Enum_InfoTyp.Fehler)
            If Param.DebugMode Then
                DivFnkt.InsertJournale("EDKB12: Ende Word_Werte_Auslesen (False)::" + ex.Message, clsDivFnkt.Enum_InfoTyp.Information)
            End If
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Fills the form field named like each row of Dokumentdaten, or else the bookmark of that name.
    ''' Setting a bookmark's text removes the bookmark in Word, so it is added again on the new text.
    ''' Errors go to the caller Fill_Dokument.
    ''' </summary>
    Sub Dokumentwerte_Uebertragen()
        If Param.DebugMode Then
            DivFnkt.InsertJournale("EDKB12: Start Dokumentwerte_Uebertragen", clsDivFnkt.Enum_InfoTyp.Information)
        End If
        Dim feld As Microsoft.Office.Interop.Word.FormField
        Dim r As Microsoft.Office.Interop.Word.Range
        For Each row As DataRow In Dokumentdaten.Rows
            If row(0) Is DBNull.Value Then Continue For
            Dim name As String = row(0)
            Dim wert As String = If(row(2) Is DBNull.Value, "", CStr(row(2)))
            feld = Nothing
            For Each f As Microsoft.Office.Interop.Word.FormField In docword.FormFields
                If UCase(f.Name) = UCase(name) Then feld = f
            Next
            If feld IsNot Nothing Then
                feld.Result = convert_wordfelder(wert)
            ElseIf docword.Bookmarks.Exists(name) Then
                r = docword.Bookmarks(name).Range
                r.Text = convert(wert)
                docword.Bookmarks.Add(name, r)
            End If
        Next
        If Param.DebugMode Then
            DivFnkt.InsertJournale("EDKB12: Ende Dokumentwerte_Uebertragen (True)", clsDivFnkt.Enum_InfoTyp.Information)
        End If
    End Sub

    ''' <summary>
    ''' Runs the entry and exit macros of the form fields, entry before exit, field by field.
    ''' </summary>
    Sub FeldMakros()
        If Param.DebugMode Then
            DivFnkt.InsertJournale("EDKB12: Start FeldMakros", clsDivFnkt.Enum_InfoTyp.Information)
        End If
        Try
            For Each f As Microsoft.Office.Interop.Word.FormField In docword.FormFields
                If f.EntryMacro <> "" Then objword.Run(f.EntryMacro)
                If f.ExitMacro <> "" Then objword.Run(f.ExitMacro)
            Next
            If Param.DebugMode Then
                DivFnkt.InsertJournale("EDKB12: Ende FeldMakros (True)", clsDivFnkt.Enum_InfoTyp.Information)
            End If
        Catch ex As Exception
            DivFnkt.InsertJournale("EDKB12::Fehler:: FeldMakros::" + ex.Message, clsDivFnkt.Enum_InfoTyp.Fehler)
            If Param.DebugMode Then
                DivFnkt.InsertJournale("EDKB12: Ende FeldMakros (False)::" + ex.Message, clsDivFnkt.Enum_InfoTyp.Information)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Called while the header of the current page is open. Writes Dokumentid into the bookmark
    ''' "Dokumentid", which is created at the selection if the header has none.
    ''' </summary>
    Sub set_headerbookmark()
        Dim r As Microsoft.Office.Interop.Word.Range
        If docword.Bookmarks.Exists("Dokumentid") Then
            r = docword.Bookmarks("Dokumentid").Range
        Else
            r = objword.Selection.Range
        End If
        r.Text = Dokumentid
        docword.Bookmarks.Add("Dokumentid", r)
    End Sub

    ''' <summary>
    ''' Removes all text boxes of the document, from the last to the first.
    ''' </summary>
    Sub delete_Textfelder()
        Dim i As Integer
        For i = docword.Shapes.Count To 1 Step -1
            If docword.Shapes(i).Type = Microsoft.Office.Core.MsoShapeType.msoTextBox Then docword.Shapes(i).Delete()
        Next
    End Sub

    ''' <summary>
    ''' Adds a text box for the barcode on the page of the selection and keeps its name in
    ''' Textboxes(Textboxesi).
    ''' </summary>
    Sub insert_Textfield()
        Dim tb As Microsoft.Office.Interop.Word.Shape = docword.Shapes.AddTextbox(Microsoft.Office.Core.MsoTextOrientation.msoTextOrientationHorizontal, 20, 780, 250, 40, objword.Selection.Range)
        Textboxes(Textboxesi) = tb.Name
        Textboxesi = Textboxesi + 1
    End Sub

    ''' <summary>
    ''' Writes the barcode of Dokumentid (with check digit when DoCheckSum is not 0) into the text box
    ''' Textboxes(Textboxesi), in the barcode font of the application data.
    ''' </summary>
    Sub insert_Barcode(ByVal page As Integer)
        If Param.DebugMode Then
            DivFnkt.InsertJournale("EDKB12: Start insert_Barcode Seite " + page.ToString(), clsDivFnkt.Enum_InfoTyp.Information)
        End If
        Dim code As String
        If DoCheckSum <> 0 Then
            code = Bar25Ics(Dokumentid)
        Else
            code = Bar25I(Dokumentid)
        End If
        With docword.Shapes(Textboxes(Textboxesi)).TextFrame.TextRange
            .Text = code
            .Font.Name = Applikationsdaten.Rows(AppldataRow)("barcode_font")
            .Font.Size = Applikationsdaten.Rows(AppldataRow)("bcfont_groesse")
        End With
    End Sub

End Module
