''' <summary>
''' Holds the shared StartupForm reference, which starts as Nothing.
''' </summary>
Public Module modMain
    Public mStartupForm As StartupForm = Nothing
End Module
