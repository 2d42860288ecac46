Namespace MelriZa
'Classe concepita per memorizzare quali sono gli oggetti grafici adibiti alla gestione della scrittura
'del relaivo indirizzo. nascita della classe,classD nella speranza di evitare quella confusione
'che si è creatoa livello di Freedom_Output.vb, Manual_Jog.vb,Start_Curve.vb e così via.
Public Class ValueWriterClass

    ''' <summary>
    ''' Key given at construction; it is also passed to the slider.
    ''' </summary>
    Private _key As String

    Private _writerEnabled As Boolean
    Private _textEdit As TextBox
    Private _sliderEdit As Controllo_SliderDouble2

    ''' <summary>
    ''' Costruttore con key
    ''' </summary>
    ''' <param name="in_key"></param>
    Public Sub New(ByVal in_key As String)
        _key = in_key
        ' Default controls are created so both properties hold an instance until replaced.
        _textEdit = New TextBox()
        _sliderEdit = New Controllo_SliderDouble2(in_key)
    End Sub

    Public Property Enabled() As Boolean
        Get
            Return _writerEnabled
        End Get
        Set(Value As Boolean)
            _writerEnabled = Value
        End Set
    End Property

    Public Property EditFreedomTextBox() As TextBox
        Get
            Return _textEdit
        End Get
        Set(Value As TextBox)
            _textEdit = Value
        End Set
    End Property

    Public Property EditFreedomSlider() As Controllo_SliderDouble2
        Get
            Return _sliderEdit
        End Get
        Set(Value As Controllo_SliderDouble2)
            _sliderEdit = Value
        End Set
    End Property

    ''' <summary>
    ''' Disabilita TEXTEDITFREEDOM e SLIDER associati
    ''' </summary>
    Public Sub disabilitaOggettiFreedomAssociatiAlControllo()
        ' Only clears the flag and hides both controls. They stay allocated and can be shown
        ' again.
        _writerEnabled = False
        _textEdit.Visible = False '' We wanna hide the corrispondent TEXTEDITFREEDOM
        _sliderEdit.Visible = False   '' hide the SLIDER
    End Sub
End Class

End Namespace
