' Shows an About dialog filled from application metadata. Either constructor lays out the designer
' controls, moves the form to the screen under the mouse, loads the disclaimer into the license
' box and prefixes its group title, then copies the metadata into the private structure. The Load
' handler later reads that structure to set the caption and labels, so constructor values must be
' in place before the form is shown. Escape or the OK button closes the form.
Imports System.IO
Namespace IxneLor
Partial Public NotInheritable Class AboutBox

    Declare Function SetProcessDPIAware Lib "user32.dll" Alias "SetProcessDPIAware" () As Boolean

    ''' <summary>
    ''' Written only by the constructors; because it is a structure field, the With blocks write
    ''' into this field directly.
    ''' </summary>
    Private AssemblyInfo As MyAssemblyInfo

    Public Structure MyAssemblyInfo
        Public Title As String
        Public AssemblyName As String
        Public ProductName As String
        Public AppVersion As String
        Public Copyright As String
        Public CompanyName As String
        Public Description As String
    End Structure

    Private Sub AboutBox_FormClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs) Handles MyBase.FormClosed
    End Sub


    ''' <summary>
    ''' Gives Escape the same effect as the OK button.
    ''' </summary>
    Private Sub AboutBox_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles Me.KeyDown
        Select Case e.KeyCode
            Case Keys.Escape
                Me.Close()
        End Select
    End Sub

    Private Sub AboutBox_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load

        ' Imposta il titolo della form.
        Dim ApplicationTitle As String
        ' VB treats Nothing as equal to "", so a missing title also falls back to the assembly
        ' name without its extension, e.g. "Tool.exe" gives the caption "About Tool".
        If AssemblyInfo.Title <> "" Then
            ApplicationTitle = Trim(AssemblyInfo.Title)
        Else
            ApplicationTitle = Trim(System.IO.Path.GetFileNameWithoutExtension(AssemblyInfo.AssemblyName))
        End If
        Me.Text = String.Format("About {0}", ApplicationTitle)
        ' Inizializza tutte le etichette.
        Me.LabelProductName.Text = Trim(AssemblyInfo.ProductName)
        ' Trim runs after formatting, so an empty version yields "Version" rather than "Version ".
        Me.LabelVersion.Text = Trim(String.Format("Version {0}", AssemblyInfo.AppVersion))
        Me.LabelCopyright.Visible = False ' mettere =Trim(AssemblyInfo.Copyright) per visualizzare
        ' Fixed text; the CompanyName field and constructor argument are not read here.
        Me.LabelCompanyName.Text = Trim("Sample Automation Corp")
        Me.TextBoxDescription.Text = Trim(AssemblyInfo.Description)

    End Sub

    Private Sub OKButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles OKButton.Click
        Me.Close()
    End Sub

    Public Sub New(ByVal InApplication_Info As Microsoft.VisualBasic.ApplicationServices.AssemblyInfo)

        ' Chiamata richiesta dalla finestra progettazione.
        InitializeComponent()

        Dim Screen1 As Screen
        Screen1 = Screen.FromPoint(Cursor.Position)
        ' Picks the screen under the mouse and moves the form onto its top-left corner at its own
        ' size (Mono holds no form to its MaximumSize, so the screen's whole bounds filled it).
        Me.Location = Screen1.Bounds.Location

        Me.TextBoxLicense.Text = My.Resources.disclaimer

        Me.LicenseAgreementGroupBox.Text = String.Concat("Sample Automation Corp ", Me.LicenseAgreementGroupBox.Text)

        Me.LicenseAgreementGroupBox.Visible = True
        ' Sets row 7 of the layout table to a height of 100, in the units its SizeType gives, so
        ' the now visible license group has space.
        Me.glayout.RowStyles(7).Height = 100

        ' Aggiunge eventuali istruzioni di inizializzazione dopo la chiamata di InitializeComponent().
        With AssemblyInfo
            .AppVersion = InApplication_Info.Version.ToString
            .AssemblyName = InApplication_Info.AssemblyName
            .CompanyName = "Sample Automation Corp"
            .Copyright = InApplication_Info.Copyright
            .Description = InApplication_Info.Description
            .ProductName = InApplication_Info.ProductName
            .Title = InApplication_Info.Title
        End With

    End Sub

    ''' <summary>
    ''' Takes the metadata as separate strings; CompanyName reaches only the license group title,
    ''' while the structure keeps the fixed company name.
    ''' </summary>
    Public Sub New(ByVal AssemblyName As String, ByVal Title As String, ByVal AppVersion As String, ByVal CompanyName As String, ByVal Copyright As String, ByVal Description As String, ByVal ProductName As String, Optional ByVal ShowDisclaimer As Boolean = True)

        ' Chiamata richiesta dalla finestra progettazione.
        InitializeComponent()

        Dim Screen1 As Screen
        Screen1 = Screen.FromPoint(Cursor.Position)
        Me.Location = Screen1.Bounds.Location

        Me.TextBoxLicense.Text = My.Resources.disclaimer
        ' A company "X" and a designer title "License" give "X License".
        Me.LicenseAgreementGroupBox.Text = String.Concat(CompanyName, " ", Me.LicenseAgreementGroupBox.Text)

        Me.LicenseAgreementGroupBox.Visible = True
        Me.glayout.RowStyles(7).Height = 100

        ' Aggiunge eventuali istruzioni di inizializzazione dopo la chiamata di InitializeComponent().
        With AssemblyInfo
            .AppVersion = AppVersion
            .AssemblyName = AssemblyName
            .CompanyName = "Sample Automation Corp"
            .Copyright = Copyright
            .Description = Description
            .ProductName = ProductName
            .Title = Title
        End With

    End Sub

End Class
End Namespace
