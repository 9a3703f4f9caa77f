' Shows a modal list of application versions from a DeviceVersionData and preselects the caller's
' current version by its index in that list. On OK, the chosen text is mapped back to a template
' version and stored in SelectedVersion. Hide keeps the form alive, so the caller can read that
' value after ShowDialog returns.
Imports System.Windows.Forms
Imports System.ComponentModel

Partial Public Class AppVersionSelectionView

	Private _currentVersion As Integer
	Private _deviceVersionData As DeviceVersionData
	Private _selectedVersion As Integer
	Public ReadOnly Property SelectedVersion() As Integer
		Get
			Return _selectedVersion
		End Get
	End Property

	Public Sub New(ByVal currentVersion As Integer, _
	   ByVal deviceVersionData As DeviceVersionData)
		InitializeComponent()
		_currentVersion = currentVersion
		_deviceVersionData = deviceVersionData
	End Sub

	Private Sub AppVersionSelectionView_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
		uiApplicationVersion.Items.AddRange(_deviceVersionData.VersionList.ToArray)
		uiApplicationVersion.SelectedIndex = _deviceVersionData.GetVersionStringIndex(_currentVersion)
	End Sub

	Private Sub uiOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles uiOK.Click
		_selectedVersion = _deviceVersionData.GetSelectedTemplateVersion(uiApplicationVersion.Text)
		Me.DialogResult = Windows.Forms.DialogResult.OK
		Me.Hide()
	End Sub
End Class
