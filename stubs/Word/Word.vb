' A plain stand-in for the Word interop assembly and Word itself, because neither can be had here.
' It has only the members the service calls. Its document is a text file, one item a line,
' fields split by "|" (escapes: \| \\ \n \r \v \t); blank lines and lines starting with # are skipped:
'   PROTECTION|type|password        WdProtectionType as a number (-1 = none)
'   PAGE|header text                starts the next page; the lines below belong to it
'   FIELD|name|result|entry macro|exit macro
'   BOOKMARK|name|text              bookmark in the page body
'   HEADERBOOKMARK|name|text        bookmark in the page header (or footer)
'   TEXTBOX|name|font|size|text     text box anchored on the page
'   VARIABLE|name|value             document variable
'   MACRO|name                      a macro run through Application.Run (there is no macro engine)
' Save writes the same format back to the opened file.

Namespace Microsoft.Office.Core
    Public Enum MsoTextOrientation
        msoTextOrientationHorizontal = 1
    End Enum
    Public Enum MsoShapeType
        msoTextBox = 17
    End Enum
End Namespace

Namespace Microsoft.Office.Interop.Word
    Public Enum WdSeekView
        wdSeekMainDocument = 0
        wdSeekCurrentPageHeader = 9
        wdSeekCurrentPageFooter = 10
    End Enum
    Public Enum WdUnits
        wdStory = 6
    End Enum
    Public Enum WdSpecialPane
        wdPaneNone = 0
    End Enum
    Public Enum WdViewType
        wdNormalView = 1
        wdOutlineView = 2
        wdPrintView = 3
    End Enum
    Public Enum WdProtectionType
        wdNoProtection = -1
        wdAllowOnlyRevisions = 0
        wdAllowOnlyComments = 1
        wdAllowOnlyFormFields = 2
        wdAllowOnlyReading = 3
    End Enum
    Public Enum WdGoToItem
        wdGoToPage = 1
    End Enum

    <System.Runtime.InteropServices.ProgId("Word.Application")>
    Public Class Application
        Public Visible As Boolean
        Public ActiveDocument As Document
        Public ReadOnly Documents As New Documents(Me)
        Public ReadOnly NormalTemplate As New Template
        Public ReadOnly Options As New Options
        Public ReadOnly Selection As New Selection(Me)
        Public ReadOnly ActiveWindow As New Window(Me)
        Public ReadOnly Property Application As Application
            Get
                Return Me
            End Get
        End Property
        Public Sub Run(MacroName As String)
            If ActiveDocument Is Nothing Then Throw New InvalidOperationException("Kein Dokument offen")
            ' Word runs the named macro here, but this stub runs nothing. It only appends the name
            ' to the active document's macro list, which Save writes back as a MACRO line.
            ActiveDocument.Macros.Add(MacroName)
        End Sub
        ''' <summary>
        ''' The body is empty, whereas Word brings its window to the front.
        ''' </summary>
        Public Sub Activate()
        End Sub
        Public Sub Quit(Optional SaveChanges As Object = False)
            ' Any SaveChanges value that converts to True saves, including Word's prompt option,
            ' where Word would ask first. Word then ends its process, but this stub only drops the
            ' active document.
            If ActiveDocument IsNot Nothing AndAlso CBool(SaveChanges) Then ActiveDocument.Save()
            ActiveDocument = Nothing
        End Sub
    End Class

    Public Class Template
        Public Saved As Boolean
    End Class
    Public Class Options
        Public SaveInterval As Integer
    End Class

    Public Class Documents
        Private ReadOnly App As Application
        Friend Sub New(a As Application)
            App = a
        End Sub
        Public Function Open(FileName As String) As Document
            App.ActiveDocument = New Document(App, FileName)
            App.Selection.Page = 1
            App.Selection.Story = WdSeekView.wdSeekMainDocument
            Return App.ActiveDocument
        End Function
    End Class

    Public Class Selection
        Private ReadOnly App As Application
        Friend Page As Integer = 1
        Friend Story As WdSeekView
        Friend Sub New(a As Application)
            App = a
        End Sub
        Public Sub HomeKey(Unit As WdUnits)
            If Unit = WdUnits.wdStory Then Page = 1
        End Sub
        Public Sub [GoTo](What As WdGoToItem, Name As String)
            If What = WdGoToItem.wdGoToPage Then Page = Math.Max(1, Math.Min(CInt(Name), App.ActiveDocument.Pages.Count))
        End Sub
        Public ReadOnly Property HeaderFooter As HeaderFooter
            Get
                If Story = WdSeekView.wdSeekMainDocument Then Throw New InvalidOperationException("Die Markierung ist nicht in einer Kopf- oder Fusszeile")
                Return New HeaderFooter With {.IsHeader = (Story = WdSeekView.wdSeekCurrentPageHeader)}
            End Get
        End Property
        Public ReadOnly Property Range As Range
            Get
                ' Each call gives a fresh Range with only page and story and empty text. In Word
                ' the range covers the selected text and setting its Text changes the document,
                ' but here it changes nothing.
                Return New Range With {.Page = Page, .Story = Story}
            End Get
        End Property
    End Class

    Public Class HeaderFooter
        Public IsHeader As Boolean
    End Class

    Public Class Window
        Public ReadOnly View As View
        Public ReadOnly ActivePane As Pane
        Friend Sub New(a As Application)
            View = New View(a)
            ActivePane = New Pane With {.View = View}
        End Sub
        Public ReadOnly Property Panes(Index As Integer) As Pane
            Get
                ' The index is ignored and the single pane is returned, whereas Word returns the
                ' pane with that index when the window is split.
                Return ActivePane
            End Get
        End Property
    End Class

    Public Class Pane
        Public View As View
        Public Sub Close()
            View.SplitSpecial = WdSpecialPane.wdPaneNone
        End Sub
    End Class

    Public Class View
        Private ReadOnly App As Application
        Public SplitSpecial As WdSpecialPane = WdSpecialPane.wdPaneNone
        Public Type As WdViewType = WdViewType.wdPrintView
        Friend Sub New(a As Application)
            App = a
        End Sub
        Public Property SeekView As WdSeekView
            Get
                Return App.Selection.Story
            End Get
            Set(value As WdSeekView)
                App.Selection.Story = value
            End Set
        End Property
    End Class

    Public Class Range
        Public Text As String = ""
        Public ReadOnly Font As New Font
        Friend Page As Integer = 1
        Friend Story As WdSeekView
    End Class

    Public Class Font
        Public Name As String = ""
        Public Size As Single
    End Class

    Public Class DocumentProperty
        Public Name As String
        Public Value As Object
    End Class

    Public MustInherit Class Named
        Public Name As String
    End Class

    Public Class FormField
        Inherits Named
        Public Result As String = ""
        Public EntryMacro As String = ""
        Public ExitMacro As String = ""
        Friend Page As Integer
    End Class

    Public Class Bookmark
        Inherits Named
        Public Range As Range
    End Class

    Public Class Variable
        Inherits Named
        Public Value As String
    End Class

    Public Class Shape
        Inherits Named
        Public ReadOnly Type As Core.MsoShapeType = Core.MsoShapeType.msoTextBox
        Public ReadOnly TextFrame As New TextFrame
        Friend Page As Integer
        Friend Owner As Shapes
        Public Sub Delete()
            Owner.Items.Remove(Me)
        End Sub
    End Class

    Public Class TextFrame
        Public ReadOnly TextRange As New Range
    End Class

    Public Class Coll(Of T As Named)
        Implements IEnumerable
        Friend ReadOnly Items As New List(Of T)
        Public ReadOnly Property Count As Integer
            Get
                Return Items.Count
            End Get
        End Property
        Default Public ReadOnly Property Item(Index As Object) As T
            Get
                If TypeOf Index Is String Then
                    Item = Find(Index)
                    If Item Is Nothing Then Throw New ArgumentException("Das angeforderte Element existiert nicht: " & Index)
                Else
                    Item = Items(CInt(Index) - 1)
                End If
            End Get
        End Property
        Friend Function Find(Name As String) As T
            Return Items.Find(Function(x) String.Equals(x.Name, Name, StringComparison.OrdinalIgnoreCase))
        End Function
        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return Items.ToArray().GetEnumerator()
        End Function
    End Class

    Public Class FormFields
        Inherits Coll(Of FormField)
    End Class

    Public Class Bookmarks
        Inherits Coll(Of Bookmark)
        Public Function Exists(Name As String) As Boolean
            Return Find(Name) IsNot Nothing
        End Function
        Public Function Add(Name As String, Optional Range As Object = Nothing) As Bookmark
            Items.Remove(Find(Name))
            ' Without a range, the bookmark gets an empty one on page 1 of the body, where Word
            ' would mark the current selection.
            Dim b As New Bookmark With {.Name = Name, .Range = If(Range, New Range)}
            Items.Add(b)
            Return b
        End Function
    End Class

    Public Class Variables
        Inherits Coll(Of Variable)
        Public Function Add(Name As String, Optional Value As Object = Nothing) As Variable
            If Find(Name) IsNot Nothing Then Throw New ArgumentException("Die Variable existiert bereits: " & Name)
            Dim v As New Variable With {.Name = Name, .Value = Convert.ToString(Value)}
            Items.Add(v)
            Return v
        End Function
    End Class

    Public Class Shapes
        Inherits Coll(Of Shape)
        Public Function AddTextbox(Orientation As Core.MsoTextOrientation, Left As Single, Top As Single, Width As Single, Height As Single, Optional Anchor As Object = Nothing) As Shape
            Dim n As Integer = Items.Count + 1
            Do While Find("Text Box " & n) IsNot Nothing
                n += 1
            Loop
            ' Orientation, position and size are ignored, whereas Word lays the text box out with
            ' them. Only the anchor's page is kept.
            Return Add("Text Box " & n, If(Anchor Is Nothing, 1, CType(Anchor, Range).Page))
        End Function
        Friend Function Add(Name As String, Page As Integer) As Shape
            Dim s As New Shape With {.Name = Name, .Page = Page, .Owner = Me}
            Items.Add(s)
            Return s
        End Function
    End Class

    Public Class Document
        Private ReadOnly App As Application
        Private ReadOnly Path As String
        Private Password As String = ""
        Public ProtectionType As WdProtectionType = WdProtectionType.wdNoProtection
        Public ReadOnly FormFields As New FormFields
        Public ReadOnly Bookmarks As New Bookmarks
        Public ReadOnly Variables As New Variables
        Public ReadOnly Shapes As New Shapes
        Friend ReadOnly Pages As New List(Of String)
        Friend ReadOnly Macros As New List(Of String)

        Friend Sub New(a As Application, FileName As String)
            App = a
            Path = FileName
            Dim n As Integer = 0
            For Each line In IO.File.ReadAllLines(FileName)
                n += 1
                If line.Trim() = "" OrElse line.StartsWith("#") Then Continue For
                Dim p = Parts(line)
                If p(0) <> "PAGE" AndAlso p(0) <> "PROTECTION" AndAlso p(0) <> "VARIABLE" AndAlso p(0) <> "MACRO" AndAlso Pages.Count = 0 Then Pages.Add("")
                Select Case p(0)
                    Case "PROTECTION"
                        ProtectionType = CInt(p(1))
                        Password = p(2)
                    Case "PAGE"
                        Pages.Add(p(1))
                    Case "FIELD"
                        FormFields.Items.Add(New FormField With {.Name = p(1), .Result = p(2), .EntryMacro = p(3), .ExitMacro = p(4), .Page = Pages.Count})
                    Case "BOOKMARK", "HEADERBOOKMARK"
                        Dim r As New Range With {.Text = p(2), .Page = Pages.Count, .Story = If(p(0) = "BOOKMARK", WdSeekView.wdSeekMainDocument, WdSeekView.wdSeekCurrentPageHeader)}
                        Bookmarks.Add(p(1), r)
                    Case "TEXTBOX"
                        With Shapes.Add(p(1), Pages.Count).TextFrame.TextRange
                            .Font.Name = p(2)
                            .Font.Size = Val(p(3))
                            .Text = p(4)
                        End With
                    Case "VARIABLE"
                        Variables.Add(p(1), p(2))
                    Case "MACRO"
                        Macros.Add(p(1))
                    Case Else
                        Throw New FormatException(FileName & " Zeile " & n & ": " & line)
                End Select
            Next
            If Pages.Count = 0 Then Pages.Add("")
        End Sub

        Public ReadOnly Property BuiltInDocumentProperties As DocumentProperty()
            Get
                ' Word offers a full collection of built-in properties. Here there is only this
                ' one, and its value counts PAGE lines rather than laid-out pages.
                Return {New DocumentProperty With {.Name = "Number of Pages", .Value = Pages.Count}}
            End Get
        End Property

        ''' <summary>
        ''' NoReset is ignored, so form field results stay as they are, whereas Word resets them to
        ''' their defaults when NoReset is False under form-field protection.
        ''' </summary>
        Public Sub Protect(Type As WdProtectionType, Optional NoReset As Object = False, Optional Password As Object = Nothing)
            If ProtectionType <> WdProtectionType.wdNoProtection Then Throw New InvalidOperationException("Das Dokument ist bereits geschuetzt")
            ProtectionType = Type
            Me.Password = Convert.ToString(Password)
        End Sub

        Public Sub Unprotect(Optional Password As Object = Nothing)
            If ProtectionType <> WdProtectionType.wdNoProtection AndAlso Convert.ToString(Password) <> Me.Password Then Throw New UnauthorizedAccessException("Das Kennwort ist falsch")
            ProtectionType = WdProtectionType.wdNoProtection
            Me.Password = ""
        End Sub

        Public Sub Close()
            ' Nothing is saved and no prompt appears, whereas Word's Close asks about unsaved
            ' changes unless told otherwise.
            If App.ActiveDocument Is Me Then App.ActiveDocument = Nothing
        End Sub

        Public Sub Save()
            Dim o As New List(Of String)
            o.Add(Join("PROTECTION", CInt(ProtectionType), Password))
            For pg = 1 To Pages.Count
                Dim i = pg
                o.Add(Join("PAGE", Pages(i - 1)))
                For Each f As FormField In FormFields.Items.FindAll(Function(x) x.Page = i)
                    o.Add(Join("FIELD", f.Name, f.Result, f.EntryMacro, f.ExitMacro))
                Next
                For Each b As Bookmark In Bookmarks.Items.FindAll(Function(x) x.Range.Page = i)
                    o.Add(Join(If(b.Range.Story = WdSeekView.wdSeekMainDocument, "BOOKMARK", "HEADERBOOKMARK"), b.Name, b.Range.Text))
                Next
                For Each s As Shape In Shapes.Items.FindAll(Function(x) x.Page = i)
                    With s.TextFrame.TextRange
                        o.Add(Join("TEXTBOX", s.Name, .Font.Name, .Font.Size.ToString(Globalization.CultureInfo.InvariantCulture), .Text))
                    End With
                Next
            Next
            For Each v As Variable In Variables.Items
                o.Add(Join("VARIABLE", v.Name, v.Value))
            Next
            For Each m In Macros
                o.Add(Join("MACRO", m))
            Next
            IO.File.WriteAllLines(Path, o)
        End Sub

        Private Shared Function Join(ParamArray p As Object()) As String
            Dim s As New Text.StringBuilder
            For Each x In p
                If s.Length > 0 Then s.Append("|")
                For Each c As Char In Convert.ToString(x)
                    Dim i = "|\" & vbLf & vbCr & vbVerticalTab & vbTab
                    s.Append(If(i.IndexOf(c) < 0, c, "\" & "|\nrvt"(i.IndexOf(c))))
                Next
            Next
            Return s.ToString()
        End Function

        Private Shared Function Parts(line As String) As List(Of String)
            Dim p As New List(Of String)
            Dim s As New Text.StringBuilder
            Dim i As Integer = 0
            Do While i < line.Length
                Dim c = line(i)
                If c = "\"c AndAlso i + 1 < line.Length Then
                    i += 1
                    c = line(i)
                    Dim k = "nrvt".IndexOf(c)
                    If k >= 0 Then c = (vbLf & vbCr & vbVerticalTab & vbTab)(k)
                    s.Append(c)
                ElseIf c = "|"c Then
                    p.Add(s.ToString())
                    s.Clear()
                Else
                    s.Append(c)
                End If
                i += 1
            Loop
            p.Add(s.ToString())
            Do While p.Count < 5
                p.Add("")
            Loop
            Return p
        End Function
    End Class
End Namespace
