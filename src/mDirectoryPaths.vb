Namespace My.DirectoryPaths

    ''' <summary>
    ''' The LEAP program files and the LEAP Link Directory, as the settings name them.
    ''' </summary>
    Module mDirectoryPaths

        Public ReadOnly Property LEAPDesktopEXE As IO.FileInfo
            Get
                Return New IO.FileInfo(My.mApplicationSettings.sLEAPDesktopEXE)
            End Get
        End Property

        Public ReadOnly Property LEAPCloudEXE As IO.FileInfo
            Get
                Return New IO.FileInfo(My.mApplicationSettings.sLEAPCloudEXE)
            End Get
        End Property

        ''' <summary>
        ''' The folder LEAP reads its instructions from.
        ''' </summary>
        Public ReadOnly Property LEAPLinkDirectory As IO.DirectoryInfo
            Get
                Return New IO.DirectoryInfo(My.mApplicationSettings.sLEAPLinkDirectory)
            End Get
        End Property

    End Module

End Namespace
