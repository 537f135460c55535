Namespace eBook.BusinessLayer.DefaultBooks.BookDeAyudas

    ''' <summary>
    ''' Seed data of the postal codes and neighbourhoods (colonias) lookup books; a few records,
    ''' since the official catalogues are not part of the sources.
    ''' </summary>
    Public Module gUseControl

        ''' <summary>Records "code;state;municipality;city" separated by "|".</summary>
        Public Const FillHelpDataCodigosPostales As String = "01000;DIF;010;01|20000;AGU;001;01|44100;JAL;039;03|64000;NLE;039;07"

        ''' <summary>
        ''' Statements separated by "|"; [$TABLE_NAME$] stands for the book's header table and
        ''' [$BOOK_ID$] for its id.
        ''' </summary>
        Public Const FillHelpDataColonias As String =
            "INSERT INTO [$TABLE_NAME$] (cve_libro, [Id_Colonia], [Código Postal], [Descripción]) VALUES ([$BOOK_ID$], '0001', '01000', 'San Ángel')|" &
            "INSERT INTO [$TABLE_NAME$] (cve_libro, [Id_Colonia], [Código Postal], [Descripción]) VALUES ([$BOOK_ID$], '0001', '20000', 'Zona Centro')|" &
            "INSERT INTO [$TABLE_NAME$] (cve_libro, [Id_Colonia], [Código Postal], [Descripción]) VALUES ([$BOOK_ID$], '0001', '44100', 'Guadalajara Centro')|" &
            "INSERT INTO [$TABLE_NAME$] (cve_libro, [Id_Colonia], [Código Postal], [Descripción]) VALUES ([$BOOK_ID$], '0001', '64000', 'Monterrey Centro')"

    End Module

End Namespace
