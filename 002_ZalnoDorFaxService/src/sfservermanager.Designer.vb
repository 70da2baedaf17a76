<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class sfServerManager
    Inherits System.ServiceProcess.ServiceBase

    'Service overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    ' The main entry point for the process
    <MTAThread()> _
    <System.Diagnostics.DebuggerNonUserCode()> _
    Shared Sub Main()
        Dim ServicesToRun() As System.ServiceProcess.ServiceBase

        ' More than one user Service may run within the same process. To add
        ' another service to this process, change the following line to
        ' create a second service object. For example,
        '
        '   ServicesToRun = New System.ServiceProcess.ServiceBase () {New Service1, New MySecondUserService}
        '
        ServicesToRun = New System.ServiceProcess.ServiceBase() {New sfServerManager}

        System.ServiceProcess.ServiceBase.Run(ServicesToRun)
    End Sub

    'Required by the Service Component Designer
    Private components As System.ComponentModel.IContainer

    ' NOTE: The following procedure is required by the Component Designer
    ' It can be modified using the Component Designer.  Do not modify it
    ' using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.bgwProcessOutgoingFaxes = New System.ComponentModel.BackgroundWorker()
        Me.tmrCheckOutgoingQueue = New System.Timers.Timer()
        Me.tmrcheckoutgoingstatus = New System.Timers.Timer()
        Me.bgwCheckOutgoingStatus = New System.ComponentModel.BackgroundWorker()
        Me.tmrsentnotifications = New System.Timers.Timer()
        Me.bgwfaxsentemailnotification = New System.ComponentModel.BackgroundWorker()
        Me.tmrcheckfaxtrouble = New System.Timers.Timer()
        Me.bgwfaxnotsentemailnotification = New System.ComponentModel.BackgroundWorker()
        Me.tmrcheckhylafaxcommands = New System.Timers.Timer()
        Me.bgwprocesshylafaxcommands = New System.ComponentModel.BackgroundWorker()
        Me.tmrrefreshportstatus = New System.Timers.Timer()
        CType(Me.tmrCheckOutgoingQueue, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.tmrcheckoutgoingstatus, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.tmrsentnotifications, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.tmrcheckfaxtrouble, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.tmrcheckhylafaxcommands, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.tmrrefreshportstatus, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'tmrCheckOutgoingQueue
        '
        Me.tmrCheckOutgoingQueue.Enabled = True
        Me.tmrCheckOutgoingQueue.Interval = 10000.0R
        '
        'tmrcheckoutgoingstatus
        '
        Me.tmrcheckoutgoingstatus.Enabled = True
        Me.tmrcheckoutgoingstatus.Interval = 20000.0R
        '
        'tmrsentnotifications
        '
        Me.tmrsentnotifications.Enabled = True
        Me.tmrsentnotifications.Interval = 10000.0R
        '
        'tmrcheckfaxtrouble
        '
        Me.tmrcheckfaxtrouble.Enabled = True
        Me.tmrcheckfaxtrouble.Interval = 10000.0R
        '
        'tmrcheckhylafaxcommands
        '
        Me.tmrcheckhylafaxcommands.Enabled = True
        Me.tmrcheckhylafaxcommands.Interval = 10000.0R
        '
        'tmrrefreshportstatus
        '
        Me.tmrrefreshportstatus.Enabled = True
        Me.tmrrefreshportstatus.Interval = 300000.0R
        '
        'sfServerManager
        '
        Me.ServiceName = "SynergyFax-ServerManager"
        CType(Me.tmrCheckOutgoingQueue, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.tmrcheckoutgoingstatus, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.tmrsentnotifications, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.tmrcheckfaxtrouble, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.tmrcheckhylafaxcommands, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.tmrrefreshportstatus, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub
    Friend WithEvents bgwProcessOutgoingFaxes As System.ComponentModel.BackgroundWorker
    Friend WithEvents tmrCheckOutgoingQueue As System.Timers.Timer
    Friend WithEvents tmrcheckoutgoingstatus As System.Timers.Timer
    Private WithEvents bgwCheckOutgoingStatus As System.ComponentModel.BackgroundWorker
    Friend WithEvents tmrsentnotifications As System.Timers.Timer
    Friend WithEvents bgwfaxsentemailnotification As System.ComponentModel.BackgroundWorker
    Friend WithEvents tmrcheckfaxtrouble As System.Timers.Timer
    Friend WithEvents bgwfaxnotsentemailnotification As System.ComponentModel.BackgroundWorker
    Friend WithEvents tmrcheckhylafaxcommands As System.Timers.Timer
    Friend WithEvents bgwprocesshylafaxcommands As System.ComponentModel.BackgroundWorker
    Friend WithEvents tmrrefreshportstatus As System.Timers.Timer

End Class
