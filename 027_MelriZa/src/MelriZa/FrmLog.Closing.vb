' Clears the shared DisplayLogging.LogManager.SpareFlag each time this log form starts closing.
Imports System.Data.OleDb
Imports ECTDBClassLibrary
Imports System.Globalization.CultureInfo
Imports DevComponents.Editors
Imports System.Xml.Serialization
Imports System.Math
Imports DevComponents.Instrumentation


Namespace MelriZa
Partial Public Class FrmLog
    Inherits System.Windows.Forms.Form

    Private Sub HandleFormClosing(sender As System.Object, e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing

        ' FormClosing can still be cancelled, so the flag is cleared even when the form ends up
        ' staying open.
        DisplayLogging.LogManager.SpareFlag = False

    End Sub
End Class
End Namespace
