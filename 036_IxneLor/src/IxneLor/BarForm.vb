' Runs a small progress window with a bar, an optional message row and a counter row. Load sets a
' default maximum of 100 in count style and sizes both bar rectangles to the form's width. Callers
' then use SetMax, UpdateNumber and SetMessage. UpdateNumber moves the grey rectangle and repaints
' the panel, and ProgressPanel_Paint draws it. UpdateNumber and SetMessage share the Assigning
' flag, so a call that arrives while the other is still pumping messages is dropped. Pressing
' Escape raises the public EscapeInProgressBar flag, which callers can poll during long work.
Imports TorriRix.VarieModule
Imports LandaVik.StringModule
Imports TorriRix.ValoriStringheModule
Imports TorriRix

Namespace IxneLor
Public Class BarForm
    ''' <summary>
    ''' Created on first paint from the form and used only to measure the percent text. FormClosing
    ''' disposes it.
    ''' </summary>
    Dim MyGraph As System.Drawing.Graphics
    Dim MyFont As System.Drawing.Font
    Dim myString As String
    Dim rect1 As Rectangle
    Dim maxBase As Rectangle
    ''' <summary>
    ''' Only Load clears this flag, so it stays set after Escape until the form is loaded again.
    ''' </summary>
    Public EscapeInProgressBar As Boolean
    Dim Max As Integer
    Dim percentageStyle As Boolean
    Dim percentagecorrente As Integer
    Dim CurrentNumber As Integer
    Dim _CurrentMessage As String
    Dim _CurrentText As String
    Dim _CurrentNumber As String
    ''' <summary>
    ''' Guards against re-entry: Application.DoEvents inside UpdateNumber and SetMessage can run
    ''' another update before the first one has finished.
    ''' </summary>
    Dim Assigning As Boolean
    Public Sub MoveMe(offsetx As Integer, offsety As Integer)
        Me.Top = Me.Top + offsety
        Me.Left = Me.Left + offsetx
    End Sub

    ''' <summary>
    ''' KeyPreview lets the form see Escape in BarForm_KeyDown even when a child control has focus.
    ''' </summary>
    Public Sub Abilitazione(abilitazione As Boolean)
        MyNumber.Enabled = abilitazione
        MyMessage.Enabled = abilitazione
        Me.Enabled = abilitazione
        Me.KeyPreview = True
    End Sub
    ''' <summary>
    ''' Hands back the limit and style through ByRef parameters, as set by SetMax or by the defaults
    ''' from Load.
    ''' </summary>
    Public Sub GetMax(ByRef maxOut As Integer, ByRef percentagestyleOut As Boolean)
        maxOut = Max
        percentagestyleOut = percentageStyle
    End Sub
    Public Sub SetMax(maxIn As Integer, percentagestyleIn As Boolean)
        Max = maxIn
        percentageStyle = percentagestyleIn
    End Sub
    Public Function GetCurrentNUmber() As Integer
        GetCurrentNUmber = CurrentNumber
    End Function

    ''' <summary>
    ''' NumberIn2, when it is zero or more, is shown in brackets as a percentage beside NumberIn1.
    ''' The counter text is rebuilt even when NumberIn1 is out of range and the bar is left
    ''' unchanged.
    ''' </summary>
    Public Sub UpdateNumber(NumberIn1 As Integer, Optional NumberIn2 As Integer = -1)

        If Assigning Then
            Exit Sub
        End If
        Assigning = True
        ' Only values from 0 to Max that differ from the current one move the bar. Anything else
        ' leaves the bar and the percent text as they are.
        If (NumberIn1 >= 0 And NumberIn1 <= Max) Then
            If (NumberIn1 <> CurrentNumber) Then
                CurrentNumber = NumberIn1
                ' The grey overlay starts at X, so the green strip to its left shows progress. For
                ' example, Max 200, value 50 and width 400 give X = 0.25 * 400 = 100 and the text
                ' "25 %".
                rect1.X = (CurrentNumber / Max) * maxBase.Width
                myString = Correggiamax100((CurrentNumber / Max) * 100) & " %"
                ProgressPanel.Refresh()
                Application.DoEvents()
            End If
        End If
        Dim NumberString1 As String
        If (NumberIn2 > -1) Then
            ' With Max 200 in count style, UpdateNumber(30, 15) shows "30(15 %) / 200".
            NumberString1 = Format(NumberIn1, "0") & "(" & Format(NumberIn2, "0") & " %)"
        Else
            NumberString1 = Format(NumberIn1, "0")
        End If

        Dim NumberString2 As String

        If (percentageStyle) Then
            NumberString2 = NumberString1 & " %"
        Else
            NumberString2 = NumberString1 & " / " & Trim(Str(Max))
        End If
        ' The label is redrawn only when its text changes, which keeps repeated calls with the
        ' same value from forcing repaints.
        If NumberString2 <> _CurrentNumber Then
            _CurrentNumber = NumberString2
            MyNumber.Text = _CurrentNumber
            MyNumber.Update()
            MyNumber.Refresh()
            Application.DoEvents()
        End If
        Assigning = False
    End Sub
    ''' <summary>
    ''' Only clamps from above. Values over 100 become 100, and lower values, including negatives,
    ''' are returned unchanged.
    ''' </summary>
    Public Function Correggiamax100(valore As Integer) As Integer
        Correggiamax100 = valore
        If (Correggiamax100 > 100) Then
            Correggiamax100 = 100
        End If
    End Function

    Private Sub BarForm_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        If MyGraph IsNot Nothing Then
            MyGraph.Dispose()
            MyGraph = Nothing
        End If

    End Sub

    Private Sub BarForm_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        Select Case e.KeyCode
            Case Keys.Escape
                EscapeInProgressBar = True
        End Select
    End Sub

    Private Sub BarForm_Load(sender As Object, e As EventArgs) Handles Me.Load

        EscapeInProgressBar = False
        SetMax(100, False)
        percentagecorrente = 0
        MyNumber.Text = ""
        MyMessage.Text = ""
        MyNumberVisibility(True)
        MyMessageVisibility(False)
        MyFont = New Font("Arial", 10, FontStyle.Bold)
        ' Both rectangles span the full width and are 25 high. Because rect1 starts at X 0, it
        ' covers the green base until UpdateNumber moves it.
        rect1 = New Rectangle(0, 0, Me.Width, 25)
        maxBase = New Rectangle(0, 0, Me.Width, 25)

    End Sub


    Public Sub SetMessage(message As String)

        If Assigning Then
            Exit Sub
        End If
        Assigning = True
        _CurrentMessage = message
        If MyMessage.Text <> _CurrentMessage Then
            MyMessage.Text = _CurrentMessage
            MyMessage.Refresh()
            Application.DoEvents()
        End If
        Assigning = False
    End Sub

    Public Sub MyNumberVisibility(visibility As Boolean)
        If visibility Then
            ' A height of 0 collapses the counter row instead of hiding the control.
            MyLayOut.RowStyles(1).Height = 25
        Else
            MyLayOut.RowStyles(1).Height = 0
        End If
    End Sub

    Public Sub MyMessageVisibility(visibility As Boolean)
        If visibility Then
            MyLayOut.RowStyles(0).Height = 75
        Else
            MyLayOut.RowStyles(0).Height = 0
        End If
    End Sub
    Public Sub New(title As String)
        Me.Text = title
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub
    Private Sub ProgressPanel_Paint(sender As Object, e As System.Windows.Forms.PaintEventArgs) Handles ProgressPanel.Paint
        Dim size1 As SizeF
        If (MyGraph Is Nothing) Then
            MyGraph = Me.CreateGraphics()
        End If
        ' Draws the full green track first and then the grey remainder over it, so the order of
        ' these fills matters.
        Using br1 As New System.Drawing.Drawing2D.LinearGradientBrush(maxBase, Color.White, Color.Green, System.Drawing.Drawing2D.LinearGradientMode.Vertical)
            e.Graphics.FillRectangle(br1, maxBase)
        End Using

        Using br2 As New System.Drawing.Drawing2D.LinearGradientBrush(rect1, Color.White, Color.Gray, System.Drawing.Drawing2D.LinearGradientMode.Vertical)
            e.Graphics.FillRectangle(br2, rect1)
        End Using
        ' The centred percent text is drawn only in count style. Its x position is half the form
        ' width minus half the measured text width.
        If (percentageStyle = False) Then
            size1 = DimensionestringaGenerico(MyGraph, myString, MyFont)
            e.Graphics.DrawString(myString, MyFont, Brushes.White, CInt((Me.Width / 2) - (size1.Width / 2)), 5)
        End If
    End Sub

End Class
End Namespace
