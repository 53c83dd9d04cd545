Namespace MxStdBioSign

    ''' <summary>
    ''' Reads back a date sent as the one-row DataSet XML that the client's Fecha_Str writes. The
    ''' XML carries the sender's offset, so the date comes back in this machine's time zone.
    ''' </summary>
    Public Class MxCl_ZonaHoraria

        Public Shared Function AjustarValoresFechaHora(ByVal FechaXML As String) As DataSet
            Dim Datos As New DataSet
            Datos.ReadXml(New StringReader(FechaXML), XmlReadMode.ReadSchema)
            Return Datos
        End Function

        Public Shared Function DataSet_FechaHora(ByVal Datos As DataSet) As Date
            Return CDate(Datos.Tables(0).Rows(0).Item(0))
        End Function

    End Class

End Namespace
