Imports MxStdBioSign.Biometria

Partial Friend Class frmCaptura
    Inherits System.Windows.Forms.Form

#Region " Código generado por el Diseñador de Windows Forms "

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

    'NOTA: el Diseñador de Windows Forms requiere el siguiente procedimiento
    'Se puede modificar utilizando el Diseñador de Windows Forms. 
    'No lo modifique con el editor de código.
    Friend WithEvents pbPrimera As System.Windows.Forms.PictureBox
    Friend WithEvents btnCancelar As System.Windows.Forms.Button
    Friend WithEvents imgLsCaptura As System.Windows.Forms.ImageList
    Friend WithEvents lblStatusGeneral As System.Windows.Forms.Label
    Friend WithEvents lblStatusSensor As System.Windows.Forms.Label
    Friend WithEvents pbSegunda As System.Windows.Forms.PictureBox
    Friend WithEvents btnAceptar As System.Windows.Forms.Button
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(frmCaptura))
        Me.pbPrimera = New System.Windows.Forms.PictureBox
        Me.pbSegunda = New System.Windows.Forms.PictureBox
        Me.lblStatusSensor = New System.Windows.Forms.Label
        Me.lblStatusGeneral = New System.Windows.Forms.Label
        Me.btnCancelar = New System.Windows.Forms.Button
        Me.btnAceptar = New System.Windows.Forms.Button
        Me.imgLsCaptura = New System.Windows.Forms.ImageList(Me.components)
        Me.SuspendLayout()
        '
        'pbPrimera
        '
        Me.pbPrimera.BackColor = System.Drawing.Color.Transparent
        Me.pbPrimera.Location = New System.Drawing.Point(22, 38)
        Me.pbPrimera.Name = "pbPrimera"
        Me.pbPrimera.Size = New System.Drawing.Size(140, 180)
        Me.pbPrimera.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.pbPrimera.TabIndex = 1
        Me.pbPrimera.TabStop = False
        '
        'pbSegunda
        '
        Me.pbSegunda.BackColor = System.Drawing.Color.Transparent
        Me.pbSegunda.Location = New System.Drawing.Point(168, 38)
        Me.pbSegunda.Name = "pbSegunda"
        Me.pbSegunda.Size = New System.Drawing.Size(140, 180)
        Me.pbSegunda.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.pbSegunda.TabIndex = 2
        Me.pbSegunda.TabStop = False
        '
        'lblStatusSensor
        '
        Me.lblStatusSensor.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblStatusSensor.Location = New System.Drawing.Point(16, 225)
        Me.lblStatusSensor.Name = "lblStatusSensor"
        Me.lblStatusSensor.Size = New System.Drawing.Size(294, 21)
        Me.lblStatusSensor.TabIndex = 6
        Me.lblStatusSensor.Text = "lblStatusSensor"
        '
        'lblStatusGeneral
        '
        Me.lblStatusGeneral.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblStatusGeneral.Location = New System.Drawing.Point(16, 255)
        Me.lblStatusGeneral.Name = "lblStatusGeneral"
        Me.lblStatusGeneral.Size = New System.Drawing.Size(294, 41)
        Me.lblStatusGeneral.TabIndex = 7
        Me.lblStatusGeneral.Text = "lblStatusGeneral"
        Me.lblStatusGeneral.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'btnCancelar
        '
        Me.btnCancelar.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnCancelar.Image = CType(resources.GetObject("btnCancelar.Image"), System.Drawing.Image)
        Me.btnCancelar.Location = New System.Drawing.Point(176, 304)
        Me.btnCancelar.Name = "btnCancelar"
        Me.btnCancelar.Size = New System.Drawing.Size(136, 43)
        Me.btnCancelar.TabIndex = 10
        '
        'btnAceptar
        '
        Me.btnAceptar.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnAceptar.Location = New System.Drawing.Point(24, 304)
        Me.btnAceptar.Name = "btnAceptar"
        Me.btnAceptar.Size = New System.Drawing.Size(136, 43)
        Me.btnAceptar.TabIndex = 11
        '
        'imgLsCaptura
        '
        Me.imgLsCaptura.ImageSize = New System.Drawing.Size(136, 43)
        Me.imgLsCaptura.ImageStream = CType(resources.GetObject("imgLsCaptura.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.imgLsCaptura.TransparentColor = System.Drawing.Color.Transparent
        '
        'frmCaptura
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.BackColor = System.Drawing.Color.White
        Me.BackgroundImage = CType(resources.GetObject("$this.BackgroundImage"), System.Drawing.Image)
        Me.ClientSize = New System.Drawing.Size(337, 360)
        Me.Controls.Add(Me.btnAceptar)
        Me.Controls.Add(Me.btnCancelar)
        Me.Controls.Add(Me.lblStatusGeneral)
        Me.Controls.Add(Me.lblStatusSensor)
        Me.Controls.Add(Me.pbSegunda)
        Me.Controls.Add(Me.pbPrimera)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmCaptura"
        Me.Text = "Capturador de Huella Dactilar"
        Me.ResumeLayout(False)

    End Sub

#End Region

End Class
