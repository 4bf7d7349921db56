Partial Public Class frmMsgQueue

    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.tmrTimeOut = New System.Windows.Forms.Timer(Me.components)
        Me.tmrDiagRefresh = New System.Windows.Forms.Timer(Me.components)
        Me.tmrWorker = New System.Windows.Forms.Timer(Me.components)
        Me.tmrHeartBeat = New System.Windows.Forms.Timer(Me.components)
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(200, 53)
        Me.Name = "frmMsgQueue"
        Me.Text = "Trial"
    End Sub

End Class
