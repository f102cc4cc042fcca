Namespace My.Resources
    ''' <summary>
    ''' The tray icons, embedded in the program from Resources\*.ico (blank placeholder art).
    ''' </summary>
    Friend Module Resources
        ''' <summary>
        ''' Builds an Icon from the embedded resource named exactly name &amp; ".ico"; a resource
        ''' stored under a namespace prefix would not match.
        ''' </summary>
        Private Function LoadIcon(name As String) As Icon
            ' The Using block disposes the stream after New Icon has read it.
            Using stream As IO.Stream = GetType(Resources).Assembly.GetManifestResourceStream(name & ".ico")
                Return New Icon(stream)
            End Using
        End Function

        ''' <summary>
        ''' Each Get of these properties builds a new Icon; none is cached.
        ''' </summary>
        Friend ReadOnly Property yk_off As Icon
            Get
                Return LoadIcon("yk_off")
            End Get
        End Property

        Friend ReadOnly Property yk_on As Icon
            Get
                Return LoadIcon("yk_on")
            End Get
        End Property

        Friend ReadOnly Property yk_con As Icon
            Get
                Return LoadIcon("yk_con")
            End Get
        End Property
    End Module
End Namespace
