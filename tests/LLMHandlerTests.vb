''' <summary>
''' Each job of LLMHandler.exe, started as the shell starts it.
''' </summary>
Public Class LLMHandlerTests

    ''' <summary>
    ''' xUnit builds a new instance for each test, so every test gets its own temporary folder,
    ''' config file, Link folder and registry, and no LEAP program exists until a test installs one.
    ''' </summary>
    Private ReadOnly oRun As New LLMHandlerRun

    <Fact>
    Public Sub Install_InAnyCase_RegistersBothFileTypesUnderBothClassesKeys()
        ' The mixed case shows that the switch is matched whatever the letter case, since success
        ' is expected.
        Dim sLog As String = oRun.Run("-iNSTALL")

        Assert.Contains("SetFileAssociation = Success", sLog)
        Dim sProgram As String = ControlChars.Quote & oRun.sExe & ControlChars.Quote
        Dim sLinkIcon As String = """C:\Program Files (x86)\LEAP Office\Cloud\Resources\Images\link.ico"",0"
        ' The two hives times the two file types give four handler keys, each checked for the same
        ' six values; asType holds extension, handler name, description and icon.
        For Each sClasses As String In {"HKEY_CLASSES_ROOT\", "HKEY_LOCAL_MACHINE\SOFTWARE\Classes\"}
            For Each asType() As String In {({".llm", "LLM Handler", "Pelvato Precedent File", sProgram & ",0"}),
                                            ({".llmx", "LEAP Link Handler", "LEAP Link File", sLinkIcon})}
                Dim sHandler As String = sClasses & asType(1)
                Assert.Equal(asType(1), oRun.ReadRegistry(sClasses & asType(0), ""))
                Assert.Equal(asType(2), oRun.ReadRegistry(sHandler, ""))
                Assert.Equal("65536", oRun.ReadRegistry(sHandler, "EditFlags").ToString)
                Assert.Equal("&Open", oRun.ReadRegistry(sHandler & "\shell\open", ""))
                ' The program path and %1 are each quoted, so paths with spaces reach the program
                ' as one argument.
                Assert.Equal(sProgram & " ""%1""", oRun.ReadRegistry(sHandler & "\shell\open\command", ""))
                Assert.Equal(asType(3), oRun.ReadRegistry(sHandler & "\DefaultIcon", ""))
            Next
        Next
    End Sub

    <Fact>
    Public Sub LEAPLink_WritesOneOpenLinkInstruction()
        Dim sLog As String = oRun.Run("LEAPLink", "11111111-1111-1111-1111-111111111111", "22222222-2222-2222-2222-222222222222")

        Assert.Contains("ProcessLEAPLink: Success", sLog)
        ' Single fails unless exactly one instruction file was written for the call.
        Dim sFile As String = Assert.Single(oRun.LinkFiles)
        Assert.EndsWith(".xml", sFile)
        Assert.Equal("<LEAP_Data><Action>Open_Link</Action><Matter_GUID>11111111-1111-1111-1111-111111111111</Matter_GUID>" &
                     "<Document_GUID>22222222-2222-2222-2222-222222222222</Document_GUID></LEAP_Data>", IO.File.ReadAllText(sFile))
    End Sub

    <Fact>
    Public Sub LEAPLink_WithOneGuid_ShowsTheErrorAndLeavesNoFile()
        ' Only one GUID is given, so an error box appears; plain Run would wait for it and fail
        ' after 60 seconds.
        Dim sLog As String = oRun.RunClosingMessageBox("LEAPLink", "11111111-1111-1111-1111-111111111111")

        ' The log must end with the Failure line and then an asterisk line, with nothing logged
        ' after them.
        Assert.Matches("ProcessLEAPLink: Failure\s+LLMHandler: \*+\s*$", sLog)
        Assert.Empty(oRun.LinkFiles)
    End Sub

    <Fact>
    Public Sub EmptyArguments_AreLoggedByPlaceAndSkipped()
        Dim sLog As String = oRun.Run("", "")

        ' Arguments are numbered by place in three digits, so the second empty one shows as 002.
        Assert.Contains("Arg 002: ", sLog)
        Assert.Contains("Empty Arg", sLog)
        Assert.DoesNotContain("Process", sLog)
        Assert.DoesNotContain("SetFileAssociation", sLog)
        Assert.Empty(oRun.LinkFiles)
    End Sub

    <Fact>
    Public Sub OpeningTwoFiles_HandsEachOnAndOpensLEAPDesktop()
        Dim sLLM As String = IO.Path.Combine(oRun.sFolder, "Precedent One.llm")
        Dim sLLMX As String = IO.Path.Combine(oRun.sFolder, "Link Two.llmx")
        Call IO.File.WriteAllText(sLLM, "<Precedent>one</Precedent>")
        Call IO.File.WriteAllText(sLLMX, "<Link>two</Link>")
        ' Only the Desktop program exists here, so the Desktop branch must start it.
        Call oRun.InstallStandIn(oRun.sDesktopEXE)

        Dim sLog As String = oRun.Run(sLLM, sLLMX)

        ' Link files have GUID names, so sorting by content makes the comparison independent of
        ' file order.
        Assert.Equal({"<Link>two</Link>", "<Precedent>one</Precedent>"}, oRun.LinkFiles.Select(AddressOf IO.File.ReadAllText).OrderBy(Function(s) s))
        ' Splitting gives one more piece than there are matches, so subtracting one counts the
        ' matches; here LEAP is opened once per file.
        Assert.Equal(2, Split(sLog, "OpenLEAPDesktopIfInstalled success = True").Length - 1)
        Assert.Equal(2, Split(sLog, "ProcessLLM: Success").Length - 1)
        Assert.Contains("LEAP stand-in started: " & oRun.sDesktopEXE, sLog)
    End Sub

    <Fact>
    Public Sub OpeningAFile_WithoutLEAPDesktop_OpensLEAPCloud()
        Dim sLLM As String = IO.Path.Combine(oRun.sFolder, "a.llm")
        Call IO.File.WriteAllText(sLLM, "a")
        Call oRun.InstallStandIn(oRun.sCloudEXE)

        Dim sLog As String = oRun.Run(sLLM)

        Assert.Contains("ProcessLLM: Success", sLog)
        Assert.Contains("LEAP stand-in started: " & oRun.sCloudEXE, sLog)
    End Sub

    <Fact>
    Public Sub OpeningAFile_WithoutLEAP_FailsWithoutMessageBox()
        Dim sLLM As String = IO.Path.Combine(oRun.sFolder, "a.llm")
        Call IO.File.WriteAllText(sLLM, "a")

        ' No LEAP program is installed; ProcessLLM copies before it checks, so only the log shows
        ' the failure.
        Dim sLog As String = oRun.Run(sLLM)

        Assert.Contains("OpenLEAPDesktopIfInstalled success = False", sLog)
        Assert.Contains("ProcessLLM: Failure", sLog)
    End Sub

    <Fact>
    Public Sub OpeningAMissingFile_ShowsTheErrorAndHandsNothingOn()
        Call oRun.InstallStandIn(oRun.sDesktopEXE)

        ' The copy throws before creating a target, which skips the LEAP start and leaves the Link
        ' folder empty.
        Dim sLog As String = oRun.RunClosingMessageBox(IO.Path.Combine(oRun.sFolder, "missing.llm"))

        Assert.Contains("ProcessLLM: Failure", sLog)
        Assert.DoesNotContain("LEAP stand-in started", sLog)
        Assert.Empty(oRun.LinkFiles)
    End Sub

End Class
