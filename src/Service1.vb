Imports EDKB12WS.edokadb
Imports System.Timers
Imports System.Threading
Imports System.Diagnostics

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Public Class Service1
    Inherits System.ServiceProcess.ServiceBase

    Private RowId As Integer
    Private Working As Boolean = False
    Private WithEvents CheckTimer As New Timers.Timer

    'UserService overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    ' Die Haupteinstiegsstelle des Prozesses
    <MTAThread()> _
    <System.Diagnostics.DebuggerNonUserCode()> _
    Shared Sub Main()
        ' ServiceBase.Run hands the service to the service control manager (under Mono to
        ' mono-service), which calls OnStart and OnStop and gets their reports.
        Dim svc As New Service1()
        System.ServiceProcess.ServiceBase.Run(svc)
    End Sub

    'Wird vom Komponenten-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    ' Hinweis: Die folgende Prozedur ist für den Komponenten-Designer erforderlich.
    ' Das Bearbeiten ist mit dem Komponenten-Designer möglich.  
    ' Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        '
        'Service1
        '
        Me.ServiceName = "Service1"

    End Sub

    Friend WithEvents Timer1 As System.Windows.Forms.Timer

    Protected Overrides Sub OnStart(ByVal args() As String)

        Globals.Param = New Parameters()
        ' TimerInterval is in milliseconds. A value of zero or less makes this setter throw, so
        ' the service fails to start.
        CheckTimer.Interval = Globals.Param.TimerInterval
        CheckTimer.Start()
        CheckTimer.Enabled = True
    End Sub

    Public Sub CheckTimer_Elapsed(ByVal sender As System.Object, ByVal e As System.Timers.ElapsedEventArgs) Handles CheckTimer.Elapsed
        ' Elapsed runs on a pool thread; disabling the timer first stops another tick from picking
        ' up the same pending row while this loop is still working.
        CheckTimer.Enabled = False
        Try
            RowId = Check_pendente_Dokumente()
            ' Zero or a negative id means nothing is pending. The check repeats after each document,
            ' so rows added meanwhile are handled in this same pass.
            Do Until RowId <= 0
                Generate_Dokument(RowId)
                RowId = Check_pendente_Dokumente()
            Loop

        Finally
            CheckTimer.Enabled = True
        End Try
    End Sub

    Protected Overrides Sub OnStop()
        CheckTimer.Stop()
    End Sub

End Class
