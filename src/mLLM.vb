Module mLLM

    ''' <summary>
    ''' Hands a precedent file on to LEAP: copies it into a new file in the LEAP Link Directory, then
    ''' opens LEAP. The copy throws when the file is missing or the target exists, and the result
    ''' stays Failure; so it does when LEAP is not installed.
    ''' </summary>
    Public Function ProcessLLM(ByVal sFilePath As String) As FunctionResult
        Dim oFileInfo As IO.FileInfo = Nothing
        Dim eResult As FunctionResult = FunctionResult.Failure

        Try
            'Copy the LLM into the LEAP Link Directory
            oFileInfo = My.FilePaths.mFilePaths.ReturnDocToLeapXMLFilename()
            Call IO.File.Copy(sFilePath, oFileInfo.FullName)

            If mTools.OpenLEAPDesktopIfInstalled() Then
                eResult = FunctionResult.Success
            End If
        Catch oException As System.Exception
            Call ErrorHandler(oException)
        End Try

        oFileInfo = Nothing
        WriteDebugInfo(String.Format("ProcessLLM: {0}", eResult.ToString))
        Return eResult
    End Function

End Module
