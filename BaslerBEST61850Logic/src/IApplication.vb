Namespace Global.Basler.BEST61850.Interface

    ''' <summary>
    ''' The program that hosts the logic: its name and version, implemented by the shell's App.
    ''' </summary>
    Public Interface IApplication
        ReadOnly Property ProgramName As String
        Property ProgramVersion As String
    End Interface

End Namespace
