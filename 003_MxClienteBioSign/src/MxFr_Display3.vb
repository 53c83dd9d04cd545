Partial Public Class MxFr_Display3
    Inherits System.Windows.Forms.Form

#Region " Controls "

    Friend WithEvents lblmsghuella As System.Windows.Forms.Label

    ''' <summary>
    ''' These System.Timers timers raise Elapsed on a thread-pool thread unless
    ''' SynchronizingObject is set, so control updates must be marshalled.
    ''' </summary>
    Protected WithEvents TmrVerificaBandera As Timers.Timer
    Protected WithEvents TimerHora As Timers.Timer
    Private WithEvents TimerAccion As Timers.Timer
    Private WithEvents TimerControlClave As Timers.Timer
    Private WithEvents Timer_VentanaHuella As Timers.Timer

    Private WithEvents oCaptura As PrilaVia.Capturadora

    Private components As System.ComponentModel.IContainer
    Friend WithEvents lblNTurno, lblNPersona As System.Windows.Forms.Label
    ''' <summary>
    ''' pnlHuella covers the area beneath PnlBtn, and because it is added last to the form's
    ''' Controls it sits lowest in the z-order.
    ''' </summary>
    Friend WithEvents PnlBtn, pnlMsg, pnlHuella As System.Windows.Forms.Panel
    Friend WithEvents btnMarcacion As System.Windows.Forms.Button
    ''' <summary>
    ''' Only ni_Ok is set visible at start; ni_conexion alone uses CtmMenuError, whose single item
    ''' is Salir, while the others share MenuApp.
    ''' </summary>
    Friend WithEvents ni_Ok, ni_Error, ni_Licencia, ni_conexion, Ico_Sincro As System.Windows.Forms.NotifyIcon
    Friend WithEvents MenuApp, CtmMenuError As System.Windows.Forms.ContextMenu
    Friend WithEvents mnuMarcacionClave, mnuMarcacionesDia, mnuEnrolamiento, mnuRepararBD, mnuForzeSin, mnuSelecImpresora, mnuAcerca, mnuSalir, mnitmSalir As System.Windows.Forms.MenuItem
    Friend WithEvents ptbApagate, ptbMarcaClave, pbPrimera, PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents IconosBarraTareas, ImgLitBotones, ImgListPcs, ImgListBotons As System.Windows.Forms.ImageList

