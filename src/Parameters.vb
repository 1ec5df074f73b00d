' Reads the service settings from Parameters.xml beside the entry assembly and exposes them as
' read/write properties. All the reading happens in the constructor. It first fills every
' property, then copies the two connection strings into Globals.conn and Globals.connJournale,
' then logs the startup values with passwords masked. Service1.OnStart builds it before starting
' the timer, so a Parameters instance must exist before database work that relies on those Globals
' connections.
Imports System.Xml
Imports System.IO

Public Class Parameters
    Dim sconnectionstring As String
    Public Property connectionstring() As String
        Get
            Return sconnectionstring
        End Get
        Set(ByVal Value As String)
            sconnectionstring = Value
        End Set
    End Property

    Dim sconnectionstring_Journale As String
    Public Property connectionstring_Journale() As String
        Get
            Return sconnectionstring_Journale
        End Get
        Set(ByVal Value As String)
            sconnectionstring_Journale = Value
        End Set
    End Property


    Dim sworkdir As String
    Public Property WorkDir() As String
        Get
            Return sworkdir
        End Get
        Set(ByVal Value As String)
            sworkdir = Value
        End Set
    End Property


    Dim bDebugmode As Boolean
    Public Property DebugMode() As Boolean
        Get
            Return bDebugmode
        End Get
        Set(ByVal Value As Boolean)
            bDebugmode = Value
        End Set
    End Property

    Dim sOKMeldungBetreff As String
    Public Property OKMeldungBetreff() As String
        Get
            Return sOKMeldungBetreff
        End Get
        Set(ByVal Value As String)
            sOKMeldungBetreff = Value
        End Set
    End Property

    Dim sOKMeldung As String
    Public Property OKMeldung() As String
        Get
            Return sOKMeldung
        End Get
        Set(ByVal Value As String)
            sOKMeldung = Value
        End Set
    End Property

    Dim sNOKMeldungBetreff As String
    Public Property NOKMeldungBetreff() As String
        Get
            Return sNOKMeldungBetreff
        End Get
        Set(ByVal Value As String)
            sNOKMeldungBetreff = Value
        End Set
    End Property

    Dim sNOKMeldung As String
    Public Property NOKMeldung() As String
        Get
            Return sNOKMeldung
        End Get
        Set(ByVal Value As String)
            sNOKMeldung = Value
        End Set
    End Property

    Dim iInterval As Integer
    Public Property TimerInterval() As Integer
        Get
            Return iInterval
        End Get
        Set(ByVal Value As Integer)
            iInterval = Value
        End Set
    End Property

    Dim iMaNrFehlerMeldung As Integer
    Public Property MaNrFehlermeldung() As Integer
        Get
            Return iMaNrFehlerMeldung
        End Get
        Set(ByVal Value As Integer)
            iMaNrFehlerMeldung = Value
        End Set
    End Property

    Dim sFehlermeldungBetreff As String
    Public Property FehlermeldungBetreff() As String
        Get
            Return sFehlermeldungBetreff
        End Get
        Set(ByVal Value As String)
            sFehlermeldungBetreff = Value
        End Set
    End Property

    Dim sFehlerMeldungMeldung As String
    Public Property FehlerMeldungMeldung() As String
        Get
            Return sFehlerMeldungMeldung
        End Get
        Set(ByVal Value As String)
            sFehlerMeldungMeldung = Value
        End Set
    End Property
    Dim bCheckOffice2010_Vorlage As Boolean
    Public Property CheckOffice2010_Vorlage() As Boolean
        Get
            Return bCheckOffice2010_Vorlage
        End Get
        Set(ByVal Value As Boolean)
            bCheckOffice2010_Vorlage = Value
        End Set
    End Property

    ''' <summary>
    ''' Held as a field but read only during construction.
    ''' </summary>
    Dim xmldoc As XmlDocument
    Public Sub New()

        xmldoc = New XmlDocument
        ' ApplicationPath already ends in a backslash, so plain concatenation gives the full file
        ' path. A missing or malformed file makes Load throw, and the constructor fails.
        xmldoc.Load(ApplicationPath() & "Parameters.xml")
        ' SelectSingleNode returns Nothing for an absent element, and InnerText then throws, so
        ' every element read here must exist directly under the root Configuration element.
        connectionstring = xmldoc.SelectSingleNode("/Configuration/SQLConnectionString").InnerText
        connectionstring_Journale = xmldoc.SelectSingleNode("/Configuration/SQLConnectionStringJournale").InnerText
        WorkDir = xmldoc.SelectSingleNode("/Configuration/WorkDir").InnerText
        ' UCase makes the comparison case-insensitive: "true" or "True" gives True, while any
        ' other text, such as "1" or "yes", gives False.
        DebugMode = UCase(xmldoc.SelectSingleNode("/Configuration/DebugMode").InnerText) = "TRUE"
        OKMeldungBetreff = xmldoc.SelectSingleNode("/Configuration/OKMeldungBetreff").InnerText
        OKMeldung = xmldoc.SelectSingleNode("/Configuration/OKMeldung").InnerText
        NOKMeldungBetreff = xmldoc.SelectSingleNode("/Configuration/NOKMeldungBetreff").InnerText
        NOKMeldung = xmldoc.SelectSingleNode("/Configuration/NOKMeldung").InnerText
        ' InnerText is converted implicitly to Integer, so "60000" becomes 60000 and non-numeric
        ' text throws. Service1 uses this value as the Timers.Timer interval in milliseconds.
        TimerInterval = xmldoc.SelectSingleNode("/Configuration/TimerInterval").InnerText
        MaNrFehlermeldung = xmldoc.SelectSingleNode("/Configuration/MaNrFehlerMeldung").InnerText
        FehlermeldungBetreff = xmldoc.SelectSingleNode("/Configuration/FehlerMeldungBetreff").InnerText
        FehlerMeldungMeldung = xmldoc.SelectSingleNode("/Configuration/FehlerMeldungMeldung").InnerText
        CheckOffice2010_Vorlage = UCase(xmldoc.SelectSingleNode("/Configuration/CheckOffice2010_Vorlage").InnerText) = "TRUE"

        ' Runs only after all properties are filled, so the Globals connections get the values
        ' just read from the file.
        Globals.conn.sConnectionString = connectionstring
        Globals.connJournale.sConnectionString = connectionstring_Journale

        PrintLog("EDKB12 gestartet", EventLogEntryType.Information)
        ' Connection strings go through MaskPassword before logging, so a stored password is not
        ' written to the log.
        PrintLog("Connectionstring EDOKA:" & MaskPassword(connectionstring), EventLogEntryType.Information)
        PrintLog("Connectionstring Journale:" & MaskPassword(connectionstring_Journale), EventLogEntryType.Information)

        PrintLog("WorkDir:" & WorkDir, EventLogEntryType.Information)
        PrintLog("DebugMode:" & DebugMode, EventLogEntryType.Information)
        PrintLog("TimerInterval:" & TimerInterval, EventLogEntryType.Information)

        PrintLog("Ma-Nr Fehlermeldung:" & MaNrFehlermeldung, EventLogEntryType.Information)

    End Sub

    ''' <summary>
    ''' Uses the directory of the entry assembly's file, not the current working directory, so the
    ''' lookup does not depend on where the process was started. For C:\svc\EDKB12WS.exe it returns
    ''' "C:\svc\".
    ''' </summary>
    Public Function ApplicationPath() As String
        Return Path.GetDirectoryName(System.Reflection.Assembly.GetEntryAssembly.Location) & "\"
    End Function

    ''' <summary>
    ''' Parses the text with SqlConnectionStringBuilder, replaces a non-empty password with five
    ''' asterisks, and re-emits the builder's normalized string. For example, "Server=x;User
    ''' ID=u;Password=p" becomes "Data Source=x;User ID=u;Password=*****". Unparseable text is
    ''' caught and yields "(nicht lesbar)", so logging does not throw here.
    ''' </summary>
    Private Function MaskPassword(ByVal cs As String) As String
        Try
            Dim builder As New System.Data.SqlClient.SqlConnectionStringBuilder(cs)
            ' An empty password, as with integrated security, is left unchanged because there is
            ' nothing to hide.
            If builder.Password <> "" Then builder.Password = "*****"
            Return builder.ConnectionString
        Catch
            Return "(nicht lesbar)"
        End Try
    End Function

End Class
