' Runs the application on this form, which on load fills ListBox1 with the numbers 0 to 3 and
' McListBox1 with matching items that each carry two subitems.
Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    <System.STAThread()> Public Shared Sub Main()
        Application.Run(New frmMain())
    End Sub

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    Private Sub frmMain_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim iCount As Integer = 3

        McListBox1.ClearSelected()
        McListBox1.Items.Clear()

        ListBox1.Items.Clear()

        ' The loop bound is inclusive, so iCount = 3 gives four rows, 0 to 3.
        For x As Integer = 0 To iCount
            ListBox1.Items.Add(x)
        Next

        For x As Integer = 0 To iCount

            Dim o As New GalmeZo.MCListBoxItem
            o.Text = x
            ' An upper bound of 1 gives two slots, so x = 2 fills them with "2 - 0" and "2 - 1".
            ReDim o.SubItems(1)

            Dim i As Integer
            For i = 0 To 1
                o.SubItems(i) = x & " - " & i
            Next

            McListBox1.Items.Add(o)

        Next

    End Sub

End Class
