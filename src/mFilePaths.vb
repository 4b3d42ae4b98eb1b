Namespace My.FilePaths

    Module mFilePaths

        ''' <summary>
        ''' The running program file, which the registered open commands start.
        ''' </summary>
        Public ReadOnly Property ApplicationRuntime As IO.FileInfo
            Get
                Return New IO.FileInfo(Reflection.Assembly.GetExecutingAssembly.Location)
            End Get
        End Property

        ''' <summary>
        ''' A new, unique .xml name in the LEAP Link Directory. The file itself is not created here.
        ''' </summary>
        Public Function ReturnDocToLeapXMLFilename() As IO.FileInfo
            Return New IO.FileInfo(IO.Path.Combine(My.DirectoryPaths.mDirectoryPaths.LEAPLinkDirectory.FullName, Guid.NewGuid.ToString & ".xml"))
        End Function

    End Module

End Namespace
