Partial Class FrmStatusHuellas
    Inherits System.Windows.Forms.Form

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    ' NOTA: el Diseñador de Windows Forms requiere el siguiente procedimiento
    ' Puede modificarse utilizando el Diseñador de Windows Forms. 
    ' No lo modifique con el editor de código.
    Friend WithEvents lblProceso As System.Windows.Forms.Label
    Friend WithEvents lblIndicador As System.Windows.Forms.Label
    Friend WithEvents pbarStatus As System.Windows.Forms.ProgressBar
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(FrmStatusHuellas))
        Me.lblProceso = New System.Windows.Forms.Label
        Me.pbarStatus = New System.Windows.Forms.ProgressBar
        Me.lblIndicador = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'lblProceso
        '
        Me.lblProceso.BackColor = System.Drawing.Color.Transparent
        Me.lblProceso.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblProceso.Location = New System.Drawing.Point(40, 8)
        Me.lblProceso.Name = "lblProceso"
        Me.lblProceso.Size = New System.Drawing.Size(88, 16)
        Me.lblProceso.TabIndex = 0
        Me.lblProceso.Text = "Sincronizando"
        '
        'pbarStatus
        '
        Me.pbarStatus.Location = New System.Drawing.Point(8, 64)
        Me.pbarStatus.Name = "pbarStatus"
        Me.pbarStatus.Size = New System.Drawing.Size(128, 16)
        Me.pbarStatus.Step = 1
        Me.pbarStatus.TabIndex = 1
        '
        'lblIndicador
        '
        Me.lblIndicador.BackColor = System.Drawing.Color.Transparent
        Me.lblIndicador.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblIndicador.Location = New System.Drawing.Point(8, 88)
        Me.lblIndicador.Name = "lblIndicador"
        Me.lblIndicador.Size = New System.Drawing.Size(136, 16)
        Me.lblIndicador.TabIndex = 2
        Me.lblIndicador.Text = "Huellas :"
        '
        'FrmStatusHuellas
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.BackgroundImage = CType(resources.GetObject("$this.BackgroundImage"), System.Drawing.Image)
        Me.ClientSize = New System.Drawing.Size(152, 152)
        Me.ControlBox = False
        Me.Controls.Add(Me.lblIndicador)
        Me.Controls.Add(Me.pbarStatus)
        Me.Controls.Add(Me.lblProceso)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.MaximizeBox = False
        Me.Name = "FrmStatusHuellas"
        Me.ShowInTaskbar = False
        Me.Text = "FrmStatusHuellas"
        Me.TopMost = True
        Me.ResumeLayout(False)

    End Sub

End Class
