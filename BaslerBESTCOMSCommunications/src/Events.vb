' Defines argument types for connection events: a base carrying description, status code and
' connection ID, with subclasses for disconnect and error events.
Option Explicit On
Option Strict On

Public Class ConnectedEventArgs
  Inherits EventArgs

  Public Property Description As String
  Public Property StatusCode As Integer
  Public Property ConnectionID As Integer
End Class

Public Class DisconnectedEventArgs
  Inherits ConnectedEventArgs

  ''' <summary>
  ''' The parameterless constructor keeps these defaults; the two-argument constructor sets both
  ''' values.
  ''' </summary>
  Public Property Requested As Boolean = False
  Public Property ShowMessage As Boolean = True

  Public Sub New()

  End Sub

  Public Sub New(requested As Boolean, showMessage As Boolean)
    Me.Requested = requested
    Me.ShowMessage = showMessage
  End Sub
End Class

Public Class ErrorEventArgs
  Inherits ConnectedEventArgs

End Class
