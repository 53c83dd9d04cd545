' Identifies a captured fingerprint by comparing it with every stored template, either the cached
' table Mx_Def_Generales.Huellas or the live MX03_HUELLA rows. Scores are summed per
' "person,finger" key, and the person behind the best total is returned, or 0 when nothing
' matched. Ejecucion_Algoritmos then loads parameters, shift assignment, shift data and the last
' event record into the form's fields, and hands off to AlgPresencia, AlgCompletos or
' AlgIncompleto. The rest are tray-menu handlers for password marking, enrolment, forced
' synchronisation, the daily marks window, database repair and exit. The matcher oReconocimiento
' must receive the searched template through TemplateBuscado before any IdentificaTemplates call.
Option Strict Off
Option Explicit On

#If CONFIG <> "tmp" Then
Imports ADODB
Imports System.Math
Imports System.Collections
Imports MxStdBioSign.MxCL_ConfXML
Imports OleDb
Imports System.Net.Sockets
Imports System.Threading
#End If
Partial Public Class MxFr_Display3
    Inherits System.Windows.Forms.Form

#Region "Objetos y Variables "
    ''' <summary>
    ''' These five objects are rebuilt on every Ejecucion_Algoritmos call over the connection it
    ''' receives, so they always describe the most recent marking.
    ''' </summary>
    Private objEvento As MxCl_EvntNoAsign
    Protected objpara As MxCl_Parametro
    Private objAsigna As MxCl_AsignacionTurnos
    Private objturno As MxCl_Turno
    Private ObjConfXML As MxStdBioSign.MxCL_ConfXML

    ''' <summary>
    ''' Stateful matcher: TemplateBuscado fixes the probe and tolerance, and each later
    ''' IdentificaTemplates call compares one candidate against that probe.
    ''' </summary>
    Protected oReconocimiento As PrilaVia.Reconocimiento
    ''' <summary>
    ''' Set only while the password-marking dialog exists: mnuMarcacionClave_Click uses it as its
    ''' guard, Muestrate closes it, and the Finally block resets it to Nothing.
    ''' </summary>
    Private obx_FrmMarcacion As MxFr_MarcacionClave

    Private RegAsig As String
    Private FechasHoras As DateTime
    Private FechaHoraActivado As DateTime
    Private IdPersona As Double
    ''' <summary>
    ''' Id of the shift assignment (mx10_ID) found for the current marking; it is forced to 0 when
    ''' that assignment already has a closed event record.
    ''' </summary>
    Private TA As Double
    ''' <summary>
    ''' Set to True by both exit handlers just before Me.Close.
    ''' </summary>
    Protected Salir As Boolean
    ''' <summary>
    ''' True only while Mx_Enrolar.Enrolar runs from the enrolment menu.
    ''' </summary>
    Protected enRolando As Boolean

    ''' <summary>
    ''' Guards the daily-marks window: it is created only while this is False, and the flag becomes
    ''' True once it is shown.
    ''' </summary>
    Public bMarcaActiva As Boolean

    Friend WithEvents tmrIngreso As System.Windows.Forms.Timer
    Friend WithEvents LblMensaje As System.Windows.Forms.Label
    Friend WithEvents lblHora As System.Windows.Forms.Label
    Friend WithEvents lblPersona As System.Windows.Forms.Label
    Friend WithEvents lblTurno As System.Windows.Forms.Label
    Friend WithEvents Gr As AxGrFingerXLib.AxGrFingerXCtrl
    Friend WithEvents Ico_Actualizacion As System.Windows.Forms.NotifyIcon
#End Region

