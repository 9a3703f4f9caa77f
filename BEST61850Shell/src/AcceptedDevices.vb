' Lists the certificate fingerprints the program has stored as accepted and lets the user remove
' some or all of them. On load the form creates and initializes a CertificateDetails2, then copies
' its CertFingerPrints into the grid. Each stored entry is one semicolon-separated string that
' becomes one row. Both remove buttons ask for confirmation, change the collection in memory, save
' once, and then reload the grid from the collection.
Imports Basler.BESTCOMS.Communications
Imports Basler.TracerX

Public Class AcceptedDevices
    Private log As Logger = Logger.GetLogger("Basler.BESTCOMSPlusShell.AcceptedCertificatesView")

    ''' <summary>
    ''' Set only in the Load handler. It stays Nothing if construction or Initialize throws, and
    ''' LoadCertData checks for that case.
    ''' </summary>
    Private _certs As CertificateDetails2

    Private Sub AcceptedDevices_Load(sender As System.Object, e As System.EventArgs) Handles Me.Load
        Try
            _certs = New CertificateDetails2()
            _certs.Initialize()
            LoadCertData()
        Catch ex As Exception
            log.Error(ex)
        End Try

    End Sub

    Private Sub uiClearAllBtn_Click(sender As System.Object, e As System.EventArgs) Handles uiClearAllBtn.Click
        Try
            ' An empty grid gets no confirmation prompt and no save.
            If uiAcceptedCertsList.RowCount > 0 Then
                If Confirm() Then
                    _certs.CertFingerPrints.Clear()
                    If _certs.Save Then
                        LoadCertData()
                    Else
                        ShowErrorMessage()
                    End If
                End If
            End If
        Catch ex As Exception
            log.Error(ex)
        End Try
        
    End Sub

    Private Sub uiDeleteSelected_Click(sender As System.Object, e As System.EventArgs) Handles uiDeleteSelected.Click
        Try
            If uiAcceptedCertsList.SelectedRows.Count > 0 Then
                'confirm 
                If Confirm() Then
                    'delete selected
                    For Each row As DataGridViewRow In uiAcceptedCertsList.SelectedRows
                        ' Rebuilds the stored entry by joining the first three cells with
                        ' semicolons, which undoes the split in LoadCertData. For example, cells
                        ' "a", "b" and "c" give "a;b;c".
                        Dim lookup As String = String.Format("{0};{1};{2}", row.Cells(0).Value, row.Cells(1).Value, row.Cells(2).Value)
                        _certs.CertFingerPrints.Remove(lookup)
                    Next
                    ' Saves once after all removals. If the save fails, the grid is not reloaded
                    ' and still shows the removed rows.
                    If _certs.Save Then
                        LoadCertData()
                    Else
                        ShowErrorMessage()
                    End If
                End If
            End If

        Catch ex As Exception
            log.Error(ex)
        End Try
        
    End Sub

    ''' <summary>
    ''' Confirm
    ''' </summary>
    Private Function Confirm() As Boolean
        Return MessageBox.Show("Are you sure you would like to remove the selected devices?", "Remove Devices", MessageBoxButtons.YesNo, MessageBoxIcon.Warning) = System.Windows.Forms.DialogResult.Yes
    End Function

    ''' <summary>
    ''' LoadCertData
    ''' </summary>
    Private Sub LoadCertData()
        ' Clears the grid before refilling so it matches the collection exactly after each save.
        uiAcceptedCertsList.Rows.Clear()

        If Not _certs Is Nothing AndAlso Not _certs.CertFingerPrints Is Nothing Then
            For Each key As String In _certs.CertFingerPrints
                ' Each semicolon-separated part becomes one cell, in column order.
                Dim split() As String = key.Split(";"c)
                uiAcceptedCertsList.Rows.Add(split)
            Next
        End If
    End Sub

    Private Sub ShowErrorMessage()
        MessageBox.Show("There was an error saving the requested changes.")
    End Sub

    Private Sub uiCloseBtn_Click(sender As System.Object, e As System.EventArgs) Handles uiCloseBtn.Click
        Me.Close()
    End Sub
End Class
