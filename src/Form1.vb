''' <summary>
''' The main window: the parameter table with Open and Save.
''' </summary>
Public Class Form1
    Inherits Form
    Friend WithEvents DataGridView1 As New DataGridView With {.Dock = DockStyle.Fill, .ReadOnly = True, .AllowUserToAddRows = False, .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill}
    Friend WithEvents ButtonOpen As New Button With {.Text = "Open", .Dock = DockStyle.Top}
    Friend WithEvents ButtonSave As New Button With {.Text = "Save", .Dock = DockStyle.Top}
    Public Sub New()
        Text = "Analog1"
        Width = 800
        Height = 600
        ' The fill-docked grid is added first so the two top-docked buttons are laid out before it
        ' and the grid takes only the space left; Open ends up above Save.
        Controls.AddRange({DataGridView1, ButtonSave, ButtonOpen})
    End Sub
    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' ReadData must be filled before ReadToLoad copies its rows 5 to 130 into the grid.
        FormDataLoad()
        ReadToLoad()
    End Sub
    Private Sub ButtonOpen_Click(sender As Object, e As EventArgs) Handles ButtonOpen.Click
        Dim OFD As New OpenFileDialog
        ' Cancelling the dialog leaves the table as it was.
        If OFD.ShowDialog = DialogResult.OK Then File_Open(OFD.FileName)
    End Sub
    Private Sub ButtonSave_Click(sender As Object, e As EventArgs) Handles ButtonSave.Click
        Dim SFD As New SaveFileDialog
        If SFD.ShowDialog = DialogResult.OK Then File_Save(SFD.FileName)
    End Sub
End Class
