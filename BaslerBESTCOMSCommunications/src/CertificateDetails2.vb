' Holds a collection of certificate fingerprint strings and persists it through a
' UserConfigurationData helper keyed by application and company name. Construct it, then call
' Initialize, which creates the helper and immediately runs Restore. Restore and Save both use the
' helper, so calling them before Initialize or after Destroy dereferences Nothing.
Option Explicit On
Option Strict On

Imports Basler.Utilities

<Serializable()>
Public Class CertificateDetails2
  Public Sub New()
    Me.New("*EMPTY*")
  End Sub

  Public Sub New(appName As String)
    _appName = Application.ProductName
    ' The sentinel "*EMPTY*", which the parameterless constructor passes, keeps
    ' Application.ProductName; any other argument replaces it.
    If Not appName = "*EMPTY*" Then _appName = appName
  End Sub

  <Xml.Serialization.XmlIgnore()>
  Private WithEvents _userConfig As UserConfigurationData(Of CertificateDetails2)
  <Xml.Serialization.XmlIgnore()>
  Private _appName As String
  Private _certFingerprints As System.Collections.Specialized.StringCollection

  Public Sub Initialize()
    _userConfig = New UserConfigurationData(Of CertificateDetails2)(Me, _appName, Application.CompanyName, 2, False)

    Restore()
  End Sub

  Public Sub Destroy()
    _userConfig.Destroy()
    _userConfig = Nothing
  End Sub

  Public Function Restore() As Boolean
    Dim result As Boolean = False
    Dim blank As CertificateDetails2 = Nothing

    ' Restore reports True only when the helper call returns True and blank no longer holds
    ' Nothing afterwards.
    If _userConfig.Restore(blank) Then
      Dim fresh As CertificateDetails2 = blank

      If fresh IsNot Nothing Then
        ' Only the fingerprints are taken from the restored instance; _appName and _userConfig
        ' keep their current values.
        _certFingerprints = fresh._certFingerprints

        result = True
      End If
    End If

    Return result
  End Function
  Public Function Save() As Boolean
    Return _userConfig.Save(Me)
  End Function

  Public Property CertFingerPrints As System.Collections.Specialized.StringCollection
    Set(value As System.Collections.Specialized.StringCollection)
      _certFingerprints = value
    End Set
    Get
      Return _certFingerprints
    End Get
  End Property
End Class
