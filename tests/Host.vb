''' <summary>
''' Shows an MCListBox on a form and raises its protected handlers as Windows Forms would.
''' </summary>
Public Module Host

    ''' <summary>
    ''' Places a 300 by 300 form at the screen origin with a 200 by 100, three-column list. Each
    ''' text t becomes a row whose other columns read t1 and t2 and whose value is vt. DoEvents lets
    ''' the form show before the list is returned.
    ''' </summary>
    Public Function Show(ByVal texts() As String) As Control.MCListBox
        Dim frm As New Form
        frm.StartPosition = FormStartPosition.Manual
        frm.Location = New Point(0, 0)
        frm.ClientSize = New Size(300, 300)
        Dim lb As New Control.MCListBox
        lb.Location = New Point(10, 10)
        lb.Size = New Size(200, 100)
        lb.Columns = 3
        For Each t As String In texts
            Dim o As New Control.MCListBoxItem
            o.Text = t
            o.SubItems = New String() {t & "1", t & "2"}
            o.Value = "v" & t
            lb.Items.Add(o)
        Next
        frm.Controls.Add(lb)
        frm.Show()
        Application.DoEvents()
        Return lb
    End Function

    ''' <summary>
    ''' Finds the named non-public instance method on Control, so protected handlers can be invoked
    ''' on ctl.
    ''' </summary>
    Public Function Raise(ByVal ctl As Object, ByVal name As String, ByVal ParamArray args() As Object) As Object
        Return GetType(System.Windows.Forms.Control).GetMethod(name, Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(ctl, args)
    End Function

End Module
