' Operation codes serialized under the older web service XML namespace.
Namespace wsZendaLor
<System.Xml.Serialization.XmlTypeAttribute( _
    Namespace:="http://tempuri.org/MxBioSign/wsZendaLor_30")> _
Public Enum Operaciones

    Inicio

    Transaccion = 1

    Consulta = 2

End Enum
End Namespace
