''' <summary>
''' Registers the .llm and .llmx file types with the Windows shell, so that opening either kind of
''' file runs this program with the file's path as its argument. SetFileAssociation writes a fixed
''' sequence of keys through the two SetRegistryValue overloads. Each overload reads the value first
''' and writes only when it differs, so repeated runs leave matching values untouched. Each file
''' type is written twice, once under HKEY_CLASSES_ROOT and once under
''' HKEY_LOCAL_MACHINE\SOFTWARE\Classes. The first write that throws ends the sequence.
''' </summary>
Module mRegistry

    ''' <summary>
    ''' Each extension key's default value names a handler key, and that handler key holds the
    ''' description, the open verb's label and command, the icon and EditFlags. The result is
    ''' Success only when every write completes; otherwise ErrorHandler reports the exception and
    ''' Failure is returned.
    ''' </summary>
    Public Function SetFileAssociation() As FunctionResult
        Dim eResult As FunctionResult = FunctionResult.Failure

        Try
            ' https://www.winhelponline.com/blog/associate-a-custom-file-icon-for-file-type/
            Call SetRegistryValue("HKEY_CLASSES_ROOT\.llm", "", "LLM Handler")
            Call SetRegistryValue("HKEY_CLASSES_ROOT\LLM Handler", "", "Pelvato Precedent File")
            Call SetRegistryValue("HKEY_CLASSES_ROOT\LLM Handler\shell\open", "", "&Open")
            ' With an install path of C:\App\x.exe and a file C:\Docs\a.llm, the shell expands
            ' this command to "C:\App\x.exe" "C:\Docs\a.llm", so a path containing spaces arrives
            ' as a single argument.
            Call SetRegistryValue("HKEY_CLASSES_ROOT\LLM Handler\shell\open\command", "", mTools.EncloseInQuotes(My.FilePaths.mFilePaths.ApplicationRuntime.FullName) & " " & mTools.EncloseInQuotes("%1"))
            ' The ",0" suffix selects the first icon stored in the executable.
            Call SetRegistryValue("HKEY_CLASSES_ROOT\LLM Handler\DefaultIcon", "", mTools.EncloseInQuotes(My.FilePaths.mFilePaths.ApplicationRuntime.FullName) & ",0")

            'HKEY_CLASSES_ROOT\SystemFileAssociations
            Call SetRegistryValue("HKEY_CLASSES_ROOT\LLM Handler", "EditFlags", 65536L)

            'Local Machine - Required to get the 'Easy Access' icons to appear
            Call SetRegistryValue("HKEY_LOCAL_MACHINE\SOFTWARE\Classes\.llm", "", "LLM Handler")
            Call SetRegistryValue("HKEY_LOCAL_MACHINE\SOFTWARE\Classes\LLM Handler", "", "Pelvato Precedent File")
            Call SetRegistryValue("HKEY_LOCAL_MACHINE\SOFTWARE\Classes\LLM Handler\shell\open", "", "&Open")
            Call SetRegistryValue("HKEY_LOCAL_MACHINE\SOFTWARE\Classes\LLM Handler\shell\open\command", "", mTools.EncloseInQuotes(My.FilePaths.mFilePaths.ApplicationRuntime.FullName) & " " & mTools.EncloseInQuotes("%1"))
            Call SetRegistryValue("HKEY_LOCAL_MACHINE\SOFTWARE\Classes\LLM Handler\DefaultIcon", "", mTools.EncloseInQuotes(My.FilePaths.mFilePaths.ApplicationRuntime.FullName) & ",0")

            'HKEY_CLASSES_ROOT\SystemFileAssociations
            Call SetRegistryValue("HKEY_LOCAL_MACHINE\SOFTWARE\Classes\LLM Handler", "EditFlags", 65536L)

            'LEAPLink
            Call SetRegistryValue("HKEY_CLASSES_ROOT\.llmx", "", "LEAP Link Handler")
            Call SetRegistryValue("HKEY_CLASSES_ROOT\LEAP Link Handler", "", "LEAP Link File")
            Call SetRegistryValue("HKEY_CLASSES_ROOT\LEAP Link Handler\shell\open", "", "&Open")
            Call SetRegistryValue("HKEY_CLASSES_ROOT\LEAP Link Handler\shell\open\command", "", mTools.EncloseInQuotes(My.FilePaths.mFilePaths.ApplicationRuntime.FullName) & " " & mTools.EncloseInQuotes("%1"))
            'C:\Program Files (x86)\LEAP Office\Cloud\Resources\Images\link.ico
            Call SetRegistryValue("HKEY_CLASSES_ROOT\LEAP Link Handler\DefaultIcon", "", mTools.EncloseInQuotes("C:\Program Files (x86)\LEAP Office\Cloud\Resources\Images\link.ico") & ",0")

            'HKEY_CLASSES_ROOT\SystemFileAssociations
            Call SetRegistryValue("HKEY_CLASSES_ROOT\LEAP Link Handler", "EditFlags", 65536L)

            'Local Machine - LEAPLink
            Call SetRegistryValue("HKEY_LOCAL_MACHINE\SOFTWARE\Classes\.llmx", "", "LEAP Link Handler")
            Call SetRegistryValue("HKEY_LOCAL_MACHINE\SOFTWARE\Classes\LEAP Link Handler", "", "LEAP Link File")
            Call SetRegistryValue("HKEY_LOCAL_MACHINE\SOFTWARE\Classes\LEAP Link Handler\shell\open", "", "&Open")
            Call SetRegistryValue("HKEY_LOCAL_MACHINE\SOFTWARE\Classes\LEAP Link Handler\shell\open\command", "", mTools.EncloseInQuotes(My.FilePaths.mFilePaths.ApplicationRuntime.FullName) & " " & mTools.EncloseInQuotes("%1"))
            'C:\Program Files (x86)\LEAP Office\Cloud\Resources\Images\link.ico
            Call SetRegistryValue("HKEY_LOCAL_MACHINE\SOFTWARE\Classes\LEAP Link Handler\DefaultIcon", "", mTools.EncloseInQuotes("C:\Program Files (x86)\LEAP Office\Cloud\Resources\Images\link.ico") & ",0")

            'HKEY_CLASSES_ROOT\SystemFileAssociations
            Call SetRegistryValue("HKEY_LOCAL_MACHINE\SOFTWARE\Classes\LEAP Link Handler", "EditFlags", 65536L)

            ' This is reached only after every write above has succeeded.
            eResult = FunctionResult.Success
        Catch oException As System.Exception
            Call ErrorHandler(oException)
        End Try

        ' The outcome is logged whichever branch ran, before it is returned to the caller.
        WriteDebugInfo("SetFileAssociation = " & eResult.ToString)
        Return eResult
    End Function

    ''' <summary>
    ''' Sets a registry value 
    ''' </summary>
    ''' <param name="sPath"></param>
    ''' <param name="sKeyName"></param>
    ''' <param name="sKeyValue"></param>
    ''' <remarks></remarks>
    Private Sub SetRegistryValue(ByVal sPath As String, ByVal sKeyName As String, ByVal sKeyValue As String)

        'If the key has not already been set with the correct value then set it
        If CStr(My.Computer.Registry.GetValue(sPath, sKeyName, "")) <> sKeyValue Then
            ' A missing value reads back as the "" default and a missing key as Nothing, and both
            ' differ from a non-empty target, so the value gets created.
            My.Computer.Registry.SetValue(sPath, sKeyName, sKeyValue)
        End If

    End Sub

    ''' <summary>
    ''' Overload for numeric values such as EditFlags 65536 (&amp;H10000), written as a DWORD, the
    ''' type the shell reads.
    ''' </summary>
    Private Sub SetRegistryValue(ByVal sPath As String, ByVal sKeyName As String, ByVal lKeyValue As Long)

        'If the key has not already been set with the correct value then set it
        If CLng(My.Computer.Registry.GetValue(sPath, sKeyName, Nothing)) <> lKeyValue Then
            ' When the value is absent, CLng(Nothing) gives 0, so for 65536 the test 0 <> 65536
            ' holds and the DWORD is written; a value already set to 65536 is left alone.
            My.Computer.Registry.SetValue(sPath, sKeyName, lKeyValue, Microsoft.Win32.RegistryValueKind.DWord)
        End If

    End Sub

End Module
