' Stand-in for the maker's library JK_Bibliotekax_4: a dialog that picks one node of a tree.
Public Class JK_Form_TreeView
    Inherits Form

    Public TreeView1 As New TreeView With {.Dock = DockStyle.Fill, .HideSelection = False}
    ''' <summary>The chosen node: _ID its key, _Tekst its text.</summary>
    Public Wynik As New Wynik_Class
    ''' <summary>True: the title is the application's name alone and Form_Text stands above the tree.</summary>
    Public me_Text_Tylko_Nazwa_Aplikacji As Boolean
    Private ReadOnly Label_Opis As New Label With {.Dock = DockStyle.Top, .Visible = False}
    Public WithEvents Button_OK As New Button With {.Text = "OK", .Dock = DockStyle.Bottom}
    Private ReadOnly Button_Anuluj As New Button With {.Text = "Anuluj", .Dock = DockStyle.Bottom, .DialogResult = DialogResult.Cancel}

    Public Class Wynik_Class
        Public _ID As String = ""
        Public _Tekst As String = ""
    End Class

    Public Sub New()
        Size = New Size(400, 450)
        StartPosition = FormStartPosition.CenterParent
        CancelButton = Button_Anuluj
        Controls.AddRange({TreeView1, Label_Opis, Button_OK, Button_Anuluj})
    End Sub

    Public Property Form_Text As String

    Public Property Pokaz_Przycisk_OK As Boolean

    Protected Overrides Sub OnLoad(e As EventArgs)
        Text = If(me_Text_Tylko_Nazwa_Aplikacji, Application.ProductName, Form_Text)
        Label_Opis.Text = Form_Text
        Label_Opis.Visible = me_Text_Tylko_Nazwa_Aplikacji
        Button_OK.Visible = Pokaz_Przycisk_OK
        TreeView1.ExpandAll()
        MyBase.OnLoad(e)
    End Sub

    Private Sub Button_OK_Click(sender As Object, e As EventArgs) Handles Button_OK.Click
        If TreeView1.SelectedNode Is Nothing Then Return
        Wynik._ID = TreeView1.SelectedNode.Name
        Wynik._Tekst = TreeView1.SelectedNode.Text
        DialogResult = DialogResult.OK
    End Sub
End Class
