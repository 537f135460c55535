Namespace My.Resources

    ''' <summary>
    ''' Resources of the library. Lorvavex is the default background image: a blank placeholder
    ''' (Lorvavex.png, embedded), since the art is not part of the sources.
    ''' </summary>
    Friend Module Resources

        Friend ReadOnly Property Lorvavex As System.Drawing.Bitmap
            Get
                Return New System.Drawing.Bitmap(GetType(Resources).Assembly.GetManifestResourceStream("Lorvavex.png"))
            End Get
        End Property

    End Module

End Namespace
