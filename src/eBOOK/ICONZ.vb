Namespace eBook

    ''' <summary>
    ''' Captions of the book layout fields.
    ''' </summary>
    Public Class ICONZ
        ''' <summary>
        ''' Each caption is a Const, so an assembly that uses one copies the value when it is built;
        ''' a changed caption reaches it only after that assembly is rebuilt.
        ''' </summary>
        Public Const _NOMBRE As String = "Nombre"
        Public Const _APELLIDO As String = "Apellido"
        Public Const _FECHA As String = "Fecha"
        Public Const _DESTINO As String = "Destino"
        ''' <summary>
        ''' Unlike the other captions, this is a message prefix that ends in a colon and a space, so
        ''' the text appended after it reads as the detail of the error.
        ''' </summary>
        Public Const _ERROR_LEYENDO As String = "Error leyendo la estructura: "
        Public Const _ASOCIACIONES As String = "Asociaciones"
        Public Const _FEC_VENCIMIENTO As String = "Fecha de Vencimiento"
        Public Const _MONTO_FONARPE1 As String = "Monto Fonarpe 1"
        Public Const _MONTO_FONARPE2 As String = "Monto Fonarpe 2"
        Public Const _LUNES As String = "Lunes"
        ''' <summary>
        ''' The caption is only Enunciado; the suffix in the name does not show in the text, and the
        ''' constants below with such suffixes work the same way.
        ''' </summary>
        Public Const _ENUNCIADO_RH_HORA_DISP As String = "Enunciado"
        Public Const _TIPO_PROGRAMA As String = "Tipo de Programa"
        Public Const _ESTADO_OBJ As String = "Estado"
        ''' <summary>
        ''' Excepción, Institución and Código contain accented letters, so comparing them with
        ''' unaccented text, or saving them in a non-Unicode encoding, will not give a match.
        ''' </summary>
        Public Const _EXCEPCION As String = "Excepción"
        Public Const _IDIOMA_RH_IDIOMA_PROF As String = "Idioma"
        Public Const _HABLA_RH_IDIOMA_PROF As String = "Habla"
        Public Const _LEE_RH_IDIOMA_PROF As String = "Lee"
        Public Const _ESCRIBE_RH_IDIOMA_PROF As String = "Escribe"
        Public Const _COMPRENDE_RH_IDIOMA_PROF As String = "Comprende"
        Public Const _ID As String = "Id"
        Public Const _INSTITUCION As String = "Institución"
        Public Const _DOMICILIO_RH_INST_DOMICILIO As String = "Domicilio"
        Public Const _CODIGO As String = "Código"
        Public Const _DOC_IDENTIDAD As String = "Documento de Identidad"
        Public Const _MATERIAL_EST As String = "Material de Estudio"
        Public Const _CURSO_RH_MAT_CUR As String = "Curso"
        Public Const _EXPEDIENTE_RH_MAT_EXP As String = "Expediente"
    End Class

End Namespace
