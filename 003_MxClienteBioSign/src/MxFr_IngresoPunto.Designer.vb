<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MxFr_IngresoPunto
    Inherits System.Windows.Forms.Form

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents PanelMsg As System.Windows.Forms.Panel
    Friend WithEvents LabelTitulo As System.Windows.Forms.Label
    Friend WithEvents TextBoxPunto As System.Windows.Forms.TextBox
    Friend WithEvents btnAceptar As System.Windows.Forms.Button
    Friend WithEvents btnCancelar As System.Windows.Forms.Button
    Friend WithEvents PanelDatos As System.Windows.Forms.Panel
    Friend WithEvents LabelError As System.Windows.Forms.Label
    Friend WithEvents LabelConectado As System.Windows.Forms.Label
    Friend WithEvents LabelNumero As System.Windows.Forms.Label
    Friend WithEvents ImageListPaneles As System.Windows.Forms.ImageList
    Private WithEvents Gr As AxGrFingerXLib.AxGrFingerXCtrl

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(MxFr_IngresoPunto))
        Me.PanelMsg = New System.Windows.Forms.Panel
        Me.PanelDatos = New System.Windows.Forms.Panel
        Me.LabelError = New System.Windows.Forms.Label
        Me.LabelConectado = New System.Windows.Forms.Label
        Me.btnCancelar = New System.Windows.Forms.Button
        Me.btnAceptar = New System.Windows.Forms.Button
        Me.TextBoxPunto = New System.Windows.Forms.TextBox
        Me.LabelNumero = New System.Windows.Forms.Label
        Me.LabelTitulo = New System.Windows.Forms.Label
        Me.Gr = New AxGrFingerXLib.AxGrFingerXCtrl
        Me.ImageListPaneles = New System.Windows.Forms.ImageList(Me.components)
        Me.PanelDatos.SuspendLayout()
        CType(Me.Gr, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'PanelMsg
        '
        Me.PanelMsg.BackgroundImage = CType(resources.GetObject("PanelMsg.BackgroundImage"), System.Drawing.Image)
        Me.PanelMsg.Location = New System.Drawing.Point(0, 0)
        Me.PanelMsg.Name = "PanelMsg"
        Me.PanelMsg.Size = New System.Drawing.Size(328, 168)
        Me.PanelMsg.TabIndex = 0
        Me.PanelMsg.Visible = False
        '
        'PanelDatos
        '
        Me.PanelDatos.BackColor = System.Drawing.Color.White
        Me.PanelDatos.Controls.Add(Me.LabelError)
        Me.PanelDatos.Controls.Add(Me.LabelConectado)
        Me.PanelDatos.Controls.Add(Me.btnCancelar)
        Me.PanelDatos.Controls.Add(Me.btnAceptar)
        Me.PanelDatos.Controls.Add(Me.TextBoxPunto)
        Me.PanelDatos.Controls.Add(Me.LabelNumero)
        Me.PanelDatos.Controls.Add(Me.LabelTitulo)
        Me.PanelDatos.Controls.Add(Me.PanelMsg)
        Me.PanelDatos.Location = New System.Drawing.Point(0, 0)
        Me.PanelDatos.Name = "PanelDatos"
        Me.PanelDatos.Size = New System.Drawing.Size(330, 168)
        Me.PanelDatos.TabIndex = 1
        '
        'LabelError
        '
        Me.LabelError.BackColor = System.Drawing.Color.Transparent
        Me.LabelError.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelError.ForeColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(153, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.LabelError.Location = New System.Drawing.Point(8, 96)
        Me.LabelError.Name = "LabelError"
        Me.LabelError.Size = New System.Drawing.Size(296, 16)
        Me.LabelError.TabIndex = 12
        Me.LabelError.Text = "ERROR - EL PUNTO INVALIDO, REINTENTE"
        Me.LabelError.Visible = False
        '
        'LabelConectado
        '
        Me.LabelConectado.BackColor = System.Drawing.Color.Transparent
        Me.LabelConectado.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelConectado.Location = New System.Drawing.Point(8, 72)
        Me.LabelConectado.Name = "LabelConectado"
        Me.LabelConectado.Size = New System.Drawing.Size(272, 16)
        Me.LabelConectado.TabIndex = 11
        Me.LabelConectado.Text = "Lector de Huella Conectado Correctamente"
        '
        'btnCancelar
        '
        Me.btnCancelar.BackgroundImage = CType(resources.GetObject("btnCancelar.BackgroundImage"), System.Drawing.Image)
        Me.btnCancelar.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnCancelar.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancelar.Location = New System.Drawing.Point(184, 120)
        Me.btnCancelar.Name = "btnCancelar"
        Me.btnCancelar.Size = New System.Drawing.Size(80, 28)
        Me.btnCancelar.TabIndex = 10
        '
        'btnAceptar
        '
        Me.btnAceptar.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnAceptar.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnAceptar.Image = CType(resources.GetObject("btnAceptar.Image"), System.Drawing.Image)
        Me.btnAceptar.Location = New System.Drawing.Point(32, 120)
        Me.btnAceptar.Name = "btnAceptar"
        Me.btnAceptar.Size = New System.Drawing.Size(80, 28)
        Me.btnAceptar.TabIndex = 9
        '
        'TextBoxPunto
        '
        Me.TextBoxPunto.Location = New System.Drawing.Point(136, 38)
        Me.TextBoxPunto.MaxLength = 10
        Me.TextBoxPunto.Name = "TextBoxPunto"
        Me.TextBoxPunto.TabIndex = 8
        Me.TextBoxPunto.Text = ""
        '
        'LabelNumero
        '
        Me.LabelNumero.BackColor = System.Drawing.Color.Transparent
        Me.LabelNumero.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelNumero.Location = New System.Drawing.Point(8, 40)
        Me.LabelNumero.Name = "LabelNumero"
        Me.LabelNumero.Size = New System.Drawing.Size(128, 16)
        Me.LabelNumero.TabIndex = 7
        Me.LabelNumero.Text = "Número del Punto    :"
        '
        'LabelTitulo
        '
        Me.LabelTitulo.BackColor = System.Drawing.Color.Transparent
        Me.LabelTitulo.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelTitulo.Location = New System.Drawing.Point(8, 8)
        Me.LabelTitulo.Name = "LabelTitulo"
        Me.LabelTitulo.Size = New System.Drawing.Size(184, 16)
        Me.LabelTitulo.TabIndex = 6
        Me.LabelTitulo.Text = "Ingrese los Datos"
        '
        'Gr
        '
        Me.Gr.Enabled = True
        Me.Gr.Location = New System.Drawing.Point(8, 176)
        Me.Gr.Name = "Gr"
        Me.Gr.OcxState = CType(resources.GetObject("Gr.OcxState"), System.Windows.Forms.AxHost.State)
        Me.Gr.Size = New System.Drawing.Size(32, 32)
        Me.Gr.TabIndex = 13
        '
        'ImageListPaneles
        '
        Me.ImageListPaneles.ColorDepth = System.Windows.Forms.ColorDepth.Depth16Bit
        Me.ImageListPaneles.ImageSize = New System.Drawing.Size(256, 180)
        Me.ImageListPaneles.ImageStream = CType(resources.GetObject("ImageListPaneles.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageListPaneles.TransparentColor = System.Drawing.Color.Transparent
        '
        'MxFr_IngresoPunto
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(328, 166)
        Me.Controls.Add(Me.Gr)
        Me.Controls.Add(Me.PanelDatos)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "MxFr_IngresoPunto"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Inicio del Sistema"
        Me.TopMost = True
        Me.PanelDatos.ResumeLayout(False)
        CType(Me.Gr, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
End Class
