''' <summary>
''' Opens the demo form and checks that its multi-column list holds rows 0 to 3, each with sub-items
''' such as "2 - 0" and "2 - 1", beside a plain list holding 0 to 3.
''' </summary>
Public Class StartTests

    <Fact()> Public Sub DemoShowsFourRowsInColumns()
        Dim frm As New MCLBTestApp.frmMain
        frm.Show()
        Application.DoEvents()
        Dim lb As Control.MCListBox = frm.Controls("McListBox1")
        Assert.Equal(4, lb.Items.Count)
        For x As Integer = 0 To 3
            Assert.Equal(CStr(x), lb.Items(x).Text)
            Assert.Equal(New String() {x & " - 0", x & " - 1"}, lb.Items(x).SubItems)
        Next
        Dim plain As ListBox = frm.Controls("ListBox1")
        Assert.Equal(New Object() {0, 1, 2, 3}, plain.Items.Cast(Of Object).ToArray())
        frm.Close()
    End Sub

End Class
