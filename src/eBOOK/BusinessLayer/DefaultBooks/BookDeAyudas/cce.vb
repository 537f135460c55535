Namespace eBook.BusinessLayer.DefaultBooks.BookDeAyudas

    ''' <summary>
    ''' Names, captions and seed records of the foreign-trade (CCE) lookup books: states, localities,
    ''' municipalities and countries, keyed by the catalogue codes c_Estado, c_Localidad,
    ''' c_Municipio and c_Pais. Each seed list holds records separated by "|" with their parts
    ''' separated by ";", in the order of the book's fields. Only a few records: the official
    ''' catalogues are not part of the sources.
    ''' </summary>
    Public Class cce

        Public Const getVersionCreator As String = "5.2.0.0"
        Public Const getCharType As String = "caracter"
        Public Const getId As String = "{00000000}"

        Public Const getEstado As String = "Estados"
        Public Const getLocalidades As String = "Localidades"
        Public Const getMunicipio As String = "Municipios"
        Public Const getPais As String = "Paises"

        Public Const getCodigo As String = "c_Estado"
        Public Const getNombre As String = "c_Pais"
        Public Const getDescripcion As String = "Descripción"
        Public Const getDescripcionCampo As String = "Nombre del estado"
        Public Const getTituloCodigo As String = "Estado"
        Public Const getTituloNombre As String = "País"

        Public Const getCodigoEstado As String = "Clave del estado"
        Public Const getNombreEstado As String = "Clave del país del estado"
        Public Const getDescripcionEstado As String = "Nombre del estado"
        Public Const getAyudaEstado As String = "Lista de Estados"
        Public Const getListaEstado As String = "AGU;MEX;Aguascalientes|DIF;MEX;Ciudad de México|JAL;MEX;Jalisco|NLE;MEX;Nuevo León"

        Public Const getCodigoLocalidad As String = "c_Localidad"
        Public Const getCodigoLocalidades As String = "Clave de la localidad"
        Public Const getNombreLocalidades As String = "Clave del estado de la localidad"
        Public Const getDescripcionLocalidades As String = "Nombre de la localidad"
        Public Const getTituloCodigoLocalidad As String = "Localidad"
        Public Const getAyudaLocalidades As String = "Lista de Localidades"
        Public Const getListaLocalidades As String = "01;AGU;Aguascalientes|01;DIF;Ciudad de México|03;JAL;Guadalajara|07;NLE;Monterrey"

        Public Const getCodigoMunicipio As String = "c_Municipio"
        Public Const getCodigoMunicipios As String = "Clave del municipio"
        Public Const getNombreMunicipios As String = "Clave del estado del municipio"
        Public Const getDescripcionMunicipios As String = "Nombre del municipio"
        Public Const getTituloCodigoMunicipio As String = "Municipio"
        Public Const getAyudaMunicipio As String = "Lista de Municipios"
        Public Const getListaMunicipio As String = "001;AGU;Aguascalientes|010;DIF;Álvaro Obregón|039;JAL;Guadalajara|039;NLE;Monterrey"

        Public Const getAyudaPais As String = "Lista de Paises"
        Public Const getListaPais As String = "CAN;Canadá|MEX;México|USA;Estados Unidos (los)"

    End Class

End Namespace
