Imports System.Reflection
Imports BEST61850Shell
Imports DevExpress.XtraTreeList.Nodes

' Each test runs the program's windows on a UI thread of its own; two at once would answer each other's dialogs.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

' What the tests of the program's windows share. Windows need a display: run under xvfb-run.
Friend Module UiTestHelpers

    ' Runs f on a new STA thread and waits for it; a failure there is thrown again here.
    Sub OnStaThread(f As Action)
        Dim failure As Exception = Nothing
        Dim t As New Thread(Sub()
                                Try
                                    f()
                                Catch ex As Exception
                                    failure = ex
                                End Try
                            End Sub)
        t.SetApartmentState(ApartmentState.STA)
        t.Start()
        t.Join()
        If failure IsNot Nothing Then Throw New Exception("On the UI thread: " & failure.ToString(), failure)
    End Sub

    ' Runs f with the main window shown, as the program starts it, and its controller; close closes the window after.
    Sub WithMainForm(f As Action(Of MainForm, MainFormController), Optional close As Boolean = False)
        OnStaThread(Sub()
                        Using form As New MainForm()
                            form.Show()
                            Application.DoEvents()
                            f(form, DirectCast(GetType(MainForm).GetField("_controller", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(form), MainFormController))
                            If close Then form.Close()
                        End Using
                    End Sub)
    End Sub

    ' Clicks the button of dialog with the first of captions it has (an "&" aside).
    Sub Press(dialog As Form, ParamArray captions As String())
        Dim buttons = AllControls(dialog).OfType(Of Button)()
        captions.Select(Function(c) buttons.FirstOrDefault(Function(b) b.Text.Replace("&", "") = c)).First(Function(b) b IsNot Nothing).PerformClick()
    End Sub

    ' Clicks the button of the next window titled caption once it shows; a file name, when given,
    ' is typed into the dialog's file name box first.
    Sub Answer(caption As String, button As String, Optional fileName As String = Nothing)
        Dim timer As New System.Windows.Forms.Timer With {.Interval = 100}
        AddHandler timer.Tick, Sub()
                                   Dim f As Form = Application.OpenForms.Cast(Of Form)().ToList().FirstOrDefault(Function(x) x.Text = caption AndAlso x.Visible)
                                   If f Is Nothing Then Return
                                   timer.Dispose()
                                   If fileName IsNot Nothing Then AllControls(f).OfType(Of ComboBox)().First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown).Text = fileName
                                   Press(f, button)
                               End Sub
        timer.Start()
    End Sub

    Function AllControls(parent As Control) As List(Of Control)
        AllControls = New List(Of Control)
        For Each c As Control In parent.Controls
            AllControls.Add(c)
            AllControls.AddRange(AllControls(c))
        Next
    End Function

    Function Named(Of T As Control)(dialog As Form, name As String) As T
        Return DirectCast(dialog.Controls.Find(name, True).Single(), T)
    End Function

    ' The texts of the nodes' first column, and the node of a text.
    Function Names(nodes As TreeListNodes) As List(Of String)
        Return nodes.Cast(Of TreeListNode)().Select(Function(n) n.GetValue(0).ToString()).ToList()
    End Function

    Function NodeNamed(nodes As TreeListNodes, name As String) As TreeListNode
        Return nodes.Cast(Of TreeListNode)().FirstOrDefault(Function(n) n.GetValue(0).ToString() = name)
    End Function
End Module
