''' <summary>
''' Shows a modal capture dialog that makes the user give a set number of matching fingerprint
''' samples through the given sensor control, then copies them into an array. The second overload
''' does the same without an owner form. If the dialog did not end in a successful capture, the
''' function reaches its end without a Return, so the caller gets Nothing.
''' </summary>
Public Module Captura
    Public Function CapturaHuellas(ByVal NroHuellas As Long, ByRef FormOwner As System.Windows.Forms.Form, ByRef AxGrFinger As AxGrFingerXLib.AxGrFingerXCtrl) As Definiciones_Generales.HuellaDigital()
        Dim FormMuestra As New frmCaptura

        FormMuestra.AxGrFinger = AxGrFinger

        FormMuestra.CantidadMuestras = NroHuellas

        FormMuestra.ShowDialog(FormOwner)
        ' The results are read after Dispose, from the dialog's plain public fields.
        FormMuestra.Dispose()

        If FormMuestra.CapturaOk = True Then
            ' The upper bound is NroHuellas - 1, so 3 samples give indices 0 to 2.
            Dim Huellas(NroHuellas - 1) As Definiciones_Generales.HuellaDigital
            Dim nCnt As Long

            For nCnt = 0 To NroHuellas - 1
                ' The list keys are the counter values 1, 2, 3…, so sorted index 0 is the first
                ' accepted sample.
                Huellas(nCnt) = CType(FormMuestra.HuellasCapturadas.GetByIndex(nCnt), Definiciones_Generales.HuellaDigital)
            Next

            FormMuestra = Nothing
            'retorno los template
            Return Huellas
        Else
            'retorno nothing
        End If
    End Function

    Public Function CapturaHuellas(ByVal NroHuellas As Long, ByRef AxGrFinger As AxGrFingerXLib.AxGrFingerXCtrl) As Definiciones_Generales.HuellaDigital()
        Dim FormMuestra As New frmCaptura
        FormMuestra.AxGrFinger = AxGrFinger

        FormMuestra.CantidadMuestras = NroHuellas

        FormMuestra.ShowDialog()
        FormMuestra.Dispose()

        If FormMuestra.CapturaOk = True Then
            Dim Huellas(NroHuellas - 1) As Definiciones_Generales.HuellaDigital
            Dim nCnt As Long

            For nCnt = 0 To NroHuellas - 1
                Huellas(nCnt) = CType(FormMuestra.HuellasCapturadas.GetByIndex(nCnt), Definiciones_Generales.HuellaDigital)
            Next

            'retorno los template
            Return Huellas
        Else
            'retorno nothing
        End If
    End Function

End Module
