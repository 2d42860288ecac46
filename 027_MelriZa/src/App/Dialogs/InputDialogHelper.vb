Namespace App.Dialogs
Module InputDialogHelper

    Public Structure InputDialogState
        'Form Questionario
        Dim Title As String                 'Title to show on message box
        Dim Prompt As String                'Question to show
        Dim DefaultResponse As String       'Answer to change
        Dim DefaultResponseLength As Integer 'len
        Dim Response As String              'Actual answer is in this variable
        Dim IsEmpty As Boolean              'Set to true if the user Cancel or input ""
        Dim IsOptionalFlag As Boolean       'password
        Dim IsSecondOptionalFlag As Boolean 'numeric
    End Structure

    ''' <summary>
    ''' Shared by every call, so a nested or concurrent prompt overwrites the outer prompt's state.
    ''' </summary>
    Public _state As InputDialogState

    'Apre un Form chiedendo in input un valore
    Public Function ShowInputBox(ByVal titleText As String, ByVal promptText As String, ByVal defaultValue As String, ByRef cancelled As Boolean, _
                                  Optional ByVal isPassword As Boolean = False, Optional ByVal isNumeric As Boolean = False) _
                                  As String
        'Parameters
        '   titleText      Title
        '   promptText     Question
        '   defaultValue   Default Value
        '   cancelled      cancelled flag, set if the user presses cancel

        'Returns the data input by the user that has pressed OK,
        'or "" if the user changed the value to "" or pressed Cancel
        _state.Title = titleText
        _state.Prompt = promptText
        _state.DefaultResponse = defaultValue
        ' Len of Nothing is 0.
        _state.DefaultResponseLength = Len(defaultValue)

        _state.IsEmpty = False

        _state.IsOptionalFlag = isPassword
        _state.IsSecondOptionalFlag = isNumeric

        ' Restore the previous value afterwards, so that a nested prompt does not clear the outer
        ' prompt's flag.
        Dim previousDialogOpen As Boolean = App.Devices.MdiController.IsModalDialogOpen
        App.Devices.MdiController.IsModalDialogOpen = True
        'Open Form
        _state.Response = InputBox(promptText, titleText, defaultValue)

        'Set cancelled flag if user press cancel
        _state.IsEmpty = (_state.Response = "")

        ' The check runs before trimming, so an answer of only spaces returns "" with cancelled
        ' False.
        ShowInputBox = RTrim(_state.Response)
        cancelled = _state.IsEmpty

        App.Devices.MdiController.IsModalDialogOpen = previousDialogOpen

    End Function


End Module
End Namespace
