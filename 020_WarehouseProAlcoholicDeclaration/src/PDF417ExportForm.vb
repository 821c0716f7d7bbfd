Imports System.IO
Imports System.Text.RegularExpressions

''' <summary>
''' The excise stamps to check on the FSRAR site: their PDF417 codes, scanned or typed one a line,
''' are written a line each into a text file in ExportFolder, which the site's check takes. A
''' stamp's code is 68 capital Latin letters and digits; other lines are left out and named.
''' </summary>
Public Class PDF417ExportForm
    Inherits Form

    Public Property ExportFolder As String

    Private ReadOnly tbCodes As New TextBox With {.Multiline = True, .ScrollBars = ScrollBars.Vertical, .Dock = DockStyle.Fill, .Name = "tbCodes"}
    Private ReadOnly lblInfo As New Label With {.Dock = DockStyle.Top, .Height = 40, .Name = "lblInfo", .Text = "Коды PDF417 акцизных марок, по одному в строке:"}
    Private WithEvents btnExport As New Button With {.Text = "Экспорт", .Dock = DockStyle.Bottom, .Height = 30, .Name = "btnExport"}

    Public Sub New()
        Text = "Проверка акцизов для сайта ФСРАР"
        Width = 700
        Height = 500
        StartPosition = FormStartPosition.CenterScreen
        Controls.Add(tbCodes)
        Controls.Add(lblInfo)
        Controls.Add(btnExport)
    End Sub

    Private Sub btnExport_Click(sender As Object, e As EventArgs) Handles btnExport.Click
        Dim lines As String() = tbCodes.Lines.Select(Function(line) line.Trim()).Where(Function(line) line <> "").ToArray()
        Dim codes As String() = lines.Where(Function(line) Regex.IsMatch(line, "^[0-9A-Z]{68}$")).Distinct().ToArray()
        Dim wrong As String() = lines.Except(codes).ToArray()
        Dim fileName As String = Path.Combine(ExportFolder, "PDF417_" & Now.ToString("yyyyMMdd_HHmmss", Globalization.CultureInfo.InvariantCulture) & ".txt")
        Try
            File.WriteAllLines(fileName, codes)
            lblInfo.Text = String.Format("Марок: {0}, файл: {1}", codes.Length, fileName) & If(wrong.Length > 0, vbNewLine & "Неверные коды: " & String.Join(", ", wrong), "")
        Catch ex As Exception
            TelbebexUtilityCenter.Managers.Logger.RegisterMessage(Me, ex)
            MessageBox.Show(ex.Message, Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

End Class
