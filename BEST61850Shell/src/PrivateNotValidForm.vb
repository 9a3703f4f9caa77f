' Collects the IED names that have no display name, lets the user browse SCL files that contain
' them, and adds the matching IEDs to the workspace on Continue. Initialize must run first,
' because it sets the controller and creates the needed list and the found dictionary that every
' handler reads. btnOpenFile_Click credits each needed name to a chosen file and lists that file.
' btnRemove_Click takes a file's credits back. After each of these steps UpdateNeededList shows
' the names still missing and enables Continue only when none remain.
Imports Basler.BEST61850

Public Class PrivateNotValidForm

#Region " Private Classes "

    ''' <summary>
    ''' Links one chosen file path to the needed names it was credited with; its CIDList holds only
    ''' names taken from _cidsNeeded.
    ''' </summary>
    Private Class CIDFoundData

#Region " Private Members "

        Private _fileName As String
        Private _cidList As List(Of String)

#End Region

#Region " Public Properties "

        Public ReadOnly Property FileName() As String
            Get
                Return _fileName
            End Get
        End Property

        Public ReadOnly Property CIDList() As List(Of String)
            Get
                Return _cidList
            End Get
        End Property

#End Region

#Region " Public Methods "

        Public Sub New(ByVal filePath As String)
            _fileName = filePath
            _cidList = New List(Of String)
        End Sub

#End Region


    End Class

