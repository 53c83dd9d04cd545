<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class MxFr_Enrolamiento
    Inherits System.Windows.Forms.Form

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()> Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents LblRut As System.Windows.Forms.Label
    Friend WithEvents lblNombre As System.Windows.Forms.Label
    Friend WithEvents pbManos As System.Windows.Forms.PictureBox
    Friend WithEvents ToolTipDedos As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents lblCodigo As System.Windows.Forms.Label
    Friend WithEvents btnGrabar As System.Windows.Forms.Button
    Friend WithEvents btnCancelar As System.Windows.Forms.Button
    Friend WithEvents lblAccionDedo As System.Windows.Forms.Label
    Friend WithEvents btnEliminar As System.Windows.Forms.Button
    Friend WithEvents btnCapturar As System.Windows.Forms.Button
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents lblTituHuellas As System.Windows.Forms.Label
    Friend WithEvents pnlHuellas As System.Windows.Forms.Panel

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    Friend WithEvents ImgListBotons As System.Windows.Forms.ImageList
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim System_Resources_ResourceManager As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(MxFr_Enrolamiento))
        Me.lblCodigo = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.lblNombre = New System.Windows.Forms.Label
        Me.LblRut = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.btnEliminar = New System.Windows.Forms.Button
        Me.Label4 = New System.Windows.Forms.Label
        Me.btnCapturar = New System.Windows.Forms.Button
        Me.lblAccionDedo = New System.Windows.Forms.Label
        Me.pbManos = New System.Windows.Forms.PictureBox
        Me.ToolTipDedos = New System.Windows.Forms.Label
        Me.Label9 = New System.Windows.Forms.Label
        Me.btnGrabar = New System.Windows.Forms.Button
        Me.btnCancelar = New System.Windows.Forms.Button
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.Label5 = New System.Windows.Forms.Label
        Me.pnlHuellas = New System.Windows.Forms.Panel
        Me.lblTituHuellas = New System.Windows.Forms.Label
        Me.ImgListBotons = New System.Windows.Forms.ImageList(Me.components)
        Me.Panel1.SuspendLayout()
        Me.pnlHuellas.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblCodigo
        '
        Me.lblCodigo.BackColor = System.Drawing.Color.Transparent
        Me.lblCodigo.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCodigo.Location = New System.Drawing.Point(280, 24)
        Me.lblCodigo.Name = "lblCodigo"
        Me.lblCodigo.Size = New System.Drawing.Size(216, 16)
        Me.lblCodigo.TabIndex = 5
        Me.lblCodigo.Text = "1234567890"
        '
        'Label3
        '
        Me.Label3.BackColor = System.Drawing.Color.Transparent
        Me.Label3.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(232, 24)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(48, 16)
        Me.Label3.TabIndex = 4
        Me.Label3.Text = "Codigo:"
        '
        'lblNombre
        '
        Me.lblNombre.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblNombre.Location = New System.Drawing.Point(56, 48)
        Me.lblNombre.Name = "lblNombre"
        Me.lblNombre.Size = New System.Drawing.Size(432, 16)
        Me.lblNombre.TabIndex = 3
        Me.lblNombre.Text = "Juan Pérez Soto"
        '
        'LblRut
        '
        Me.LblRut.BackColor = System.Drawing.Color.Transparent
        Me.LblRut.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblRut.Location = New System.Drawing.Point(56, 24)
        Me.LblRut.Name = "LblRut"
        Me.LblRut.Size = New System.Drawing.Size(112, 16)
        Me.LblRut.TabIndex = 2
        Me.LblRut.Text = "11.111.111-1"
        '
        'Label2
        '
        Me.Label2.BackColor = System.Drawing.Color.Transparent
        Me.Label2.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(0, 24)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(56, 23)
        Me.Label2.TabIndex = 1
        Me.Label2.Text = "R.U.T      :"
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.Color.Transparent
        Me.Label1.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(0, 48)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(56, 16)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Nombre:"
        '
        'btnEliminar
        '
        Me.btnEliminar.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnEliminar.Image = CType(System_Resources_ResourceManager.GetObject("btnEliminar.Image"), System.Drawing.Image)
        Me.btnEliminar.Location = New System.Drawing.Point(368, 144)
        Me.btnEliminar.Name = "btnEliminar"
        Me.btnEliminar.Size = New System.Drawing.Size(136, 43)
        Me.btnEliminar.TabIndex = 2
        Me.btnEliminar.Visible = False
        '
        'Label4
        '
        Me.Label4.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(8, 24)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(352, 16)
        Me.Label4.TabIndex = 5
        Me.Label4.Text = "Seleccione dedo a capturar o eliminar realizando un click sobre él."
        '
        'btnCapturar
        '
        Me.btnCapturar.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnCapturar.Image = CType(System_Resources_ResourceManager.GetObject("btnCapturar.Image"), System.Drawing.Image)
        Me.btnCapturar.Location = New System.Drawing.Point(368, 88)
        Me.btnCapturar.Name = "btnCapturar"
        Me.btnCapturar.Size = New System.Drawing.Size(136, 43)
        Me.btnCapturar.TabIndex = 1
        Me.btnCapturar.Visible = False
        '
        'lblAccionDedo
        '
        Me.lblAccionDedo.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblAccionDedo.Location = New System.Drawing.Point(368, 40)
        Me.lblAccionDedo.Name = "lblAccionDedo"
        Me.lblAccionDedo.Size = New System.Drawing.Size(128, 48)
        Me.lblAccionDedo.TabIndex = 2
        Me.lblAccionDedo.Text = "Seleccione Acción sobre Dedo "
        Me.lblAccionDedo.Visible = False
        '
        'pbManos
        '
        Me.pbManos.BackColor = System.Drawing.Color.White
        Me.pbManos.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pbManos.Image = CType(System_Resources_ResourceManager.GetObject("pbManos.Image"), System.Drawing.Image)
        Me.pbManos.Location = New System.Drawing.Point(8, 48)
        Me.pbManos.Name = "pbManos"
        Me.pbManos.Size = New System.Drawing.Size(352, 208)
        Me.pbManos.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.pbManos.TabIndex = 0
        Me.pbManos.TabStop = False
        '
        'ToolTipDedos
        '
        Me.ToolTipDedos.AutoSize = True
        Me.ToolTipDedos.BackColor = System.Drawing.Color.Transparent
        Me.ToolTipDedos.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.ToolTipDedos.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ToolTipDedos.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ToolTipDedos.Location = New System.Drawing.Point(296, 392)
        Me.ToolTipDedos.Name = "ToolTipDedos"
        Me.ToolTipDedos.Size = New System.Drawing.Size(83, 20)
        Me.ToolTipDedos.TabIndex = 2
        Me.ToolTipDedos.Text = "ToolTipDedos"
        Me.ToolTipDedos.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.ToolTipDedos.Visible = False
        '
        'Label9
        '
        Me.Label9.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Label9.Location = New System.Drawing.Point(224, 432)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(88, 16)
        Me.Label9.TabIndex = 3
        Me.Label9.Text = "Label9"
        Me.Label9.Visible = False
        '
        'btnGrabar
        '
        Me.btnGrabar.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnGrabar.Image = CType(System_Resources_ResourceManager.GetObject("btnGrabar.Image"), System.Drawing.Image)
        Me.btnGrabar.Location = New System.Drawing.Point(72, 408)
        Me.btnGrabar.Name = "btnGrabar"
        Me.btnGrabar.Size = New System.Drawing.Size(136, 43)
        Me.btnGrabar.TabIndex = 3
        '
        'btnCancelar
        '
        Me.btnCancelar.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnCancelar.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancelar.Image = CType(System_Resources_ResourceManager.GetObject("btnCancelar.Image"), System.Drawing.Image)
        Me.btnCancelar.Location = New System.Drawing.Point(336, 408)
        Me.btnCancelar.Name = "btnCancelar"
        Me.btnCancelar.Size = New System.Drawing.Size(136, 43)
        Me.btnCancelar.TabIndex = 4
        '
        'Panel1
        '
        Me.Panel1.BackColor = System.Drawing.Color.Transparent
        Me.Panel1.Controls.Add(Me.Label5)
        Me.Panel1.Controls.Add(Me.Label2)
        Me.Panel1.Controls.Add(Me.LblRut)
        Me.Panel1.Controls.Add(Me.Label3)
        Me.Panel1.Controls.Add(Me.lblCodigo)
        Me.Panel1.Controls.Add(Me.Label1)
        Me.Panel1.Controls.Add(Me.lblNombre)
        Me.Panel1.Location = New System.Drawing.Point(24, 24)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(512, 72)
        Me.Panel1.TabIndex = 6
        '
        'Label5
        '
        Me.Label5.BackColor = System.Drawing.Color.Transparent
        Me.Label5.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(0, 0)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(184, 16)
        Me.Label5.TabIndex = 5
        Me.Label5.Text = "Datos Personales"
        '
        'pnlHuellas
        '
        Me.pnlHuellas.BackColor = System.Drawing.Color.Transparent
        Me.pnlHuellas.Controls.Add(Me.lblTituHuellas)
        Me.pnlHuellas.Controls.Add(Me.Label4)
        Me.pnlHuellas.Controls.Add(Me.pbManos)
        Me.pnlHuellas.Controls.Add(Me.lblAccionDedo)
        Me.pnlHuellas.Controls.Add(Me.btnCapturar)
        Me.pnlHuellas.Controls.Add(Me.btnEliminar)
        Me.pnlHuellas.Location = New System.Drawing.Point(24, 128)
        Me.pnlHuellas.Name = "pnlHuellas"
        Me.pnlHuellas.Size = New System.Drawing.Size(512, 264)
        Me.pnlHuellas.TabIndex = 7
        '
        'lblTituHuellas
        '
        Me.lblTituHuellas.BackColor = System.Drawing.Color.Transparent
        Me.lblTituHuellas.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTituHuellas.Location = New System.Drawing.Point(8, 8)
        Me.lblTituHuellas.Name = "lblTituHuellas"
        Me.lblTituHuellas.Size = New System.Drawing.Size(184, 16)
        Me.lblTituHuellas.TabIndex = 6
        Me.lblTituHuellas.Text = "Huellas"
        '
        'ImgListBotons
        '
        Me.ImgListBotons.ImageSize = New System.Drawing.Size(136, 43)
        Me.ImgListBotons.ImageStream = CType(System_Resources_ResourceManager.GetObject("ImgListBotons.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImgListBotons.TransparentColor = System.Drawing.Color.Transparent
        '
        'MxFr_Enrolamiento
        '
        Me.AcceptButton = Me.btnGrabar
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.BackgroundImage = CType(System_Resources_ResourceManager.GetObject("$this.BackgroundImage"), System.Drawing.Image)
        Me.CancelButton = Me.btnCancelar
        Me.ClientSize = New System.Drawing.Size(560, 454)
        Me.Controls.Add(Me.ToolTipDedos)
        Me.Controls.Add(Me.pnlHuellas)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.btnCancelar)
        Me.Controls.Add(Me.btnGrabar)
        Me.Controls.Add(Me.Label9)
        Me.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Icon = CType(System_Resources_ResourceManager.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Name = "MxFr_Enrolamiento"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Enrolamiento de Personas"
        Me.Panel1.ResumeLayout(False)
        Me.pnlHuellas.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
