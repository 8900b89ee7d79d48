Partial Public Class frmMain

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Friend WithEvents ListBox1 As System.Windows.Forms.ListBox
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents McListBox1 As GalmeZo.MCListBox
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(frmMain))
        Me.ListBox1 = New System.Windows.Forms.ListBox()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.McListBox1 = New GalmeZo.MCListBox()
        Me.SuspendLayout()
        '
        'ListBox1
        '
        Me.ListBox1.BackColor = System.Drawing.SystemColors.Window
        Me.ListBox1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ListBox1.ForeColor = System.Drawing.SystemColors.WindowText
        Me.ListBox1.Items.AddRange(New Object() {"One", "Two", "Three", "Four", "Five", "Six", "Seven", "Eight", "Nine", "Ten"})
        Me.ListBox1.Location = New System.Drawing.Point(296, 16)
        Me.ListBox1.Name = "ListBox1"
        Me.ListBox1.Size = New System.Drawing.Size(88, 121)
        Me.ListBox1.TabIndex = 1
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(216, 176)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(63, 20)
        Me.Button1.TabIndex = 3
        Me.Button1.Text = "Button1"
        '
        'McListBox1
        '
        Me.McListBox1.BackColor = System.Drawing.SystemColors.Window
        Me.McListBox1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.McListBox1.Columns = 5
        Me.McListBox1.ColumnWidths = New Integer() {50, 50, 50, 50}
        Me.McListBox1.DrawMode = System.Windows.Forms.DrawMode.Normal
        Me.McListBox1.Items.Add(CType(resources.GetObject("resource"), GalmeZo.MCListBoxItem))
        Me.McListBox1.Location = New System.Drawing.Point(24, 16)
        Me.McListBox1.Name = "McListBox1"
        Me.McListBox1.SelectedIndex = -1
        Me.McListBox1.Size = New System.Drawing.Size(216, 121)
        Me.McListBox1.TabIndex = 4
        Me.McListBox1.Text = "McListBox1"
        '
        'frmMain
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(535, 314)
        Me.Controls.Add(Me.McListBox1)
        Me.Controls.Add(Me.ListBox1)
        Me.Controls.Add(Me.Button1)
        Me.Name = "frmMain"
        Me.Text = "frmMain"
        Me.ResumeLayout(False)

    End Sub

End Class
