Namespace eBOOK.DataLayer.DefaultBooks

    ''' <summary>Columns of the states book (eEstados).</summary>
    Public Class State

        ''' <summary>The column holding the country a state belongs to.</summary>
        Public Const CountryIdField As String = "IdPais"

    End Class

End Namespace