#Region "Métodos Reconocimiento "
    ''' <summary>
    ''' Scores are accumulated per finger entry rather than per person, so two fingers of one person
    ''' never combine. When totals tie, the entry later in the SortedList's key order wins because
    ''' of the &lt;= test. Example: "7,2" with 40+50=90 against "9,1" with 90 returns person 9.
    ''' </summary>
    Private Function Existe_Huella_MEM(ByVal Template As PrilaVia.Definiciones_Generales.TTemplate) As Long
        Dim existe As Boolean
        Dim Linea As DataRow
        Dim ObjPuntaje As MxCl_PuntajeHuella
        Dim PuntajeRecon As Long
        ' The incoming template goes to the matcher as the probe, and the parameter variable is
        ' then reused as scratch for each candidate.
        Dim TemplateAux As PrilaVia.Definiciones_Generales.TTemplate = Template


        Dim arrRecon As New SortedList
        Dim PuntajeTotal As Double = 0
        Dim IDPers As Long = 0

        Dim ConfXML As New MxStdBioSign.MxCL_ConfXML(Mx_Def_Generales.FileConf)
        Dim tiempoTotal As Double = 0
        Dim TiempoiniRecon As DateTime
        Dim TiempofinRecon As DateTime
        Dim tiempoparcial As TimeSpan
        Dim milli As Integer

        ' Shared flag, True for the duration of the scan of the in-memory table and reset before
        ' the result is logged.
        Mx_Def_Generales.LeyendoHuellas = True

        'Instanciacion de Objetos
        TiempoiniRecon = Now

        ConfXML.EscribirLog(Mx_Def_Generales.DirLog, "------------------------------------------------------", 1)
        ConfXML.EscribirLog(Mx_Def_Generales.DirLog, "Fecha Hora Servidor: " & Mx_Def_Generales.FechaHoraReal, 1)
        ConfXML.EscribirLog(Mx_Def_Generales.DirLog, "Se inicia el reconocimiento en la Memoria.", 1)

        'Ajusto tolerancia de reconocimiento
        oReconocimiento.TemplateBuscado(TemplateAux, Mx_Def_Generales.Tolerancia)

        ' Reassigning a ByVal parameter never touches the caller's variable, so this only creates
        ' the holder that each row's bytes are loaded into.
        Template = New PrilaVia.Definiciones_Generales.TTemplate

        For Each Linea In Mx_Def_Generales.Huellas.Rows
            ' Size must follow each row's byte length, because stored templates differ in size.
            Template.tpt = Linea.Item("MX03_HUELLA") : Template.Size = Template.tpt.Length
            ' PuntajeRecon is read afterwards as this candidate's score and is only used when
            ' existe is True.
            existe = oReconocimiento.IdentificaTemplates(Template, PuntajeRecon)
            If existe Then
                ' The key joins the person id and finger id, so several stored samples of one
                ' finger add up. Example: three samples of person 12, finger 3, scoring 30, 35 and
                ' 40 give one entry with PuntajeAcumulado 105 and NumEncuentro 3.
                If Not arrRecon.Contains(Linea.Item("MX01_ID") & "," & Linea.Item("MX03_IDDEDO")) Then
                    ObjPuntaje = New MxCl_PuntajeHuella
                    ObjPuntaje.IdPersona = Linea.Item("MX01_ID")
                    ObjPuntaje.IdDedo = Linea.Item("MX03_IDDEDO")
                    ObjPuntaje.PuntajeAcumulado = PuntajeRecon
                    ObjPuntaje.NumEncuentro = 1
                    'Ingreso de Nuevo Objeto 
                    ConfXML.EscribirLog(Mx_Def_Generales.DirLog, "Reconocio Persona ID: " & Linea.Item("MX01_ID") & ", Dedo:" & Linea.Item("MX03_IDDEDO") & ", Num. Encuentro:" & ObjPuntaje.NumEncuentro & ", Puntaje: " & PuntajeRecon, 1)
                    arrRecon.Add(Linea.Item("MX01_ID") & "," & Linea.Item("MX03_IDDEDO"), ObjPuntaje)
                Else
                    ObjPuntaje = arrRecon(Linea.Item("MX01_ID") & "," & Linea.Item("MX03_IDDEDO")) 'carga puntaje de persona
                    ObjPuntaje.PuntajeAcumulado += PuntajeRecon
                    ObjPuntaje.NumEncuentro += 1
                    ConfXML.EscribirLog(Mx_Def_Generales.DirLog, "Reconocio Persona ID: " & Linea.Item("MX01_ID") & ", Dedo:" & Linea.Item("MX03_IDDEDO") & ", Num. Encuentro:" & ObjPuntaje.NumEncuentro & ", Puntaje: " & PuntajeRecon, 1)
                End If
            End If
        Next

        'Fin de proceso  
        TiempofinRecon = Now
        tiempoparcial = TiempofinRecon.Subtract(TiempoiniRecon)
        ' With Option Strict Off the Double milliseconds are rounded into an Integer, and
        ' tiempoTotal, which starts at 0, then equals that value.
        milli = tiempoparcial.TotalMilliseconds
        tiempoTotal += milli
        ConfXML.EscribirLog(Mx_Def_Generales.DirLog, "Tiempo Reconocimiento: " & tiempoTotal & "ms , en un Universo de: " & Mx_Def_Generales.Huellas.Rows.Count & " huellas", 1)

        ' Picks the entry with the highest accumulated score. Because PuntajeTotal starts at 0, an
        ' entry whose total is 0 can still be chosen.
        For Each ObjPuntaje In arrRecon.GetValueList
            If PuntajeTotal <= ObjPuntaje.PuntajeAcumulado Then
                PuntajeTotal = ObjPuntaje.PuntajeAcumulado
                IDPers = ObjPuntaje.IdPersona
            End If
        Next

        arrRecon = Nothing
        Template = Nothing

        Mx_Def_Generales.LeyendoHuellas = False
        ' IDPers stays 0 when no entry was recorded, and callers read 0 as "not identified".
        If IDPers > 0 Then
            ConfXML.EscribirLog(Mx_Def_Generales.DirLog, "El resultado del Reconocimiento Fue la Persona ID: " & IDPers, 1)
            ConfXML.EscribirLog(Mx_Def_Generales.DirLog, "Con un puntaje total acumulado de: " & PuntajeTotal, 1)
        Else
            ConfXML.EscribirLog(Mx_Def_Generales.DirLog, "No fue posible identificar la huella en Memoria RAM.", 1)
        End If
        ConfXML = Nothing

        Return IDPers

    End Function

    ''' <summary>
    ''' Same matching and selection as Existe_Huella_MEM, but it streams MX03_HUELLA rows through an
    ''' OleDbDataReader on a connection the caller opens and owns. The reader is closed here; the
    ''' connection is left open.
    ''' </summary>
    Private Function Existe_Huella_BD(ByVal Template As PrilaVia.Definiciones_Generales.TTemplate, ByRef cnBaseAux As OleDbConnection) As Long
        Dim cmd As OleDbCommand
        Dim reader As OleDbDataReader
        Dim existe As Boolean
        Dim ObjPuntaje As MxCl_PuntajeHuella
        Dim PuntajeRecon As Long
        Dim TemplateAux As PrilaVia.Definiciones_Generales.TTemplate = Template

        'Reconocimiento
        Dim PuntajeTotal As Double = 0

        Dim ConfXML As MxStdBioSign.MxCL_ConfXML
        Dim tiempoTotal As Double = 0
        Dim TiempoiniRecon As DateTime
        Dim TiempofinRecon As DateTime
        Dim tiempoparcial As TimeSpan
        Dim milli As Integer

        Dim IDPers As Long = 0
        Dim contHuellas As Long = 0
        Dim arrRecon As New SortedList
        'Instanciacion de Objetos
        ConfXML = New MxStdBioSign.MxCL_ConfXML(Mx_Def_Generales.FileConf)
        TiempoiniRecon = Now

        ConfXML.EscribirLog(Mx_Def_Generales.DirLog, "------------------------------------------------------", 1)
        ConfXML.EscribirLog(Mx_Def_Generales.DirLog, "Fecha Hora Servidor: " & Mx_Def_Generales.FechaHoraReal, 1)
        ConfXML.EscribirLog(Mx_Def_Generales.DirLog, "Se inicia el reconocimiento en la base de datos.", 1)

        'Ajusto tolerancia de reconocimiento
        oReconocimiento.TemplateBuscado(TemplateAux, Mx_Def_Generales.Tolerancia)

        Dim SQL As String
        ' Only rows without a deletion date take part, so deleted templates can never be matched.
        SQL = " SELECT mx03_id,MX01_ID,MX03_HUELLA,MX03_IDDEDO   " & _
              "FROM   MX03_HUELLA                               " & _
              "WHERE  FECHAELIMINACION IS NULL                 "

        cmd = New OleDbCommand(SQL, cnBaseAux)
        reader = cmd.ExecuteReader
        Template = New PrilaVia.Definiciones_Generales.TTemplate

        While reader.Read
            Template.tpt = reader.Item("MX03_HUELLA") : Template.Size = Template.tpt.Length
            existe = oReconocimiento.IdentificaTemplates(Template, PuntajeRecon)

            ' Counts every row read, matched or not, so the log reports the size of the searched
            ' set; the memory version uses Rows.Count instead.
            contHuellas += 1
            If existe Then
                If Not arrRecon.Contains(reader.Item("MX01_ID") & "," & reader.Item("MX03_IDDEDO")) Then
                    ObjPuntaje = New MxCl_PuntajeHuella
                    ObjPuntaje.IdPersona = reader.Item("MX01_ID")
                    ObjPuntaje.IdDedo = reader.Item("MX03_IDDEDO")
                    ObjPuntaje.PuntajeAcumulado = PuntajeRecon
                    ObjPuntaje.NumEncuentro = 1
                    'Ingreso de Nuevo Objeto 
                    ConfXML.EscribirLog(Mx_Def_Generales.DirLog, "Reconocio Persona ID: " & reader.Item("MX01_ID") & ", Dedo:" & reader.Item("MX03_IDDEDO") & ", Num. Encuentro:" & ObjPuntaje.NumEncuentro & ", Puntaje: " & PuntajeRecon, 1)
                    arrRecon.Add(reader.Item("MX01_ID") & "," & reader.Item("MX03_IDDEDO"), ObjPuntaje)
                Else
                    ObjPuntaje = arrRecon(reader.Item("MX01_ID") & "," & reader.Item("MX03_IDDEDO")) 'carga puntaje de persona
                    ObjPuntaje.PuntajeAcumulado += PuntajeRecon
                    ObjPuntaje.NumEncuentro += 1
                    ConfXML.EscribirLog(Mx_Def_Generales.DirLog, "Reconocio Persona ID: " & reader.Item("MX01_ID") & ", Dedo:" & reader.Item("MX03_IDDEDO") & ", Num. Encuentro:" & ObjPuntaje.NumEncuentro & ", Puntaje: " & PuntajeRecon, 1)
                End If
            End If
        End While
        ' The reader is closed before the result is computed, which leaves the caller's connection
        ' free for further commands.
        reader.Close()
        cmd = Nothing

        'Fin de proceso  
        TiempofinRecon = Now
        tiempoparcial = TiempofinRecon.Subtract(TiempoiniRecon)
        milli = tiempoparcial.TotalMilliseconds
        tiempoTotal += milli
        ConfXML.EscribirLog(Mx_Def_Generales.DirLog, "Tiempo Reconocimiento: " & tiempoTotal & "ms , en un Universo de: " & contHuellas & " huellas", 1)

        For Each ObjPuntaje In arrRecon.GetValueList
            If PuntajeTotal <= ObjPuntaje.PuntajeAcumulado Then
                PuntajeTotal = ObjPuntaje.PuntajeAcumulado
                IDPers = ObjPuntaje.IdPersona
            End If
        Next
        arrRecon = Nothing
        Template = Nothing
        If IDPers > 0 Then
            ConfXML.EscribirLog(Mx_Def_Generales.DirLog, "El resultado del Reconocimiento Fue la Persona ID: " & IDPers, 1)
            ConfXML.EscribirLog(Mx_Def_Generales.DirLog, "Con un puntaje total acumulado de: " & PuntajeTotal, 1)
        Else
            ConfXML.EscribirLog(Mx_Def_Generales.DirLog, "No fue posible identificar la huella en la Base de Datos.", 1)
        End If
        ConfXML = Nothing
        reader = Nothing
        Return IDPers
    End Function

    ''' <summary>
    ''' Stamps the last-use date on every fingerprint row of the given person. Any failure is logged
    ''' and swallowed, so the marking flow continues.
    ''' </summary>
    Private Sub ActualizaFHUsoHUella(ByVal IDPersonaAux As Long, ByRef cnBaseAux As OleDbConnection)
        Dim cmd As OleDbCommand
        Dim Hoy As DateTime
        Dim SQL As String = ""

        ' OleDb placeholders are positional, so the Parameters.Add calls must stay in the same
        ' order as the ? marks; the parameter names are ignored.
        SQL = " Update MX03_HUELLA " & _
              " Set MX03_FHUSOHUELLA=?" & _
              " Where MX01_ID= ?"
        Try
            cmd = New OleDbCommand(SQL, cnBaseAux)
            Hoy = Mx_Def_Generales.FechaHoraReal()
            ' The date is sent as text in dd/MM/yyyy HH:mm:ss form rather than as a DateTime
            ' value.
            cmd.Parameters.Add("MX03_FHUSOHUELLA", Format(Hoy, ("dd/MM/yyyy HH:mm:ss")))
            cmd.Parameters.Add("MX01_ID", IDPersonaAux)
            cmd.ExecuteNonQuery()
            cmd = Nothing
        Catch ex As Exception
            Dim ConfXML As New MxStdBioSign.MxCL_ConfXML(Mx_Def_Generales.FileConf)
            ConfXML.EscribirLog(Mx_Def_Generales.DirLog, "-", 1)
            ConfXML.EscribirLog(Mx_Def_Generales.DirLog, "Error al registrar ultima fecha de uso de huellas", 1)
            ConfXML.EscribirLog(Mx_Def_Generales.DirLog, "Error : " & ex.Message, 1)
            ConfXML = Nothing
        End Try
    End Sub

