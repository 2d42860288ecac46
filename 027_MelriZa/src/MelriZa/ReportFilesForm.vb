Imports System.Windows.Forms

Namespace MelriZa
''' <summary>
''' The window's information: the lines CalibrationWindowLoader.BuildReportFileList gathered in
''' Arguments (device names, descriptions and report files of the devices the window reads).
''' </summary>
Public Class ReportFilesForm
    Inherits Form

    Private ReadOnly Lines As New TextBox With {.Multiline = True, .ReadOnly = True, .ScrollBars = ScrollBars.Both, .WordWrap = False, .Dock = DockStyle.Fill}
    Private ReadOnly OK_Button As New Button With {.Text = "OK", .DialogResult = DialogResult.OK, .Dock = DockStyle.Bottom}

    Public Sub New()
        Text = "Info"
        StartPosition = FormStartPosition.CenterParent
        ClientSize = New Drawing.Size(420, 260)
        Controls.Add(Lines)
        Controls.Add(OK_Button)
        AcceptButton = OK_Button
        AddHandler Load, Sub() Lines.Lines = ControlConfiguration.CalibrationWindowLoader.Arguments.Where(Function(s) Not String.IsNullOrEmpty(s)).ToArray()
    End Sub
End Class
End Namespace
