' Runs an enrollment session. A login dialog supplies a profile and a branch, then a loop
' repeatedly asks for a person by RUT and opens the fingerprint enrollment form for them, passing
' along the shared fingerprint control.
Imports MxStdBioSign.MxCL_IniSist

Module Mx_Enrolar

    Public Sub Enrolar(ByRef Gr As AxGrFingerXLib.AxGrFingerXCtrl)

        Dim IDPerfil As Long = 0
        Dim IDEmpleado As Long = 0
        Dim IDSucursal As Long = 0

        IDEmpleado = 0

        'Bucle para seguir enrolando hasta que el usuario salga

        'Preguntamos si es necesario ingresar a la aplicacion.
        Dim frmLogin As MxFr_Login = New MxFr_Login
        frmLogin.ShowDialog()
        IDPerfil = frmLogin.IDPerfil
        IDSucursal = frmLogin.IDSucursal
        frmLogin.Dispose()
        frmLogin = Nothing

        ' Entered only when login returned a nonzero profile and branch. Neither changes inside
        ' the loop, so it ends only through Exit Do.
        Do While Not IDPerfil = 0 And Not IDSucursal = 0

            'Buscamos al individuo
            Dim frmBusqueda As MxFr_BusquedaRut = New MxFr_BusquedaRut
            frmBusqueda.ShowDialog()
            IDEmpleado = frmBusqueda.IDEmpleado
            frmBusqueda.Dispose()
            frmBusqueda = Nothing
            ' An IDEmpleado of 0 means the search was cancelled or closed without a match.
            If IDEmpleado = 0 Then : Exit Do : End If

            'Enrolamos la huella
            Dim frmEnrolamiento As MxFr_Enrolamiento = New MxFr_Enrolamiento
            frmEnrolamiento.Gr = Gr
            frmEnrolamiento.idPersona = IDEmpleado
            frmEnrolamiento.ShowDialog()
            frmEnrolamiento.Dispose()
            frmEnrolamiento = Nothing
            If Not MsgBox("Desea seguir enrolando?", MsgBoxStyle.YesNo, "BioSign") = MsgBoxResult.Yes Then
                Exit Do 'Sino se sale
            End If


        Loop

    End Sub


End Module
