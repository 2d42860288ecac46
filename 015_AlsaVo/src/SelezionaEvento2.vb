' Lets the user choose a target event folder under the Data directory beside the executable,
' create or delete such folders, and pick a name to use inside the chosen event. Load sets Italian
' or English captions from the language index. Then ListaEventi lists the folders and checks the
' most recently written one, which raises lstEvents_ItemCheck to fill the name combo from that
' event's .MES subfolders. Selecting closes with OK and leaves the event name in
' percorsoUltimoEvento and the chosen name in nomeProposto, while Cancel leaves a fixed marker
' string there instead. Eventosel carries the current event between the handlers.
Imports IxneLor.FormAndControlModule
Imports System.IO

Public Class SelezionaEvento2

    Private LinguaSel As Integer

    ''' <summary>
    ''' Set True while a Filtered_ message or input box is open and restored to its previous value
    ''' afterwards, so a nested call leaves it as the outer call set it.
    ''' </summary>
    Dim twiceCall2Guard As Boolean


    'based on SelezionaEvento(new version with listbox)

    Private DatasetTraduzione As DataSet
    Private DatasetTraduzioneC As DataSet
    Private LingSelectedString As String
    Private To2DLogfilename As String

    Private myresult As Integer
    ''' <summary>
    ''' Index of the preselected event, written through the ByRef parameter of ListaEventi; -1 until
    ''' the first listing.
    ''' </summary>
    Private MyIndEventoSel As Integer
    'ind nella lm4list della base selezionata

    Private Eventosel As String
    'Nome evento selezionato
    Private testosuggerito As String
    Private Titolo2 As String
    Private MSG145 As String
    Private MSG146 As String
    Private Titolo3 As String

    ''' <summary>
    ''' Public result: the selected event's folder name after OK, or the fixed cancel marker after
    ''' Cancel.
    ''' </summary>
    Public percorsoUltimoEvento As String


    ''' <summary>
    ''' Name taken from cbNameInEvent when the user confirms; reset to empty on Load.
    ''' </summary>
    Public nomeProposto As String

    Private Buffer1(100) As Byte
    Private Buffer2(100) As Byte

    ''' <summary>
    ''' Only stores its arguments; captions and the event list are filled in Load, which reads
    ''' LinguaSel.
    ''' </summary>
    Public Sub New(ByVal To2DLogfilename As String, ByVal LanguageIndex As Integer, ByVal LanguageString As String, ByVal ApplicationMenu As DataSet, ByVal CommonMenu As DataSet)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
        Me.To2DLogfilename = To2DLogfilename
        LinguaSel = LanguageIndex
        LingSelectedString = LanguageString
        DatasetTraduzione = ApplicationMenu
        DatasetTraduzioneC = CommonMenu

    End Sub

    Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click

        ' Fixed marker written to the public result so it can be told apart from a selected event
        ' name.
        percorsoUltimoEvento = "_-_Ho_-_Premuto_-_Cancel_-_"
        DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub cmdDeleteEvent_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdDeleteEvent.Click
        Dim AnsYN As Microsoft.VisualBasic.MsgBoxResult

        ' Nothing to delete until an event has been selected in the list.
        If Eventosel = "" Then Exit Sub
        AnsYN = MsgBox(MSG145 & Eventosel & vbCrLf & vbCrLf & MSG146, MsgBoxStyle.OkCancel Or MsgBoxStyle.Question, Titolo3)
        If AnsYN = MsgBoxResult.Ok Then
            Try
                ' Recursive delete of the whole event folder; any failure is ignored and the list
                ' is rebuilt either way.
                System.IO.Directory.Delete(My.Application.Info.DirectoryPath & "\Data\" & Eventosel, True)
            Catch ex As Exception
            End Try
            ' Rebuilding the list reselects the folder with the latest write time and raises
            ' ItemCheck again.
            myresult = ListaEventi(MyIndEventoSel)
        End If

    End Sub

    Private Sub cmdNewEvent_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdNewEvent.Click
        Dim teststring As String
        teststring = InputBox(testosuggerito, Titolo2)
        ' An empty answer, which is also what InputBox returns on Cancel, creates nothing.
        If teststring = "" Then Exit Sub
        Try
            ' CreateDirectory does nothing if the folder already exists; other errors are ignored.
            System.IO.Directory.CreateDirectory(My.Application.Info.DirectoryPath & "\Data\" & teststring)
        Catch ex As Exception
        End Try


        myresult = ListaEventi(MyIndEventoSel)

    End Sub

    Private Sub cmdSelEvent_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdSelEvent.Click

        If Eventosel <> "" Then
            nomeProposto = cbNameInEvent.Text

        Else

            ' Without a selected event, message 21 from the translation tables is shown with an
            ' empty argument array and the form stays open.
            Dim d(-1) As String
            Filtered_Gestione_MsgBox(Me, DatasetTraduzione, DatasetTraduzioneC, LingSelectedString, MsgBoxStyle.OkOnly, 21, d)

            Exit Sub
        End If
        ' Only the folder name is stored, not a full path.
        percorsoUltimoEvento = Eventosel
        DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()

    End Sub

    Private Sub SelezionaEvento2_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        '
        ' 0 = Italian
        ' 1 = English
        '

        If LinguaSel = 0 Then
            Me.Text = "Seleziona evento destinazione"
            cmdNewEvent.Text = "Nuovo Evento"
            cmdDeleteEvent.Text = "Cancella Evento"
            cmdCancel.Text = "Annulla"
            lblEvents.Text = "Eventi:"
            lblSuggest.Text = "Nome:"
            testosuggerito = "Immettere nome nuovo Evento:"
            Titolo2 = "Nuovo Evento"

            MSG145 = "Stai per cancellare: "
            MSG146 = "Sei sicuro?"
            Titolo3 = "Cancella Evento"


        Else


            Me.Text = "Select target event"
            cmdNewEvent.Text = "New Event"
            cmdDeleteEvent.Text = "Delete Event"
            cmdCancel.Text = "Cancel"
            lblEvents.Text = "Events:"
            lblSuggest.Text = "Name:"
            testosuggerito = "Event:"
            Titolo2 = "New Event"

            MSG145 = "You are going to DELETE: "
            MSG146 = "Are you sure?"
            Titolo3 = "Delete Event"

        End If


        ' Selection state is cleared before listing; the check set by ListaEventi raises
        ' ItemCheck, which sets Eventosel again.
        Eventosel = ""
        nomeProposto = ""
        myresult = 0
        MyIndEventoSel = -1
        myresult = ListaEventi(MyIndEventoSel)

        Exit Sub


    End Sub


    Private Sub lstEvents_ItemCheck(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.ItemCheckEventArgs) Handles lstEvents.ItemCheck
        Dim tt As String
        Dim i As Integer
        Dim MaxMes As Integer
        Dim imax As Integer = -1 'lista event ma con lo stesso nome dell'utente corrente
        Dim N As Integer
        Dim DirInfo As System.IO.DirectoryInfo
        Dim x As Integer
        Dim Elem As System.IO.DirectoryInfo
        Dim abc As String
        ' The name list is rebuilt from scratch on every check change.
        cbNameInEvent.Items.Clear()
        If lstEvents.Items.Count = 0 Then Exit Sub


        'ho premuto
        For i = 0 To lstEvents.Items.Count - 1
            If i <> eventArgs.Index Then
                If lstEvents.GetItemChecked(i) Then lstEvents.SetItemChecked(i, False)

            End If
        Next


        ' The event is read from the selected item, falling back to the first item when nothing is
        ' selected.
        If lstEvents.SelectedItems.Count > 0 Then
            tt = lstEvents.SelectedItems(0).ToString

        Else
            lstEvents.SelectedIndex = 0
            tt = lstEvents.Items(0).ToString

        End If


        Eventosel = tt


        DirInfo = My.Computer.FileSystem.GetDirectoryInfo(My.Application.Info.DirectoryPath & "\Data\" & tt)

        ' A missing event folder is created; if that fails the name list stays empty.
        If (DirInfo.Exists = False) Then
            Try
                DirInfo.Create()

            Catch ex As Exception
                Exit Sub
            End Try
        End If


        i = 0

        For Each Elem In DirInfo.GetDirectories()
            ' Only subfolders whose name contains .MES in any case count; abc is the part before
            ' the first dot.
            If (InStr(1, UCase(Elem.Name), ".MES")) > 0 Then
                abc = Microsoft.VisualBasic.Left(Elem.Name, InStr(1, Elem.Name, ".") - 1)

                ' Names containing an underscore are skipped. Names that equal the user name once
                ' every #digits run is removed, ignoring case, raise imax.
                If InStr(1, abc, "_") = 0 Then
                    'evento E
                    If UCase(ReplaceText("#[0-9]+", "", abc)) = UCase(To2DLogfilename) Then
                        'se eliminiamo i numeri, coincide con il nomeutente
                        imax = imax + 1
                    End If
                    cbNameInEvent.Items.Add(abc)
                    i = i + 1
                    If IsNumeric(abc) AndAlso Integer.TryParse(abc, MaxMes) Then

                        If MaxMes > N Then N = MaxMes
                    End If
                End If

            End If
        Next

        N = N + 1

        ' Example: with user Rossi and folders Rossi.MES and Rossi#1.mes, imax ends at 1 and the
        ' proposal is Rossi#2; with no match imax stays -1 and plain Rossi is proposed.
        If imax < 0 Then
            x = cbNameInEvent.Items.Add(To2DLogfilename)

        Else
            x = cbNameInEvent.Items.Add(To2DLogfilename & "#" & CStr(imax + 1))

        End If
        ' The proposal is added last and shown as the combo's text.
        cbNameInEvent.Text = cbNameInEvent.Items(x).ToString


    End Sub

    ''' <summary>
    ''' Lists every subfolder of Data, preselects the newest and returns how many there are, with
    ''' MyIndEvento receiving the chosen index. Returns 0 without listing if Data cannot be created.
    ''' </summary>
    Private Function ListaEventi(ByRef MyIndEvento As Integer) As Integer
        Dim mydate As Date
        Dim i As Integer
        Dim IND As Integer
        Dim dirinfo As System.IO.DirectoryInfo
        Dim ee As System.IO.DirectoryInfo
        ' Baseline earlier than ordinary folder times, so the first folder normally becomes the
        ' first candidate.
        mydate = New Date(1900, 1, 1)
        lstEvents.Items.Clear()

        dirinfo = My.Computer.FileSystem.GetDirectoryInfo(My.Application.Info.DirectoryPath & "\Data")
        If (dirinfo.Exists = False) Then
            Try
                dirinfo.Create()

            Catch ex As Exception
                Return 0
            End Try
        End If


        i = 0

        IND = -1
        ' With no events, the name list and selection are cleared and 0 is reported.
        If dirinfo.GetDirectories.Length = 0 Then
            ListaEventi = 0
            MyIndEvento = 0
            cbNameInEvent.Items.Clear()
            Eventosel = ""
            Exit Function
        End If


        For Each ee In dirinfo.GetDirectories
            ' Strict comparison: on equal times the folder enumerated first wins.
            If ee.LastWriteTime > mydate Then
                mydate = ee.LastWriteTime
                IND = i
            End If
            lstEvents.Items.Add(ee.Name)
            i = i + 1

        Next

        lstEvents.SelectedIndex = IND
        ListaEventi = (dirinfo.GetDirectories.Length)
        MyIndEvento = IND

        ' Checking the item raises lstEvents_ItemCheck, which fills the name list for this event.
        lstEvents.SetItemChecked(IND, True)
    End Function

    Private Sub cbNameInEvent_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cbNameInEvent.SelectedIndexChanged

    End Sub


    Public Function Filtered_Gestione_MsgBox(ByVal owner As Form, ByVal ApplicationMenu As DataSet, ByVal CommonMenu As DataSet, ByVal LinguaSel As String, ByVal tipo As MsgBoxStyle, ByVal ID As Short, Optional ByVal Arg() As String = Nothing) As MsgBoxResult

        Dim tmp As Boolean


        tmp = twiceCall2Guard
        twiceCall2Guard = True
        ' Passes through to Gestione_MsgBox with the application title as caption.
        Filtered_Gestione_MsgBox = Gestione_MsgBox(owner, My.Application.Info.Title, ApplicationMenu, CommonMenu, LinguaSel, tipo, ID, Arg)
        twiceCall2Guard = tmp

    End Function
    Public Function Filtered_Gestione_InputBox(ByVal owner As Form, ByVal ApplicationMenu As DataSet, ByVal CommonMenu As DataSet, ByVal LinguaSel As String, ByVal ID As Short, ByVal Arg3() As String, ByVal defo As String, ByVal goodkey As String, Optional ByRef cancelinout As Boolean = False, Optional ByVal Parolamode As Boolean = False) As String

        Dim tmp As Boolean


        tmp = twiceCall2Guard
        twiceCall2Guard = True
        ' The answer is trimmed of leading and trailing spaces before it is returned.
        Filtered_Gestione_InputBox = Trim(IxneLor.Dialogs.Gestione_InputBox(owner, My.Application.Info.Title, ApplicationMenu, CommonMenu, LinguaSel, ID, Arg3, defo, goodkey, cancelinout, Parolamode))

        twiceCall2Guard = tmp

    End Function
    ''' <summary>
    ''' vecchia is a regular expression, matched ignoring case, and every match is replaced; for
    ''' example pattern #[0-9]+ with an empty replacement turns Rossi#12 into Rossi.
    ''' </summary>
    Public Function ReplaceText(ByVal vecchia As String, ByVal nuova As String, ByVal stringa As String) As String


        Dim Pattern As String = vecchia
        Dim Replacement As String = nuova
        Dim Input As String = stringa
        Dim rgx As New System.Text.RegularExpressions.Regex(Pattern, _
System.Text.RegularExpressions.RegexOptions.IgnoreCase)
        Dim Result As String

        Result = rgx.Replace(Input, Replacement)

        ReplaceText = Result



    End Function
End Class
