Imports MxStdBioSign.MxCL_IniSist

Module Mx_Enrolar

    Public Sub Enrolar(ByRef Gr As AxGrFingerXLib.AxGrFingerXCtrl)

        Dim IDPerfil As Long = 0
        Dim IDEmpleado As Long = 0
        Dim IDSucursal As Long = 0

        IDEmpleado = 0

        'Bucle para seguir enrolando hasta que el usuario salga

        'Preguntamos si es necesario ingresar a la aplicacion.
        Dim MFr As MxFr_Login = New MxFr_Login
        MFr.ShowDialog()
        IDPerfil = MFr.IDPerfil
        IDSucursal = MFr.IDSucursal
        MFr.Dispose()
        MFr = Nothing

        ' Loops only when the login returned both a nonzero profile and a nonzero branch.
        Do While Not IDPerfil = 0 And Not IDSucursal = 0

            'Buscamos al individuo
            Dim f As MxFr_BusquedaRut = New MxFr_BusquedaRut
            f.ShowDialog()
            IDEmpleado = f.IDEmpleado
            f.Dispose()
            f = Nothing
            ' Zero means the search form closed without finding anyone, so enrolment stops.
            If IDEmpleado = 0 Then : Exit Do : End If

            'Enrolamos la huella
            Dim M As MxFr_Enrolamiento = New MxFr_Enrolamiento
            ' The caller's fingerprint control is handed to the enrolment form.
            M.Gr = Gr
            M.idPersona = IDEmpleado
            M.ShowDialog()
            M.Dispose()
            M = Nothing
            If Not MsgBox("Desea seguir enrolando?", MsgBoxStyle.YesNo, "BioSign") = MsgBoxResult.Yes Then
                Exit Do 'Sino se sale
            End If


        Loop

    End Sub


End Module
