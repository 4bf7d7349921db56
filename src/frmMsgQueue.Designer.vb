Partial Class frmMsgQueue
#Region "Windows Form Designer generated code "
    Public Sub New()
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub
    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
        If Disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(Disposing)
    End Sub
    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer
    Public WithEvents tmrTimeOut As System.Windows.Forms.Timer
    Public WithEvents tmrDiagRefresh As System.Windows.Forms.Timer
    Public WithEvents tmrWorker As System.Windows.Forms.Timer
    Public WithEvents tmrHeartBeat As System.Windows.Forms.Timer
    Public WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.tmrTimeOut = New System.Windows.Forms.Timer(components)
        Me.tmrDiagRefresh = New System.Windows.Forms.Timer(components)
        Me.tmrWorker = New System.Windows.Forms.Timer(components)
        Me.tmrHeartBeat = New System.Windows.Forms.Timer(components)
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(components)
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(200, 53)
        Me.Name = "frmMsgQueue"
        Me.Text = "Trial"
    End Sub
#End Region 
End Class
