Namespace My.Resources
    ''' <summary>The plug-in's images, read from the placeholder files embedded in its assembly.</summary>
    Friend Module Resources
        Friend ReadOnly Property dirt_showdown() As System.Drawing.Bitmap
            Get
                ' Each Get builds a new Bitmap from the embedded stream, so every read returns a
                ' separate object; a missing resource name gives Nothing and the constructor
                ' throws.
                Return New System.Drawing.Bitmap(GetType(Resources).Assembly.GetManifestResourceStream("dirt_showdown.jpg"))
            End Get
        End Property

        Friend ReadOnly Property Dirt3_32() As System.Drawing.Bitmap
            Get
                ' Same pattern as dirt_showdown, for the small image.
                Return New System.Drawing.Bitmap(GetType(Resources).Assembly.GetManifestResourceStream("Dirt3_32.png"))
            End Get
        End Property
    End Module
End Namespace
