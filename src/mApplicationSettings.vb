Namespace My

    ''' <summary>
    ''' The appSettings of the program's configuration file (App.config).
    ''' </summary>
    Module mApplicationSettings

        Public sLEAPDesktopEXE As String
        Public sLEAPCloudEXE As String
        Public sLEAPLinkDirectory As String

        ''' <summary>
        ''' Reads the settings into this module. Called once at start.
        ''' </summary>
        Public Sub Initialise()
            sLEAPDesktopEXE = Configuration.ConfigurationManager.AppSettings("LEAPDesktopEXE")
            sLEAPCloudEXE = Configuration.ConfigurationManager.AppSettings("LEAPCloudEXE")
            sLEAPLinkDirectory = Configuration.ConfigurationManager.AppSettings("LEAPLinkDirectory")
        End Sub

    End Module

End Namespace
