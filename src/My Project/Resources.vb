Namespace My.Resources

    ''' <summary>
    ''' The plug-in's images, embedded from the Resources folder.
    ''' </summary>
    Friend Module Resources

        ''' <summary>The logo: a blank placeholder image.</summary>
        Friend ReadOnly Property zaldavio As Bitmap
            Get
                Return New Bitmap(GetType(Resources).Assembly.GetManifestResourceStream("zaldavio.png"))
            End Get
        End Property

    End Module

End Namespace
