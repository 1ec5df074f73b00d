' Holds one request read from an XML file as a single process-wide instance, reached through
' Instance and dropped with Destroy. Load first reads the whole file through IsValid. It then
' parses the file again with an XmlDocument to fill the action type, creator, source application
' and the name/value Parameter array. The read-only properties and GetParameterByName expose these
' values. The validation outcome lives in _validationSuccess and is reported through validationOK,
' while ActionException pairs a numeric code with its text.
Imports System.IO
Imports System.Xml
Imports System.Xml.Schema


Public Class Action

    ''' <summary>
    ''' Backing field for Instance; it is Nothing until the first access and again after Destroy.
    ''' </summary>
    Dim Shared _actionSingleton As Action

    Private _actionType As ActionType
    Private _creatorTgNr As String
    Private _sourceApplication As String
    Private _parameters As Parameter() ' anzahl variabel
    ''' <summary>
    ''' Set by IsValid and cleared by ValidationCallback; it keeps its value until the next IsValid
    ''' call or until Destroy discards the instance.
    ''' </summary>
    Private _validationSuccess As Boolean


    ''' <summary>
    ''' Returns the first parameter whose name equals paramName. With no match the function ends
    ''' without Return and gives the default Parameter, whose Name and Value are Nothing. Before any
    ''' successful Load the array is Nothing, so the loop throws and the Catch rethrows.
    ''' </summary>
    Public Function GetParameterByName(ByVal paramName As String) As Parameter
        Try

            Dim param As Parameter
            For Each param In _parameters
                If param.Name = paramName Then
                    Return param
                End If
            Next
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Reads a request file: root element action with the children actionType (name or number),
    ''' creatorTgNr, sourceApplication and parameters, whose parameter elements hold name and value.
    ''' A file that IsValid rejects gives False.
    ''' </summary>
    Public Function Load(ByVal xmlImportFile As FileInfo) As Boolean
        ' Validation runs first so that a file that cannot be read as XML gives False here rather
        ' than an exception from XmlDocument.Load.
        If Not IsValid(xmlImportFile) Then Return False
        Dim xmlDokument As New XmlDocument
        ' With no resolver, external resources referenced by the file are not fetched.
        xmlDokument.XmlResolver = Nothing
        xmlDokument.Load(xmlImportFile.FullName)
        ' A missing element makes SelectSingleNode return Nothing and InnerText throw, and text
        ' that is no ActionType name or number makes Enum.Parse throw. Load has no handler, so the
        ' exception reaches the caller, and fields assigned before it keep their new values.
        _actionType = [Enum].Parse(GetType(ActionType), xmlDokument.SelectSingleNode("action/actionType").InnerText)
        _creatorTgNr = xmlDokument.SelectSingleNode("action/creatorTgNr").InnerText
        _sourceApplication = xmlDokument.SelectSingleNode("action/sourceApplication").InnerText
        Dim xmlParameterNodes As XmlNodeList = xmlDokument.SelectNodes("action/parameters/parameter")
        ' An upper bound of Count - 1 gives exactly Count slots. With no parameter elements, ReDim
        ' to -1 gives an empty array, so GetParameterByName then finds nothing instead of failing.
        ReDim _parameters(xmlParameterNodes.Count - 1)
        For i As Integer = 0 To xmlParameterNodes.Count - 1
            _parameters(i) = New Parameter(xmlParameterNodes(i).SelectSingleNode("name").InnerText, xmlParameterNodes(i).SelectSingleNode("value").InnerText)
        Next
        Return True
    End Function

    Public Sub Destroy()
        Try
            ' The next access to Instance creates a fresh Action, so the earlier validation
            ' result is lost.
            _actionSingleton = Nothing
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Reads the file to its end through a validating reader without keeping any content. The flag
    ''' is set to True first, and any exception while reading, such as malformed XML, is caught,
    ''' closes both readers and yields False.
    ''' </summary>
    Private Function IsValid(ByVal xmlImportFile As FileInfo) As Boolean
        ' Einlesen und Validieren
        Dim reader As XmlTextReader
        reader = New XmlTextReader(xmlImportFile.FullName)
        reader.XmlResolver = Nothing
        Dim validatingReader As XmlValidatingReader
        validatingReader = New XmlValidatingReader(reader)
        validatingReader.XmlResolver = Nothing

        Try
            _validationSuccess = True
            Do While validatingReader.Read()
            Loop

            'die reader schließen...
            validatingReader.Close()
            reader.Close()

            Return _validationSuccess

        Catch ex As Exception
            validatingReader.Close()
            reader.Close()
            ' Do nothing we will fail later
            _validationSuccess = False
            Return _validationSuccess
        End Try

    End Function

    Private Sub ValidationCallback(ByVal sender As Object, ByVal args As ValidationEventArgs)
        Try
            ' Cleared before throwing so validationOK reports the failure. The ActionException
            ' stops reading at the first error.
            _validationSuccess = False
            Debug.Write("Validation error: " & args.Message & Environment.NewLine)
            Throw New ActionException(1, "Fehler bei der Validierung")
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

#Region " Singleton "
    ''' <summary>
    ''' Creates the Action on first access and returns that same object until Destroy clears the
    ''' field.
    ''' </summary>
    Shared ReadOnly Property Instance() As Action
        Get
            ' Erzeugung des Objekts beim ersten Zugriff,
            ' alternativ gleich bei der Deklaration: final As New Singleton

            If IsNothing(_actionSingleton) Then _actionSingleton = New Action
            Instance = _actionSingleton
        End Get
    End Property
#End Region

#Region " Properties "
    Public ReadOnly Property validationOK() As Boolean
        Get
            validationOK = _validationSuccess
        End Get
    End Property

    Public ReadOnly Property ActionType() As ActionType
        Get
            ActionType = _actionType
        End Get
    End Property

    Public ReadOnly Property CreatorTgNr() As String
        Get
            CreatorTgNr = _creatorTgNr
        End Get
    End Property

    Public ReadOnly Property SourceApplication() As String
        Get
            SourceApplication = _sourceApplication
        End Get
    End Property

    Public ReadOnly Property Parameters() As Parameter()
        Get
            Parameters = _parameters
        End Get
    End Property
#End Region

End Class

''' <summary>
''' Exception with a numeric code; Message is overridden to return the description, because the base
''' constructor receives no message.
''' </summary>
Public Class ActionException
    Inherits Exception

    'Member variables
    Private _number As Integer
    Private _description As String


    'Constructors
    Public Sub New( _
        ByVal number As Integer, _
        ByVal description As String _
    )

        _number = number
        _description = description

    End Sub


    'Methods and properties
    Public Overrides ReadOnly Property Message() As String
        Get
            Return _description
        End Get
    End Property

    Public ReadOnly Property Number() As Integer
        Get
            Return _number
        End Get
    End Property


End Class


' Parameter-Strukturtyp
Public Structure Parameter
    ' Hier sind private Deklarationen
    Private _value As String       ' Value
    Private _name As String        ' Name

    Public Sub New(ByVal name As String, ByVal value As String)
        Try
            _value = value
            _name = name
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

#Region " Properties "
    Public ReadOnly Property Value() As String
        Get
            Return _value
        End Get
    End Property
    Public ReadOnly Property Name() As String
        Get
            Return _name
        End Get
    End Property
#End Region
End Structure
