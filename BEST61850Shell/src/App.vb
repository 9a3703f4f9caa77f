''' <summary>
''' Holds one shared App instance, created when the class is first used and reachable only through
''' Instance because the constructor is private; it reports a fixed program name and a version
''' string that stays empty until a caller assigns it.
''' </summary>
Public NotInheritable Class App
    Implements Basler.BEST61850.Interface.IApplication
    Private Sub New()
    End Sub

    Private Shared _app As App = New App()
    Private _version As String = String.Empty


    Public Shared ReadOnly Property Instance() As App
        Get
            Return _app
        End Get
    End Property

    Public ReadOnly Property ProgramName As String Implements Basler.BEST61850.Interface.IApplication.ProgramName
        Get
            Return "BEST61850"
        End Get
    End Property

    Public Property ProgramVersion As String Implements Basler.BEST61850.Interface.IApplication.ProgramVersion
        Get
            Return _version
        End Get
        Set(ByVal value As String)
            _version = value
        End Set
    End Property
End Class