#End Region

    ''' <summary>
    ''' Builds the window, its timers (the form is their SynchronizingObject, so Elapsed runs on
    ''' its thread) and the reader's capture and recognition over Gr.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        InitializeComponent()
        TimerHora = New Timers.Timer(1000) With {.SynchronizingObject = Me}
        ' With AutoReset False, this timer and Timer_VentanaHuella fire once per Start, after 5 s
        ' and 3 s, whereas TimerHora and TimerControlClave repeat every second.
        TimerAccion = New Timers.Timer(5000) With {.SynchronizingObject = Me, .AutoReset = False}
        TimerControlClave = New Timers.Timer(1000) With {.SynchronizingObject = Me}
        Timer_VentanaHuella = New Timers.Timer(3000) With {.SynchronizingObject = Me, .AutoReset = False}
        ' No interval is passed here, so this timer keeps the default of 100 ms; lapso_VerBandera
        ' is set apart from its Interval.
        TmrVerificaBandera = New Timers.Timer With {.SynchronizingObject = Me}
        lapso_VerBandera = 2000
        ' Both objects take Gr, which InitializeComponent creates, so they must be built after
        ' that call.
        oCaptura = New PrilaVia.Capturadora(Gr)
        oReconocimiento = New PrilaVia.Reconocimiento(Gr)
    End Sub

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        ' components holds tmrIngreso, the notify icons and the image lists made in
        ' InitializeComponent, so disposing it releases them and removes the icons from the tray.
        If disposing AndAlso components IsNot Nothing Then components.Dispose()
        MyBase.Dispose(disposing)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(MxFr_Display3))
        Me.btnEntrada = New System.Windows.Forms.Button
        Me.BtnSalColacion = New System.Windows.Forms.Button
        Me.BtnEntColacion = New System.Windows.Forms.Button
        Me.BtnSalida = New System.Windows.Forms.Button
        Me.lblNTurno = New System.Windows.Forms.Label
        Me.lblPersona = New System.Windows.Forms.Label
        Me.tmrIngreso = New System.Windows.Forms.Timer(Me.components)
        Me.LblMensaje = New System.Windows.Forms.Label
        Me.PnlBtn = New System.Windows.Forms.Panel
        Me.lblHora = New System.Windows.Forms.Label
        Me.pnlMsg = New System.Windows.Forms.Panel
        Me.btnMarcacion = New System.Windows.Forms.Button
        Me.lblNPersona = New System.Windows.Forms.Label
        Me.lblTurno = New System.Windows.Forms.Label
        Me.ni_Ok = New System.Windows.Forms.NotifyIcon(Me.components)
        Me.MenuApp = New System.Windows.Forms.ContextMenu
        Me.mnuMarcacionClave = New System.Windows.Forms.MenuItem
        Me.mnuMarcacionesDia = New System.Windows.Forms.MenuItem
        Me.mnuEnrolamiento = New System.Windows.Forms.MenuItem
        Me.mnuRepararBD = New System.Windows.Forms.MenuItem
        Me.mnuForzeSin = New System.Windows.Forms.MenuItem
        Me.mnuSelecImpresora = New System.Windows.Forms.MenuItem
        Me.mnuAcerca = New System.Windows.Forms.MenuItem
        Me.mnuSalir = New System.Windows.Forms.MenuItem
        Me.ptbApagate = New System.Windows.Forms.PictureBox
        Me.IconosBarraTareas = New System.Windows.Forms.ImageList(Me.components)
        Me.ni_Error = New System.Windows.Forms.NotifyIcon(Me.components)
        Me.ni_Licencia = New System.Windows.Forms.NotifyIcon(Me.components)
        Me.ImgLitBotones = New System.Windows.Forms.ImageList(Me.components)
        Me.ImgListPcs = New System.Windows.Forms.ImageList(Me.components)
        Me.ni_conexion = New System.Windows.Forms.NotifyIcon(Me.components)
        Me.CtmMenuError = New System.Windows.Forms.ContextMenu
        Me.mnitmSalir = New System.Windows.Forms.MenuItem
        Me.ImgListBotons = New System.Windows.Forms.ImageList(Me.components)
        Me.Ico_Actualizacion = New System.Windows.Forms.NotifyIcon(Me.components)
        Me.Ico_Sincro = New System.Windows.Forms.NotifyIcon(Me.components)
        Me.Gr = New AxGrFingerXLib.AxGrFingerXCtrl
        Me.ptbMarcaClave = New System.Windows.Forms.PictureBox
        Me.pnlHuella = New System.Windows.Forms.Panel
        Me.pbPrimera = New System.Windows.Forms.PictureBox
        Me.lblmsghuella = New System.Windows.Forms.Label
        Me.PictureBox1 = New System.Windows.Forms.PictureBox
        Me.PnlBtn.SuspendLayout()
        Me.pnlMsg.SuspendLayout()
        CType(Me.Gr, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlHuella.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnEntrada
        '
        Me.btnEntrada.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnEntrada.Enabled = False
        Me.btnEntrada.Image = CType(resources.GetObject("btnEntrada.Image"), System.Drawing.Image)
        Me.btnEntrada.Location = New System.Drawing.Point(8, 8)
        Me.btnEntrada.Name = "btnEntrada"
        Me.btnEntrada.Size = New System.Drawing.Size(155, 155)
        Me.btnEntrada.TabIndex = 0
        '
        'BtnSalColacion
        '
        Me.BtnSalColacion.Cursor = System.Windows.Forms.Cursors.Hand
        Me.BtnSalColacion.Enabled = False
        Me.BtnSalColacion.Image = CType(resources.GetObject("BtnSalColacion.Image"), System.Drawing.Image)
        Me.BtnSalColacion.Location = New System.Drawing.Point(184, 8)
        Me.BtnSalColacion.Name = "BtnSalColacion"
        Me.BtnSalColacion.Size = New System.Drawing.Size(155, 155)
        Me.BtnSalColacion.TabIndex = 1
        '
        'BtnEntColacion
        '
        Me.BtnEntColacion.Cursor = System.Windows.Forms.Cursors.Hand
        Me.BtnEntColacion.Enabled = False
        Me.BtnEntColacion.Image = CType(resources.GetObject("BtnEntColacion.Image"), System.Drawing.Image)
        Me.BtnEntColacion.Location = New System.Drawing.Point(360, 8)
        Me.BtnEntColacion.Name = "BtnEntColacion"
        Me.BtnEntColacion.Size = New System.Drawing.Size(155, 155)
        Me.BtnEntColacion.TabIndex = 2
        '
        'BtnSalida
        '
        Me.BtnSalida.Cursor = System.Windows.Forms.Cursors.Hand
        Me.BtnSalida.Enabled = False
        Me.BtnSalida.Image = CType(resources.GetObject("BtnSalida.Image"), System.Drawing.Image)
        Me.BtnSalida.Location = New System.Drawing.Point(536, 8)
        Me.BtnSalida.Name = "BtnSalida"
        Me.BtnSalida.Size = New System.Drawing.Size(155, 155)
        Me.BtnSalida.TabIndex = 3
        '
        'lblNTurno
        '
        Me.lblNTurno.BackColor = System.Drawing.Color.Transparent
        Me.lblNTurno.Font = New System.Drawing.Font("Tahoma", 14.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblNTurno.Location = New System.Drawing.Point(32, 128)
        Me.lblNTurno.Name = "lblNTurno"
        Me.lblNTurno.Size = New System.Drawing.Size(104, 24)
        Me.lblNTurno.TabIndex = 4
        Me.lblNTurno.Text = "Turno:"
        '
        'lblPersona
        '
        Me.lblPersona.BackColor = System.Drawing.Color.Transparent
        Me.lblPersona.Font = New System.Drawing.Font("Tahoma", 14.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPersona.Location = New System.Drawing.Point(128, 102)
        Me.lblPersona.Name = "lblPersona"
        Me.lblPersona.Size = New System.Drawing.Size(648, 24)
        Me.lblPersona.TabIndex = 5
        Me.lblPersona.Text = "Nombre de Empleado"
        '
        'tmrIngreso
        '
        Me.tmrIngreso.Interval = 30000
        '
        'LblMensaje
        '
        Me.LblMensaje.Font = New System.Drawing.Font("Arial", 15.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblMensaje.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.LblMensaje.Location = New System.Drawing.Point(16, 24)
        Me.LblMensaje.Name = "LblMensaje"
        Me.LblMensaje.Size = New System.Drawing.Size(672, 136)
        Me.LblMensaje.TabIndex = 7
        Me.LblMensaje.Text = "ACA VA EL MENSAJE"
        Me.LblMensaje.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'PnlBtn
        '
        Me.PnlBtn.BackColor = System.Drawing.Color.Transparent
        Me.PnlBtn.Controls.Add(Me.btnEntrada)
        Me.PnlBtn.Controls.Add(Me.BtnSalColacion)
        Me.PnlBtn.Controls.Add(Me.BtnEntColacion)
        Me.PnlBtn.Controls.Add(Me.BtnSalida)
        Me.PnlBtn.Location = New System.Drawing.Point(48, 296)
        Me.PnlBtn.Name = "PnlBtn"
        Me.PnlBtn.Size = New System.Drawing.Size(704, 168)
        Me.PnlBtn.TabIndex = 9
        '
        'lblHora
        '
        Me.lblHora.BackColor = System.Drawing.Color.Transparent
        Me.lblHora.Font = New System.Drawing.Font("Tahoma", 36.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblHora.Location = New System.Drawing.Point(24, 176)
        Me.lblHora.Name = "lblHora"
        Me.lblHora.Size = New System.Drawing.Size(752, 88)
        Me.lblHora.TabIndex = 11
        Me.lblHora.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'pnlMsg
        '
        Me.pnlMsg.BackColor = System.Drawing.Color.Transparent
        Me.pnlMsg.Controls.Add(Me.btnMarcacion)
        Me.pnlMsg.Controls.Add(Me.LblMensaje)
        Me.pnlMsg.Location = New System.Drawing.Point(48, 472)
        Me.pnlMsg.Name = "pnlMsg"
        Me.pnlMsg.Size = New System.Drawing.Size(704, 168)
        Me.pnlMsg.TabIndex = 10
        '
        'btnMarcacion
        '
        Me.btnMarcacion.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnMarcacion.Image = CType(resources.GetObject("btnMarcacion.Image"), System.Drawing.Image)
        Me.btnMarcacion.Location = New System.Drawing.Point(264, 128)
        Me.btnMarcacion.Name = "btnMarcacion"
        Me.btnMarcacion.Size = New System.Drawing.Size(136, 32)
        Me.btnMarcacion.TabIndex = 8
        '
        'lblNPersona
        '
        Me.lblNPersona.BackColor = System.Drawing.Color.Transparent
        Me.lblNPersona.Font = New System.Drawing.Font("Tahoma", 14.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblNPersona.Location = New System.Drawing.Point(32, 102)
        Me.lblNPersona.Name = "lblNPersona"
        Me.lblNPersona.Size = New System.Drawing.Size(96, 24)
        Me.lblNPersona.TabIndex = 12
        Me.lblNPersona.Text = "Nombre:"
        '
        'lblTurno
        '
        Me.lblTurno.BackColor = System.Drawing.Color.Transparent
        Me.lblTurno.Font = New System.Drawing.Font("Tahoma", 14.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTurno.Location = New System.Drawing.Point(128, 130)
        Me.lblTurno.Name = "lblTurno"
        Me.lblTurno.Size = New System.Drawing.Size(648, 24)
        Me.lblTurno.TabIndex = 13
        Me.lblTurno.Text = "Nombre del Turno"
        '
        'ni_Ok
        '
        Me.ni_Ok.ContextMenu = Me.MenuApp
        Me.ni_Ok.Icon = CType(resources.GetObject("ni_Ok.Icon"), System.Drawing.Icon)
        Me.ni_Ok.Text = "BioSign"
        Me.ni_Ok.Visible = True
        '
        'MenuApp
        '
        Me.MenuApp.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuMarcacionClave, Me.mnuMarcacionesDia, Me.mnuEnrolamiento, Me.mnuRepararBD, Me.mnuForzeSin, Me.mnuSelecImpresora, Me.mnuAcerca, Me.mnuSalir})
        '
        'mnuMarcacionClave
        '
        Me.mnuMarcacionClave.Index = 0
        Me.mnuMarcacionClave.Text = "Marcacion con Clave"
        '
        'mnuMarcacionesDia
        '
        Me.mnuMarcacionesDia.Index = 1
        Me.mnuMarcacionesDia.Text = "Marcaciones Diarias"
        '
        'mnuEnrolamiento
        '
        Me.mnuEnrolamiento.Index = 2
        Me.mnuEnrolamiento.Text = "Enrolamiento"
        '
        'mnuRepararBD
        '
        Me.mnuRepararBD.Index = 3
        Me.mnuRepararBD.Text = "Reparar Base Datos"
        '
        'mnuForzeSin
        '
        Me.mnuForzeSin.Index = 4
        Me.mnuForzeSin.Text = "Forzar Sincronización"
        '
        'mnuSelecImpresora
        '
        Me.mnuSelecImpresora.Index = 5
        Me.mnuSelecImpresora.Text = "Tickets"
        '
        'mnuAcerca
        '
        Me.mnuAcerca.Index = 6
        Me.mnuAcerca.Text = "Acerca de..."
        '
        'mnuSalir
        '
        Me.mnuSalir.Index = 7
        Me.mnuSalir.Text = "Salir"
        '
        'ptbApagate
        '
        Me.ptbApagate.BackColor = System.Drawing.Color.Transparent
        Me.ptbApagate.Image = CType(resources.GetObject("ptbApagate.Image"), System.Drawing.Image)
        Me.ptbApagate.Location = New System.Drawing.Point(744, 24)
        Me.ptbApagate.Name = "ptbApagate"
        Me.ptbApagate.Size = New System.Drawing.Size(24, 32)
        Me.ptbApagate.TabIndex = 19
        Me.ptbApagate.TabStop = False
        '
        'IconosBarraTareas
        '
        Me.IconosBarraTareas.ImageSize = New System.Drawing.Size(16, 16)
        Me.IconosBarraTareas.TransparentColor = System.Drawing.Color.Transparent
        '
        'ni_Error
        '
        Me.ni_Error.ContextMenu = Me.MenuApp
        Me.ni_Error.Icon = CType(resources.GetObject("ni_Error.Icon"), System.Drawing.Icon)
        Me.ni_Error.Text = "Lector no conectado"
        '
        'ni_Licencia
        '
        Me.ni_Licencia.ContextMenu = Me.MenuApp
        Me.ni_Licencia.Icon = CType(resources.GetObject("ni_Licencia.Icon"), System.Drawing.Icon)
        Me.ni_Licencia.Text = "Licencia no Valida"
        '
        'ImgLitBotones
        '
        Me.ImgLitBotones.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
        Me.ImgLitBotones.ImageSize = New System.Drawing.Size(155, 155)
        Me.ImgLitBotones.TransparentColor = System.Drawing.Color.Transparent
        '
        'ImgListPcs
        '
        Me.ImgListPcs.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
        Me.ImgListPcs.ImageSize = New System.Drawing.Size(16, 16)
        Me.ImgListPcs.TransparentColor = System.Drawing.Color.Transparent
        '
        'ni_conexion
        '
        Me.ni_conexion.ContextMenu = Me.CtmMenuError
        Me.ni_conexion.Icon = CType(resources.GetObject("ni_conexion.Icon"), System.Drawing.Icon)
        Me.ni_conexion.Text = "BioSign Buscando Conexión"
        '
        'CtmMenuError
        '
        Me.CtmMenuError.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnitmSalir})
        '
        'mnitmSalir
        '
        Me.mnitmSalir.Index = 0
        Me.mnitmSalir.Text = "Salir"
        '
        'ImgListBotons
        '
        Me.ImgListBotons.ImageSize = New System.Drawing.Size(136, 43)
        Me.ImgListBotons.TransparentColor = System.Drawing.Color.Transparent
        '
        'Ico_Actualizacion
        '
        Me.Ico_Actualizacion.Text = "Actualización BioSign Disponible"
        Me.Ico_Actualizacion.Visible = True
        '
        'Ico_Sincro
        '
        Me.Ico_Sincro.ContextMenu = Me.MenuApp
        Me.Ico_Sincro.Icon = CType(resources.GetObject("Ico_Sincro.Icon"), System.Drawing.Icon)
        Me.Ico_Sincro.Text = "Sincronizando Base de Datos BioSign"
        '
        'Gr
        '
        Me.Gr.Enabled = True
        Me.Gr.Location = New System.Drawing.Point(48, 16)
        Me.Gr.Name = "Gr"
        Me.Gr.OcxState = CType(resources.GetObject("Gr.OcxState"), System.Windows.Forms.AxHost.State)
        Me.Gr.Size = New System.Drawing.Size(32, 32)
        Me.Gr.TabIndex = 20
        '
        'ptbMarcaClave
        '
        Me.ptbMarcaClave.BackColor = System.Drawing.Color.Transparent
        Me.ptbMarcaClave.Image = CType(resources.GetObject("ptbMarcaClave.Image"), System.Drawing.Image)
        Me.ptbMarcaClave.Location = New System.Drawing.Point(216, 40)
        Me.ptbMarcaClave.Name = "ptbMarcaClave"
        Me.ptbMarcaClave.Size = New System.Drawing.Size(136, 48)
        Me.ptbMarcaClave.TabIndex = 23
        Me.ptbMarcaClave.TabStop = False
        '
        'pnlHuella
        '
        Me.pnlHuella.BackColor = System.Drawing.Color.Transparent
        Me.pnlHuella.Controls.Add(Me.pbPrimera)
        Me.pnlHuella.Controls.Add(Me.lblmsghuella)
        Me.pnlHuella.Controls.Add(Me.PictureBox1)
        Me.pnlHuella.Location = New System.Drawing.Point(24, 280)
        Me.pnlHuella.Name = "pnlHuella"
        Me.pnlHuella.Size = New System.Drawing.Size(752, 208)
        Me.pnlHuella.TabIndex = 24
        '
        'pbPrimera
        '
        Me.pbPrimera.BackColor = System.Drawing.Color.Transparent
        Me.pbPrimera.Image = CType(resources.GetObject("pbPrimera.Image"), System.Drawing.Image)
        Me.pbPrimera.Location = New System.Drawing.Point(600, 4)
        Me.pbPrimera.Name = "pbPrimera"
        Me.pbPrimera.Size = New System.Drawing.Size(140, 194)
        Me.pbPrimera.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.pbPrimera.TabIndex = 2
        Me.pbPrimera.TabStop = False
        '
        'lblmsghuella
        '
        Me.lblmsghuella.Font = New System.Drawing.Font("Arial", 15.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblmsghuella.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.lblmsghuella.Location = New System.Drawing.Point(40, 32)
        Me.lblmsghuella.Name = "lblmsghuella"
        Me.lblmsghuella.Size = New System.Drawing.Size(544, 136)
        Me.lblmsghuella.TabIndex = 8
        Me.lblmsghuella.Text = "Ponga el dedo en el Lector"
        Me.lblmsghuella.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.Location = New System.Drawing.Point(592, 3)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(100, 216)
        Me.PictureBox1.TabIndex = 3
        Me.PictureBox1.TabStop = False
        '
        'MxFr_Display3
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.BackgroundImage = CType(resources.GetObject("$this.BackgroundImage"), System.Drawing.Image)
        Me.ClientSize = New System.Drawing.Size(810, 490)
        Me.ControlBox = False
        Me.Controls.Add(Me.ptbMarcaClave)
        Me.Controls.Add(Me.Gr)
        Me.Controls.Add(Me.ptbApagate)
        Me.Controls.Add(Me.lblTurno)
        Me.Controls.Add(Me.lblNPersona)
        Me.Controls.Add(Me.pnlMsg)
        Me.Controls.Add(Me.PnlBtn)
        Me.Controls.Add(Me.lblPersona)
        Me.Controls.Add(Me.lblNTurno)
        Me.Controls.Add(Me.lblHora)
        Me.Controls.Add(Me.pnlHuella)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "MxFr_Display3"
        Me.ShowInTaskbar = False
        Me.Text = "Display de Marcacion "
        Me.TopMost = True
        Me.PnlBtn.ResumeLayout(False)
        Me.pnlMsg.ResumeLayout(False)
        CType(Me.Gr, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlHuella.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
