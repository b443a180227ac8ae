' Stand-in for one member of Mono's runtime: Mono's FileSystemProxy.DeleteFile(file, UIOption,
' RecycleOption) throws on a file, so My.Computer.FileSystem is handed on to
' Microsoft.VisualBasic.FileIO.FileSystem, whose members do the work.
Namespace My

    Partial Friend Class MyComputer

        Public Shadows ReadOnly Property FileSystem() As FileSystemStandIn
            Get
                Return New FileSystemStandIn
            End Get
        End Property

    End Class

    Friend Class FileSystemStandIn
        Inherits Microsoft.VisualBasic.FileIO.FileSystem
    End Class

End Namespace
