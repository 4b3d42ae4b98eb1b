' Message boxes are found by their title, so no two runs may show one at the same time.
<Assembly: Xunit.CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Runs LLMHandler.exe under Mono as the shell would, from a copy in a temporary folder whose
''' settings point inside that folder. Mono's registry is kept there too.
''' </summary>
Public Class LLMHandlerRun

    Public ReadOnly sFolder As String = IO.Path.Combine(IO.Path.GetTempPath, Guid.NewGuid.ToString)
    Public ReadOnly sExe As String = IO.Path.Combine(sFolder, "LLMHandler.exe")
    Public ReadOnly sLinkDirectory As String = IO.Path.Combine(sFolder, "Link")
    Public ReadOnly sDesktopEXE As String = IO.Path.Combine(sFolder, "Desktop", "LEAP.exe")
    Public ReadOnly sCloudEXE As String = IO.Path.Combine(sFolder, "Cloud", "LEAP.exe")
    Public ReadOnly sRegistry As String = IO.Path.Combine(sFolder, "registry")

    Public Sub New()
        Call IO.Directory.CreateDirectory(sLinkDirectory)
        Call IO.File.Copy(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "LLMHandler.exe"), sExe)
        Call IO.File.WriteAllText(sExe & ".config", String.Format(
            "<configuration><appSettings><add key=""LEAPDesktopEXE"" value=""{0}"" /><add key=""LEAPCloudEXE"" value=""{1}"" />" &
            "<add key=""LEAPLinkDirectory"" value=""{2}"" /></appSettings></configuration>", sDesktopEXE, sCloudEXE, sLinkDirectory))
    End Sub

    ''' <summary>
    ''' Puts the LEAP stand-in at sPath, one of the two program files the settings name.
    ''' </summary>
    Public Sub InstallStandIn(ByVal sPath As String)
        Call IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(sPath))
        Call IO.File.Copy(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "LEAPStandIn.exe"), sPath)
    End Sub

    Public Function LinkFiles() As String()
        Return IO.Directory.GetFiles(sLinkDirectory)
    End Function

    ''' <summary>
    ''' Reads a value from this run's registry. Mono takes MONO_REGISTRY_PATH at its first registry
    ''' access, so one test alone in a run may read it.
    ''' </summary>
    Public Function ReadRegistry(ByVal sKey As String, ByVal sName As String) As Object
        Call Environment.SetEnvironmentVariable("MONO_REGISTRY_PATH", sRegistry)
        Return Microsoft.Win32.Registry.GetValue(sKey, sName, Nothing)
    End Function

    ''' <summary>
    ''' Runs the program with the arguments and returns its log. Fails when it hangs, as it does
    ''' on a message box that nobody closes.
    ''' </summary>
    Public Function Run(ParamArray asArgs() As String) As String
        Return RunAndAnswer(False, asArgs)
    End Function

    ''' <summary>
    ''' Runs the program, waits for its message box and presses OK on it as a user would.
    ''' </summary>
    Public Function RunClosingMessageBox(ParamArray asArgs() As String) As String
        Return RunAndAnswer(True, asArgs)
    End Function

    Private Function RunAndAnswer(ByVal bMessageBox As Boolean, ByVal asArgs() As String) As String
        Dim oStartInfo As New ProcessStartInfo("mono", EncloseInQuotes(sExe) & " " & String.Join(" ", asArgs.Select(AddressOf EncloseInQuotes))) With {
            .UseShellExecute = False, .RedirectStandardOutput = True}
        oStartInfo.EnvironmentVariables("MONO_REGISTRY_PATH") = sRegistry

        Using oProcess As Process = Process.Start(oStartInfo)
            Dim oLog As Threading.Tasks.Task(Of String) = oProcess.StandardOutput.ReadToEndAsync()
            If bMessageBox Then
                Using oXdotool As Process = Process.Start("timeout", "60 xdotool search --sync --onlyvisible --name ^LLMHandler$ windowfocus --sync key Return")
                    oXdotool.WaitForExit()
                    Assert.True(oXdotool.ExitCode = 0, "no message box showed")
                End Using
            End If
            If Not oProcess.WaitForExit(60000) Then
                oProcess.Kill()
                Assert.Fail("LLMHandler did not end: " & oLog.Result)
            End If
            Return oLog.Result
        End Using
    End Function

    Private Shared Function EncloseInQuotes(ByVal sValue As String) As String
        Return ControlChars.Quote & sValue & ControlChars.Quote
    End Function

End Class