#End Region

#Region "Métodos generales"

    ''' <summary>
    ''' Shows Mx_Def_Generales.FechaHoraReal instead of the local clock, formatted with the current
    ''' culture.
    ''' </summary>
    Private Sub Actualizahoradisplay()
        Me.lblHora.Text = Mx_Def_Generales.FechaHoraReal.ToString
        Me.lblHora.Refresh()
    End Sub

    ''' <summary>
    ''' Order matters here. VeParametros must run first because LeeAsignacionTurnos takes
    ''' objpara.P5. The assignment must be read before the closed-record check. LeerTurno then uses
    ''' MX04_ID, which is 0 when the assignment was cleared.
    ''' </summary>
    Private Sub Ejecucion_Algoritmos(ByVal objEmpleado As MxCL_Personal, ByVal FechaHora As Date, ByRef cnbase As OleDb.OleDbConnection)
        Dim ConfXML As New MxStdBioSign.MxCL_ConfXML(Mx_Def_Generales.FileConf)
        Dim objReg As MxCl_RegEventos
        Dim Tabla As New DataTable
        FechasHoras = FechaHora

        Dim IdPersonal As Double = objEmpleado.IdPersonal

        objEvento = New MxCl_EvntNoAsign(cnbase)
        objpara = New MxCl_Parametro(cnbase)
        objAsigna = New MxCl_AsignacionTurnos(cnbase)
        objturno = New MxCl_Turno(cnbase)
        ObjConfXML = New MxStdBioSign.MxCL_ConfXML(Mx_Def_Generales.FileConf)

        ' The entry timer is switched off here and is not switched back on in this method.
        Me.tmrIngreso.Enabled = False

        ConfXML.EscribirLog(Mx_Def_Generales.DirLog, "Inicio Ejecuccion Algoritmo", 1)

        'Lee Parámetros generales
        objpara.VeParametros(IdPersonal)
        ConfXML.EscribirLog(Mx_Def_Generales.DirLog, "Lee asignaciòn de turno", 1)
        'Lee Asignación de Turnos
        objAsigna.LeeAsignacionTurnos(objpara.P5, IdPersonal, FechasHoras, 1)
        TA = objAsigna.mx10_ID

        ' Stays False when TA is 0, so the clearing step below is skipped for people with no
        ' assignment.
        Dim EnableCerrado As Boolean
        If TA <> 0 Then
            EnableCerrado = objAsigna.Busca_AsigTurno_RegEvento_Cerrado(TA)
        End If

        ConfXML.EscribirLog(Mx_Def_Generales.DirLog, "Turno Asignado: " & TA, 1)

        ' An assignment whose event record is already closed is wiped, so the algorithms that
        ' follow see the person as having no shift.
        If EnableCerrado = True Then
            TA = 0
            objAsigna.MX04_ID = 0
            objAsigna.mx10_ID = 0
            objAsigna.mx10_FH1 = Nothing
            objAsigna.mx10_FH2 = Nothing
            objAsigna.mx10_FH3 = Nothing
            objAsigna.mx10_FH4 = Nothing
            objAsigna.MX10_HRDISC = Nothing
        End If
        RegAsig = objpara.P4

        'Trae Codigo y descripcion de turno 
        objturno.LeerTurno(objAsigna.MX04_ID)

        'Lee Registro Eventos 
        objReg = New MxCl_RegEventos(cnbase)
        Tabla = objReg.Traer_ultimoReg(IdPersonal)

        ' Presencia = 1 always leads to AlgPresencia. Otherwise, no open record today leads to
        ' AlgCompletos, and an open record leads to AlgIncompleto with the fetched table.
        If Tabla.Rows.Count = 0 Then
            ConfXML.EscribirLog(Mx_Def_Generales.DirLog, "No se encontraron registros abiertos el dìa de hoy", 1)
            If objEmpleado.Presencia = 1 Then
                ConfXML.EscribirLog(Mx_Def_Generales.DirLog, "Se detecto que la persona marca Presencia", 1)
                AlgPresencia(objEmpleado, FechaHora, cnbase)
            Else
                'Si no hay registros abiertos
                AlgCompletos(objEmpleado, FechaHora, cnbase)
            End If
        Else
            If objEmpleado.Presencia = 1 Then
                ConfXML.EscribirLog(Mx_Def_Generales.DirLog, "Se detecto que la persona marca Presencia", 1)
                AlgPresencia(objEmpleado, FechaHora, cnbase)
            Else
                ConfXML.EscribirLog(Mx_Def_Generales.DirLog, "Se encontro un registro abierto el dìa de hoy", 1)
                'Si encontro un registro abierto
                AlgIncompleto(objEmpleado, FechaHora, cnbase, Tabla, objReg, 0)
            End If
        End If
        ConfXML = Nothing
    End Sub

    
    ''' <summary>
    ''' Closes any password dialog that is still open, then makes the form visible, topmost and
    ''' fully opaque, and restarts the clock timer.
    ''' </summary>
    Private Sub Muestrate()
        If Not IsNothing(obx_FrmMarcacion) Then
            obx_FrmMarcacion.Close()
            obx_FrmMarcacion.Dispose()
        End If
        Me.Visible = True
        Me.TimerHora.Enabled = True
        Actualizahoradisplay()
        Me.Opacity = 1

        TopMost = True
        Activate()
        Me.Refresh()

    End Sub

    ''' <summary>
    ''' Unlike Muestrate, it leaves Visible and the password dialog alone; it is used while that
    ''' dialog object still exists.
    ''' </summary>
    Private Sub Muestrate_ModoNormal()
        Me.TimerHora.Enabled = True
        Actualizahoradisplay()
        Me.Opacity = 1
        Activate()
        TopMost = True
    End Sub

    ''' <summary>
    ''' Hides the form through opacity and the taskbar flag rather than Visible, so it stays alive,
    ''' and clears the person and shift labels.
    ''' </summary>
    Public Sub Apagate()

        Me.Opacity = 0
        Me.ShowInTaskbar = False
        Me.lblTurno.Text = ""
        Me.lblPersona.Text = ""

        Call Retorna_MSG("ST")
    End Sub

    Private Sub DisplayLectura()
        switch_Paneles(Panel_Activo.Panel_Mensaje)
        Call Retorna_MSG("ST")
    End Sub

    ''' <summary>
    ''' Switches to the message panel before setting the text, so the message appears on the visible
    ''' panel.
    ''' </summary>
    Private Sub DisplayMensaje(ByVal Mensaje As String)
        switch_Paneles(Panel_Activo.Panel_Mensaje)
        Me.LblMensaje.Text = Mensaje
    End Sub

    Private Sub DisplayRegistro()
        switch_Paneles(Panel_Activo.Panel_Botones)
    End Sub

    ''' <summary>
    ''' Opens a dedicated connection for the password dialog. If the dialog returns a person,
    ''' fingerprint capture is stopped, the form is shown, the activation time is recorded,
    ''' TimerControlClave starts, and Bloque_Inicial runs with that person id. If a dialog object
    ''' already exists, it is only brought to the front.
    ''' </summary>
    Private Sub mnuMarcacionClave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuMarcacionClave.Click
        ' Reset first, so FlagMarcaRut is True only when the dialog actually returns a person.
        Mx_Def_Generales.FlagMarcaRut = False
        Call Apagate()
        Dim cn_BioSign As OleDbConnection
        If IsNothing(obx_FrmMarcacion) Then
            ' The connection is opened before the Try, so an Open failure happens before any
            ' dialog is created.
            cn_BioSign = New OleDbConnection(Mx_Def_Generales.strCon)
            cn_BioSign.Open()
            obx_FrmMarcacion = New MxFr_MarcacionClave
            Try
                obx_FrmMarcacion.cnx_SQL = cn_BioSign
                obx_FrmMarcacion.ShowDialog()
                If obx_FrmMarcacion.Id_Persona <> 0 Then
                    Mx_Def_Generales.FlagMarcaRut = True
                    oCaptura.SensorActivado = False
                    oCaptura.FinalizaCaptura()

                    Muestrate_ModoNormal()
                    ' Records when password mode was activated, using server-adjusted time.
                    FechaHoraActivado = Mx_Def_Generales.FechaHoraReal()

                    TimerControlClave.Enabled = True
                    TimerControlClave.Start()
                    Bloque_Inicial(cn_BioSign, Mx_Def_Generales.FlagMarcaRut, obx_FrmMarcacion.Id_Persona)

                End If
            Finally
                ' Runs whether or not a person was returned. It disposes both the connection and
                ' the dialog and resets the field, so the next click can open a fresh dialog.
                cn_BioSign.Dispose()
                cn_BioSign = Nothing
                obx_FrmMarcacion.Dispose()
                obx_FrmMarcacion = Nothing
            End Try
        Else
            obx_FrmMarcacion.TopMost = True
        End If
    End Sub
#End Region

#Region "Menú del ícono "
    
    ''' <summary>
    ''' Hides the tray icon first, then stops the flag timer, sets Salir and closes the form.
    ''' </summary>
    Private Sub mnitmSalir_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnitmSalir.Click
        If Ico_Actualizacion.Visible Then
            Ico_Actualizacion.Visible = False
        End If
        Salir = True
        Call ApagarTimerBandera()
        Gr.Finalize()
        Me.Close()
    End Sub

    Private Sub mnuSelecImpresora_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuSelecImpresora.Click
        Dim frmTickets As New MxFr_Tickets
        frmTickets.ShowDialog()
        frmTickets.Dispose()
        frmTickets = Nothing
    End Sub
    
    ''' <summary>
    ''' Does nothing while a synchronisation is already running. The periodic timer is stopped for
    ''' the duration, SHOWDIALOGSYNC is set to "1" only while the forced sync and FechasdeProceso
    ''' run, and the timer is turned back on afterwards.
    ''' </summary>
    Private Sub mnuForzeSin_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuForzeSin.Click
        Dim ConfXML As MxStdBioSign.MxCL_ConfXML

        If Not Mx_Def_Generales.FlagSincronizando Then
            Main.oProcesos.ApagarTimer()
            ConfXML = New MxStdBioSign.MxCL_ConfXML(Mx_Def_Generales.FileConf)
            ConfXML.GrabaValoresXML(Mx_Def_Generales.FileConf, "SHOWDIALOGSYNC", "1")
            Main.oProcesos.Sincronizar()
            Main.oProcesos.FechasdeProceso()
            ConfXML.GrabaValoresXML(Mx_Def_Generales.FileConf, "SHOWDIALOGSYNC", "0")
            Main.oProcesos.EncenderTimer()
        End If
    End Sub

    ''' <summary>
    ''' Capture is finished before Enrolar and restarted after it, with enRolando True in between. A
    ''' forced sync then follows, through the same guards as mnuForzeSin_Click.
    ''' </summary>
    Private Sub mnuEnrolamiento_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuEnrolamiento.Click
        Call ApagaTimerAccion()
        Call Reinicio_Form()

        Me.Opacity = 0
        Me.Visible = False
        enRolando = True
        oCaptura.FinalizaCaptura()
        Mx_Enrolar.Enrolar(Gr)
        oCaptura.InicializaCaptura()
        mnuForzeSin_Click(sender, e)
        enRolando = False
    End Sub
    
    ''' <summary>
    ''' Differs from mnitmSalir_Click: it stops the action timer and resets the form instead of
    ''' hiding the tray icon and stopping the flag timer.
    ''' </summary>
    Private Sub mnuSalir_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuSalir.Click
        Call ApagaTimerAccion()
        Call Reinicio_Form()
        Me.Opacity = 0
        Me.Visible = False
        Salir = True
        Gr.Finalize()
        Me.Close()
    End Sub

    Private Sub ni_Ok_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ni_Ok.Click
        Call Muestrate()
    End Sub

    Private Sub mnuAcerca_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuAcerca.Click
        Dim frmAcerca As New MxFr_AcercaDe
        frmAcerca.ShowDialog()
        frmAcerca.Dispose()
        frmAcerca = Nothing
    End Sub


#End Region

#Region "Marcaciones del Dia"
    'Rutina que muestra las marcaciones almacenadas en el Log del día
    Private Sub mnuMarcacionesDia_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuMarcacionesDia.Click
        ' Creates the window only while bMarcaActiva is False, passing this form to it. Any error
        ' is shown in a message box instead of being raised.
        Try
            If Me.bMarcaActiva = False Then
                Mx_Def_Generales.frm_Marcaciones = New MxFr_MarcacionesDiarias(Me)
                Mx_Def_Generales.frm_Marcaciones.Show()
                Me.bMarcaActiva = True
            End If
        Catch ex As Exception
            MessageBox.Show("Error: " & ex.Message.ToString, "BIOSIGN", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
#End Region


    ''' <summary>
    ''' Runs only when MxReparador.exe exists in DirWork. It first syncs, unless a sync is already
    ''' running, then launches the repairer. Unlike mnuForzeSin_Click, it does not call
    ''' FechasdeProceso.
    ''' </summary>
    Private Sub mnuRepararBD_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuRepararBD.Click
        Dim ConfXML As MxStdBioSign.MxCL_ConfXML
        If Mx_Def_Generales.Existe_Ejecutable(Mx_Def_Generales.DirWork, "MxReparador.exe") Then

            ConfXML = New MxStdBioSign.MxCL_ConfXML(Mx_Def_Generales.FileConf)
            ConfXML.EscribirLog(Mx_Def_Generales.DirLog, "Se procedera a sincronizar.", 1)
            If Not Mx_Def_Generales.FlagSincronizando Then
                Main.oProcesos.ApagarTimer()
                ConfXML.GrabaValoresXML(Mx_Def_Generales.FileConf, "SHOWDIALOGSYNC", "1")
                Main.oProcesos.Sincronizar()
                ConfXML.GrabaValoresXML(Mx_Def_Generales.FileConf, "SHOWDIALOGSYNC", "0")
                Main.oProcesos.EncenderTimer()
            End If

            ConfXML.EscribirLog(Mx_Def_Generales.DirLog, "Se procedera a ejecutar reparador.", 1)
            Mx_Def_Generales.Lanzar_AppReparadorBD("MxReparador", "MxClienteBioSign", "SECUENCIA")
        Else
            ConfXML = New MxStdBioSign.MxCL_ConfXML(Mx_Def_Generales.FileConf)
            ConfXML.EscribirLog(Mx_Def_Generales.DirLog, "Error, no se encuentra el ejecutable de reparacion de base de datos.", 1)
        End If
        ConfXML = Nothing
    End Sub

End Class