#End Region

    Private _controller As MainFormController

    Private _cidName As String
    Private _scdName As String
    ''' <summary>
    ''' Filled once in Initialize and not changed after that; the on-screen needed list is always
    ''' rebuilt from it.
    ''' </summary>
    Private _cidsNeeded As List(Of String)
    ''' <summary>
    ''' Keyed by the full path, not the bare file name; btnRemove_Click removes by Item.Value,
    ''' which must stay equal to this key.
    ''' </summary>
    Private _cidsFound As Dictionary(Of String, CIDFoundData) 'fileName, cidList

    Public Sub Initialize(ByVal cidName As String, ByVal scdName As String, _
                          ByVal controller As MainFormController, _
                          ByVal cidNames As Logic.CIDNames)

        _cidName = cidName
        _scdName = scdName
        _controller = controller

        lblExtRefNotFound.Text = "We do not have all the information needed to " + _
        "set up your external references properly.  " + _
        "Browse to select the CID files listed on the left.  " + _
        "If you want to perform this task later, click Cancel."


        _cidsNeeded = New List(Of String)
        _cidsFound = New Dictionary(Of String, CIDFoundData)
        If cidNames IsNot Nothing Then
            For Each cidItem In cidNames.Items
                If cidItem.DisplayName = Nothing Then
                    _cidsNeeded.Add(cidItem.IEDName)
                    lstCIDNeeded.Items.Add(cidItem.IEDName)
                End If
            Next
        End If
        ' If cidNames is Nothing or every item has a display name, nothing is needed, so Continue
        ' is enabled at once.
        UpdateNeededList()

    End Sub

    ''' <summary>
    ''' Scans every found file in turn and returns True as soon as any file already claims the name.
    ''' </summary>
    Private Function CIDFound(ByVal cidName As String) As Boolean

        For Each foundEntry In _cidsFound
            If foundEntry.Value.CIDList.Contains(cidName) Then
                Return True
            End If
        Next
        Return False

    End Function

    ''' <summary>
    ''' Shows the needed names that no file claims yet. For example, if A and B are needed and one
    ''' file claims A, only B is listed and Continue stays disabled.
    ''' </summary>
    Private Sub UpdateNeededList()

        lstCIDNeeded.Items.Clear()
        For Each neededCID In _cidsNeeded
            If Not CIDFound(neededCID) Then
                lstCIDNeeded.Items.Add(neededCID)
            End If
        Next
        If lstCIDNeeded.ItemCount = 0 Then
            btnContinue.Enabled = True
        Else
            btnContinue.Enabled = False
        End If

    End Sub

    Private Sub btnOpenFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOpenFile.Click

        Using fileDlg = New OpenFileDialog
            Dim cidNameList As List(Of String)
            fileDlg.Filter = "SCL Files (*.cid, *.icd, *.scd)|*.cid;*.icd;*.scd"
            fileDlg.Multiselect = True

            If fileDlg.ShowDialog() = Windows.Forms.DialogResult.OK Then
                For Each fileName In fileDlg.FileNames
                    cidNameList = _controller.SCLManager.GetCIDNamesFromFile(fileName)
                    Dim foundNeeded As Boolean = False
                    For Each neededCID In _cidsNeeded
                        ' The CIDFound check lets each needed name be credited to only one file,
                        ' even within a single multi-file selection. If X and Y both contain A,
                        ' only the file that comes first in FileNames gets A; the other is listed
                        ' only if it supplies some other needed name.
                        If cidNameList.Contains(neededCID) AndAlso Not CIDFound(neededCID) Then
                            ' Choosing the same path in a later browse adds to its existing entry,
                            ' so Dictionary.Add never sees a duplicate key.
                            If _cidsFound.ContainsKey(fileName) Then
                                _cidsFound.Item(fileName).CIDList.Add(neededCID)
                            Else
                                Dim newFoundData = New CIDFoundData(fileName)
                                newFoundData.CIDList.Add(neededCID)
                                _cidsFound.Add(fileName, newFoundData)
                            End If
                            foundNeeded = True
                        End If
                    Next
                    If foundNeeded Then
                        ' The list shows the bare file name, and Value keeps the full path so
                        ' btnRemove_Click can find the dictionary key.
                        lstCIDToAdd.Items.Add(New Item(System.IO.Path.GetFileName(fileName), fileName))
                    End If
                Next
            End If

        End Using
        ' Placed outside the dialog result check, so it also runs when the dialog is cancelled.
        UpdateNeededList()


    End Sub

    ''' <summary>
    ''' For every credited name, asks SCLManager to set the workspace CID from its file with Nothing
    ''' as the second argument, then appends each IED it returns, using its Name for both name
    ''' arguments.
    ''' </summary>
    Private Sub btnContinue_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnContinue.Click

        ' setWorkspaceCID for each scdfile and cidfile combination
        For Each foundData In _cidsFound
            For Each cidName In foundData.Value.CIDList
                Dim iedList = _controller.SCLManager.SetWorkspaceCID(foundData.Value.FileName, Nothing, cidName)
                If iedList IsNot Nothing Then
                    For Each ied In iedList
                        _controller.AppendIEDToWorkspace(ied.Name, ied.Name, ied.IsBasler, 0, False)
                    Next
                End If
            Next
        Next

    End Sub

    Private Sub btnRemove_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRemove.Click

        If lstCIDToAdd.SelectedIndex > -1 Then
            Dim selectedItem As Item = DirectCast(lstCIDToAdd.Items.Item(lstCIDToAdd.SelectedIndex), Item)
            ' Removing the key takes back every name credited to that file. Those names show as
            ' needed again and are not passed to other chosen files until they are browsed again.
            _cidsFound.Remove(selectedItem.Value)
            lstCIDToAdd.Items.RemoveAt(lstCIDToAdd.SelectedIndex)
            UpdateNeededList()
        End If

    End Sub


    ''' <summary>
    ''' Shows the full path of the list item under the mouse as a tooltip; a negative index means
    ''' the pointer is not over an item.
    ''' </summary>
    Private Sub ToolTipController1_GetActiveObjectInfo(ByVal sender As Object, _
                                                       ByVal e As DevExpress.Utils.ToolTipControllerGetActiveObjectInfoEventArgs) _
                                                            Handles ToolTipController1.GetActiveObjectInfo

        If e.SelectedControl Is lstCIDToAdd Then
            Dim index As Integer = lstCIDToAdd.IndexFromPoint(e.ControlMousePosition)
            If index >= 0 Then
                Dim obj As Object = lstCIDToAdd.GetItem(index)
                Dim message As String = String.Format("{0}", DirectCast(obj, Item).Value)
                e.Info = New DevExpress.Utils.ToolTipControlInfo(obj, message)
            End If
        End If

    End Sub

End Class
''' <summary>
''' List entry whose ToString returns Display, so lists show the short text while Value carries the
''' full path.
''' </summary>
Public Class Item
    Public Display As String
    Public Value As String

    Public Sub New(ByVal displayText As String, ByVal itemValue As String)
        Me.Display = displayText
        Me.Value = itemValue
    End Sub

    Public Overrides Function ToString() As String
        Return Display
    End Function
End Class
