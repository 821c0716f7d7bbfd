''' <summary>
''' A dialog of captioned text fields, with a list above them to choose a row of (its "Name", value
''' "ID") when choices are given: the main window edits the company's details and an object's KPP
''' and address in it.
''' </summary>
Public Class FieldsForm
    Inherits Form

    Private ReadOnly boxes As New List(Of TextBox)
    Private ReadOnly cmbChoices As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Width = 300, .Name = "cmbChoices"}

    Public Sub New(caption As String, captions As String(), values As String(), Optional choices As DataTable = Nothing)
        Text = caption
        FormBorderStyle = FormBorderStyle.FixedDialog
        StartPosition = FormStartPosition.CenterParent
        MinimizeBox = False
        MaximizeBox = False
        AutoSize = True
        AutoSizeMode = AutoSizeMode.GrowAndShrink
        Dim table As New TableLayoutPanel With {.ColumnCount = 2, .AutoSize = True, .Padding = New Padding(8)}
        If choices IsNot Nothing Then
            table.Controls.Add(New Label With {.Text = "Объект:", .AutoSize = True})
            table.Controls.Add(cmbChoices)
            cmbChoices.DisplayMember = "Name"
            cmbChoices.ValueMember = "ID"
            cmbChoices.DataSource = choices
        End If
        For i As Integer = 0 To captions.Length - 1
            table.Controls.Add(New Label With {.Text = captions(i) & ":", .AutoSize = True})
            boxes.Add(New TextBox With {.Width = 300, .Text = values(i)})
            table.Controls.Add(boxes(i))
        Next
        Dim btnOK As New Button With {.Text = "OK", .DialogResult = DialogResult.OK}
        Dim btnCancel As New Button With {.Text = "Отмена", .DialogResult = DialogResult.Cancel}
        table.Controls.Add(btnOK)
        table.Controls.Add(btnCancel)
        Controls.Add(table)
        AcceptButton = btnOK
        CancelButton = btnCancel
    End Sub

    Public ReadOnly Property Values As String()
        Get
            Return boxes.Select(Function(box) box.Text).ToArray()
        End Get
    End Property

    Public ReadOnly Property SelectedValue As Object
        Get
            Return cmbChoices.SelectedValue
        End Get
    End Property

End Class
