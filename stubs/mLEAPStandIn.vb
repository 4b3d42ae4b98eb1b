''' <summary>
''' Stand-in for LEAP's desktop or cloud program, a host program that can't be had here. When
''' started it prints one line saying that it started, with its own file name.
''' </summary>
Module mLEAPStandIn

    Public Sub Main()
        Console.WriteLine("LEAP stand-in started: " & Reflection.Assembly.GetExecutingAssembly.Location)
    End Sub

End Module
