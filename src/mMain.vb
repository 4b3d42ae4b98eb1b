Imports System.IO

Module mMain

#Region "Subs & Functions"

    <STAThread()>
    Public Sub Main()
        Try
            WriteDebugInfo("".PadRight(75, "*"))
            WriteDebugInfo(My.Application.Info.Title + " - v" + My.Application.Info.Version.ToString)
            WriteDebugInfo("".PadRight(75, "*"))
            WriteDebugInfo("Arg Count: " & My.Application.CommandLineArgs.Count)
            Call My.mApplicationSettings.Initialise()

            ' Arguments are handled in order. An exception from any of them ends the loop, so
            ' later arguments are not processed.
            Dim iArg As Integer = 0
            For Each sArg As String In My.Application.CommandLineArgs
                sArg = sArg.Trim
                iArg += 1
                WriteDebugInfo("Arg " & iArg.ToString("000") & ": " & sArg)

                ' Matching ignores case because the argument and each keyword label are both
                ' upper-cased.
                Select Case sArg.ToUpper

                    Case UCase("-Install")
                        'Associate an LLM file with this processor
                        Call mRegistry.SetFileAssociation()

                    Case String.Empty
                        WriteDebugInfo("Empty Arg")

                    ' The link case uses the next two arguments as GUIDs, so it stops the loop to
                    ' keep them from being treated as precedent files.
                    Case ("LEAPLink".ToUpper)
                        'Handle LEAP Link Files
                        Call ProcessLEAPLink(sArg)
                        Exit For

                    ' Any other argument is treated as a precedent file path.
                    Case Else
                        Call mLLM.ProcessLLM(sArg)

                End Select
            Next

        Catch oException As Exception
            Call ErrorHandler(oException)
        End Try

        WriteDebugInfo("".PadRight(75, "*"))

    End Sub

    ''' <summary>
    ''' FileMode.CreateNew throws if a file with that name already exists. That leaves the result as
    ''' Failure.
    ''' </summary>
    Private Sub ProcessLEAPLink(sArg As String)

        Dim bArray() As Byte = Nothing
        Dim oFileInfo As FileInfo = Nothing
        Dim eResult As FunctionResult = FunctionResult.Failure

        Try
            'Create the LLMX in the LEAP Link Directory
            oFileInfo = My.FilePaths.mFilePaths.ReturnDocToLeapXMLFilename()
            'file content 
            ' The matter and document GUIDs always come from argument positions 1 and 2,
            ' wherever the keyword appeared. With fewer than three arguments this throws before
            ' the file is created, and ErrorHandler reports it.
            Dim sFileContent As String = String.Format("<LEAP_Data><Action>Open_Link</Action><Matter_GUID>{0}</Matter_GUID><Document_GUID>{1}</Document_GUID></LEAP_Data>", My.Application.CommandLineArgs(1), My.Application.CommandLineArgs(2))
            WriteDebugInfo(String.Format("File Content: {0}", sFileContent))
            'open file stream
            Using oFileStream As FileStream = New FileStream(oFileInfo.FullName, FileMode.CreateNew, FileAccess.ReadWrite)
                bArray = System.Text.Encoding.ASCII.GetBytes(sFileContent)
                'write content to file
                oFileStream.Write(bArray, 0, bArray.Length)
                'flush and close
                oFileStream.Close()
            End Using

            eResult = FunctionResult.Success
        Catch oException As System.Exception
            Call ErrorHandler(oException)
        End Try

        oFileInfo = Nothing
        bArray = Nothing
        WriteDebugInfo(String.Format("ProcessLEAPLink: {0}", eResult.ToString))
    End Sub
#End Region

End Module
