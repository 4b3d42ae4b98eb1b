''' <summary>
''' Shared helpers that quote a string, report an exception to both the log and the user, write
''' prefixed trace lines, and launch the first of two known executables that exists. ErrorHandler
''' and OpenLEAPDesktopIfInstalled both log through WriteDebugInfo.
''' </summary>
Module mTools

    <System.Diagnostics.DebuggerStepThrough()> _
    Public Function EncloseInQuotes(ByVal sValue As String) As String
        ' For example, C:\My App\x.exe becomes "C:\My App\x.exe".
        Return ControlChars.Quote & sValue & ControlChars.Quote
    End Function

    <System.Diagnostics.DebuggerStepThrough()> _
    Public Sub ErrorHandler(ByVal oException As System.Exception)
        WriteDebugInfo(oException.ToString)
        ' Only the message is shown here; the Ctrl check runs after this box closes, so holding
        ' Ctrl at that point also shows the full exception text with its stack trace.
        MsgBox(oException.Message, MsgBoxStyle.Critical, My.Application.Info.CompanyName)
        'Show Stacktrace
        If My.Computer.Keyboard.CtrlKeyDown Then
            MsgBox(oException.ToString, MsgBoxStyle.Critical, My.Application.Info.CompanyName)
        End If
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> _
    Public Sub WriteDebugInfo(ByVal sMessage As String)
        Try
            sMessage = "LLMHandler: " + sMessage
            System.Diagnostics.Trace.WriteLine(sMessage)
            System.Console.WriteLine(sMessage)
        Catch oException As System.Exception
            ' Logging failures are swallowed, so a caller's error handling is never interrupted by
            ' its own logging.
            Err.Clear()
        End Try
    End Sub

    Public Function OpenLEAPDesktopIfInstalled()
        Dim bLEAPInstalled As Boolean = False

        Try
            ' The first executable wins when both exist, and True is returned only when a start
            ' call completed without throwing.
            If My.DirectoryPaths.mDirectoryPaths.LEAPDesktopEXE.Exists Then
                System.Diagnostics.Process.Start(My.DirectoryPaths.mDirectoryPaths.LEAPDesktopEXE.ToString)
                bLEAPInstalled = True
            ElseIf My.DirectoryPaths.mDirectoryPaths.LEAPCloudEXE.Exists Then
                System.Diagnostics.Process.Start(My.DirectoryPaths.mDirectoryPaths.LEAPCloudEXE.FullName)
                bLEAPInstalled = True
            End If

        Catch oException As Exception
            ErrorHandler(oException)
        End Try

        WriteDebugInfo(String.Format("OpenLEAPDesktopIfInstalled success = {0}", bLEAPInstalled))
        Return bLEAPInstalled
    End Function

End Module
