' Turns a formula whose channel references are written as {device,field} into a value by filling
' in each channel's last read value and passing the result to an evaluator. SetFormula must be
' called first. It resets state and runs GetChannelList, which builds channelList and
' CleanFormula, where each reference becomes its list index such as {0}. GetCalculatedChannelValue
' and VerificaCondizione then replace each index with the channel's value and evaluate the text.
' The first returns the raw result and the second writes a text report. A failure while building
' the list leaves the object disabled, so the value methods return Nothing.
Imports BRISATIXCommLibrary
Imports BRISATIXDbClassLibrary
Imports RemoteDeviceManagementInterface
Imports Remotable32AgentInterface
Imports BRISATIXBaseClassLibrary
Imports LandaVik
Imports IxneLor
Imports GallaNor

Namespace MelriZa
Public Class CalculatedChannel
    Implements IDisposable
    Protected disposed As Boolean = False
    ''' <summary>
    ''' Filled by the most recent device read. GetChannelList replaces it for each reference and
    ''' disposes it once that reference's channel is built.
    ''' </summary>
    Private Ds1 As DataSet
    Private Xml1 As String
    ''' <summary>
    ''' Set from the AntiDeadLockExitFlag output of the device read and passed on to the main-device
    ''' property lookup.
    ''' </summary>
    Private FullDb1 As Boolean

    Private ON_line_mode As Boolean

    Private ReadOnly JalvaNoObj As JalvaNo
    Private ReadOnly BRISATIXCommObj As SyneBex

    Private MyRemotableDatabaseManagementInterfaceObj As IRemoteDeviceManagementInterface
    Private MyRemotable32AgentInterfaceObj As IRemotable32AgentInterface
    Private mylines As List(Of String)


    Private WithEvents Evaluator1 As New Evaluator
    Private WithEvents EvaluatorTest As New Evaluator
    ''' <summary>
    ''' Formula is the text as given. CleanFormula is that text with references replaced by channel
    ''' indices, and stays empty until GetChannelList succeeds. SubstitutedFormula holds the last
    ''' version with values filled in.
    ''' </summary>
    Private Formula As String
    Private CleanFormula As String
    Private SubstitutedFormula As String

    ''' <summary>
    ''' A channel's position in this list is the number written in braces in CleanFormula, so the
    ''' list must not be reordered between GetChannelList and evaluation.
    ''' </summary>
    Public channelList As List(Of TalvaLor.OnTheFlyChannel)
    Private ReadChannelAs As List(Of String)
    ''' <summary>
    ''' True only when GetChannelList succeeded, unless it is overridden through Enabled. Both
    ''' evaluation methods return early while it is false.
    ''' </summary>
    Private xEnabled As Boolean 'Channel properties

    ''' <summary>
    ''' Last value returned by GetCalculatedChannelValue. It is Nothing when a reading was missing.
    ''' </summary>
    Public currentResult As Object

    Private disposedValue As Boolean

    ''' <summary>
    ''' Stores the collaborators only. With xEnabled false, every evaluation returns early until
    ''' SetFormula is called.
    ''' </summary>
    Public Sub New(ByVal in_JalvaNoObj As JalvaNo, ByVal in_BRISATIXCommObj As SyneBex, ByVal in_MyRemotableDatabaseManagementInterfaceObj As IRemoteDeviceManagementInterface, ByVal in_MyRemotable32AgentInterfaceObj As IRemotable32AgentInterface, ByVal in_mylines As List(Of String))
        JalvaNoObj = in_JalvaNoObj
        BRISATIXCommObj = in_BRISATIXCommObj
        MyRemotableDatabaseManagementInterfaceObj = in_MyRemotableDatabaseManagementInterfaceObj
        MyRemotable32AgentInterfaceObj = in_MyRemotable32AgentInterfaceObj
        mylines = in_mylines

        ON_line_mode = False
        Formula = ""
        CleanFormula = ""
        SubstitutedFormula = ""
        currentResult = Nothing
        ReadChannelAs = New List(Of String)

        channelList = New List(Of TalvaLor.OnTheFlyChannel)()
        xEnabled = False
    End Sub

    Public Sub SetFormula(ByVal in_On_Line_mode As Boolean, ByVal in_formula As String, ByVal ForceStaticTableRead As Boolean,
                          ByVal AlterParameter As LorneNex.AlterDeviceEnum)

        ' All derived state is cleared before rebuilding, so a failed rebuild cannot keep channels
        ' or a clean formula from a previous formula.
        ON_line_mode = in_On_Line_mode
        Formula = in_formula
        CleanFormula = ""
        SubstitutedFormula = ""
        currentResult = Nothing
        ReadChannelAs = New List(Of String)

        channelList = New List(Of TalvaLor.OnTheFlyChannel)()
        xEnabled = GetChannelList(ForceStaticTableRead, AlterParameter)

    End Sub

    ''' <summary>
    ''' Enabled can be set to True after a failed GetChannelList. CleanFormula is then empty, so the
    ''' evaluation methods still return early.
    ''' </summary>
    Public Property Enabled As Boolean
        Get
            Return xEnabled
        End Get
        Set(ByVal value As Boolean)
            xEnabled = value
        End Set
    End Property


    ''' <summary>
    ''' Loads the device description into a fresh Ds1 through MyRead_DEVICE_MACRO, using the name
    ''' with CleanMultiDeviceSuffix applied. Returns False when the read fails.
    ''' </summary>
    Private Function ReadDeviceIntoStaticSaveddatatable(ByVal basedevicename As String, ByVal e As LandaVik.LorneNex.AlterDeviceEnum) As Boolean
        Ds1 = New DataSet
        Dim WasSuccess As Boolean
        Dim SystemFilesChecksumOK As New Boolean
        Dim manageExceptions As Boolean = False
        Dim ErrorMessage As String = ""
        Dim AntiDeadLockExitFlag As Boolean = False
        Dim ContextIsOk As Boolean = False

        If JalvaNoObj.MyRead_DEVICE_MACRO(MyRemotableDatabaseManagementInterfaceObj, MyRemotable32AgentInterfaceObj, e, Ds1, LandaVik.ECTDeviceFunctions.CleanMultiDeviceSuffix(basedevicename), WasSuccess, SystemFilesChecksumOK, manageExceptions, ErrorMessage, False, AntiDeadLockExitFlag, ContextIsOk, False, True) Then
            FullDb1 = AntiDeadLockExitFlag
            Xml1 = JalvaNoObj.Xmlforce(basedevicename)
            Return True
        Else
            Return False
        End If
    End Function


    ''' <summary>
    ''' Walks the formula one brace pair at a time, resolves each device, reads it, builds a channel
    ''' for its field and rewrites the reference as the channel's index. For example, "{D1,TEMP} *
    ''' {D2,*3} + 1" becomes "{0} * {1} + 1" with two channels. Any failure exits with the default
    ''' False, leaving CleanFormula unchanged and channelList holding only the channels built before
    ''' the failure.
    ''' </summary>
    Public Function GetChannelList(ByVal ForceStaticTableRead As Boolean, ByVal AlterParameter As LorneNex.AlterDeviceEnum) As Boolean
        Dim ELF_Oriented As Boolean
        Dim IsMainDevice As Boolean = False
        Dim currentLanguage As Integer
        channelList.Clear()
        BRISATIXBaseClassLibrary.EvneZa.GetCurrentLanguageIndexCode(currentLanguage)


        ' substitution of the channel references in the formula, e.g. {device_id,field} * {device_id,field} + 1
        Dim TempResult As String = ""
        Dim scanPosition As Integer = 1
        Dim startOfTitlePosition As Integer = 0

        ' No formula set means the result is False and no channels are built.
        If Formula Is Nothing Then Exit Function

        Dim WorkingFormula As String = Formula
        Do
            EstrapolaStringaFraDelimitatori(scanPosition, WorkingFormula, "{", "}", TempResult, scanPosition, startOfTitlePosition, StringComparison.Ordinal)
            ' A scanPosition of 0 means no further brace pair was found.
            If scanPosition = 0 Then Exit Do

            Dim parameters As String() = Split(TempResult, ",")
            ' A reference must have exactly a device and a field. Text such as "{D1}" or
            ' "{D1,A,B}" aborts the whole list.
            If parameters.Length = 2 Then
                Dim device_id As String = parameters(0).Trim
                Dim Device_key As String = JalvaNoObj.GetDevice_DeviceKeyWITHMultipleID_FromDeviceIDInAnyForm(device_id).ToUpper
                Dim BaseDeviceNameFromDeviceKey As String = ""
                Dim FullDeviceNameFromDeviceKey_with_ELF_FullPath As String = ""
                Dim DeviceDescription As String = ""
                JalvaNoObj.Get_From_AnyFormDeviceName_the_BaseForm_WithoutELF_FullPath_AND_FullForm_WithELF_FullPath_AND_Description_OF_SPECIFICDEVICE_OR_MAINDEVICE_OR_DEFAULTFORM(Device_key, BaseDeviceNameFromDeviceKey, FullDeviceNameFromDeviceKey_with_ELF_FullPath, DeviceDescription)

                ' ------------------standard channels---------------
                If ReadDeviceIntoStaticSaveddatatable(FullDeviceNameFromDeviceKey_with_ELF_FullPath, AlterParameter) Then
                    Dim maindevice_prop As String = ""

                    'procedura che restituisce tutta la struttura della periferica: mainDevice + struttura SpecificDevice o singolo specificDevice
                    BRISATIXBaseClassLibrary.DeviceProperties.Get_MainDevice_Properties_ByDeviceName(MyRemotable32AgentInterfaceObj,
                                                                                      JalvaNoObj,
                                                                                      BRISATIXCommObj,
                                                                                      mylines,
                                                                                      ON_line_mode,
                                                                                      IsMainDevice,
                                                                                      True,
                                                                                      ForceStaticTableRead,
                                                                                      Ds1,
                                                                                      FullDb1,
                                                                                      FullDeviceNameFromDeviceKey_with_ELF_FullPath,
                                                                                      maindevice_prop)

                    ' maindevice_prop, filled by the property lookup, is the key into DevIDVAR for
                    ' the ELF-oriented flag that channel initialisation needs.
                    ELF_Oriented = BRISATIXCommObj.DevIDVAR.Item(maindevice_prop).ElfOriented
                    Dim FieldName As String = parameters(1).Trim
                    ' A field written as "*12" is reduced to "12". A star followed by non-numeric
                    ' text, such as "*X", is kept as written.
                    If FieldName.StartsWith("*") And FieldName.Length > 1 Then
                        If IsNumeric(FieldName.Substring(1)) Then
                            FieldName = FieldName.Substring(1)
                        End If
                    End If

                    Dim channel As New TalvaLor.OnTheFlyChannel(BRISATIXCommObj)
                    If channel.InitAsChannel(FieldName, Ds1, Device_key, ELF_Oriented, currentLanguage, ON_line_mode, "") Then
                        Dim myLength As Integer = channel.GetNBytes
                        ' Only channels with a positive byte count are accepted. A count of zero
                        ' stops the scan and the method reports failure.
                        If myLength > 0 Then 'numerico/a
                            channelList.Add(channel)
                            ' Replaces this reference once with the index the channel has just
                            ' received. For example, the first accepted channel turns "{D1,TEMP}"
                            ' into "{0}".
                            SostituisciStringaUnaVolta(WorkingFormula, "{" & TempResult & "}", "{" & Trim(CStr(channelList.Count - 1)) & "}")
                        Else
                            'ho finito
                            Exit Function
                        End If
                    Else
                        Exit Function
                    End If
                    Ds1.Dispose()
                Else
                    Exit Function
                End If
            Else
                Exit Function
            End If
        Loop While scanPosition > 0
        ' CleanFormula is published only after every reference has been converted.
        CleanFormula = WorkingFormula
        Return True
    End Function

    ''' <summary>
    ''' Returns False both when the formula evaluates to false and when no Boolean is produced
    ''' (disabled object, missing reading or non-Boolean result), so callers cannot tell these cases
    ''' apart.
    ''' </summary>
    Public Function GetCalculatedChannelBooleanResult(Optional ByRef condizioneAggiornata As String = "") As Boolean
        Dim res As Object = GetCalculatedChannelValue(condizioneAggiornata)
        If TypeOf (res) Is Boolean Then
            Return CBool(res)
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' condizioneAggiornata receives the formula with values substituted, even when evaluation is
    ''' skipped. Returns Nothing when the object is disabled, when there is no clean formula, when a
    ''' token is not a valid channel index, or when any channel lacks a good last reading.
    ''' </summary>
    Public Function GetCalculatedChannelValue(Optional ByRef condizioneAggiornata As String = "") As Object
        Dim errlist As List(Of String)
        Dim result As Object = Nothing
        Dim currenttoken As String = ""
        Dim scanposition As Integer
        Dim startoftitleposition As Integer


        If Not xEnabled Then
            Return result
        End If

        If CleanFormula Is Nothing Then
            Return result
        End If

        If CleanFormula = "" Then
            Return result
        End If

        condizioneAggiornata = CleanFormula

        Dim everything_is_Present As Boolean = True
        Do
            'prendo um token
            EstrapolaStringaFraDelimitatori(1, condizioneAggiornata, "{", "}", currenttoken, scanposition, startoftitleposition, StringComparison.Ordinal)
            If scanposition = 0 Then Exit Do


            Dim chartosubstitute As String
            Dim everything_is_Present_ItemByItem As Boolean
            Dim channelIndex As Integer = 0
            Try
                ' Val reads the leading number of the token, so "1" gives index 1.
                channelIndex = CInt(Val(currenttoken))
            Catch ex As Exception
                CommonModuleAC.SuperDebugPrint(ex.Message)
                Return result
            End Try

            ' An index outside channelList aborts with Nothing.
            If channelIndex < 0 Or channelIndex > (channelList.Count - 1) Then
                Return result
            End If

            'sostituisco il token col rispettivo valore ottenuto da readchannel
            everything_is_Present_ItemByItem = channelList.Item(channelIndex).GetUEsitoUltimaLettura
            If everything_is_Present_ItemByItem Then
                If channelList.Item(channelIndex).GetValueIsString Then
                    chartosubstitute = Virgolette() & channelList.Item(channelIndex).GetUltimoValoreStringaLetto & Virgolette()
                Else
                    Dim Temp As Double = channelList.Item(channelIndex).GetUltimoValoreNumericoLetto
                    ' Formats with up to six decimals and at least one integer digit, then turns a
                    ' comma separator into a dot so the evaluator gets the same text in any
                    ' culture. For example, 1234.5678919 becomes "1234.567892" and 0.5 becomes
                    ' "0.5".
                    chartosubstitute = Replace(Format(Temp, "##############0.######"), ",", ".")
                End If
            Else
                ' A channel without a good reading is shown as "#" and evaluation is skipped. The
                ' token is still replaced so the scan can move on.
                chartosubstitute = "#"
                everything_is_Present = False
            End If
            SostituisciStringaUnaVolta(condizioneAggiornata, "{" & currenttoken & "}", chartosubstitute)
        Loop While scanposition > 0
        SubstitutedFormula = condizioneAggiornata

        If everything_is_Present Then
            errlist = New List(Of String)
            ' This is the only place the evaluator runs. The errors it collects in errlist are not
            ' returned.
            result = Evaluator1.Eval(condizioneAggiornata, errlist)
        Else
            result = Nothing
        End If

        currentResult = result
        Return result
    End Function

    ''' <summary>
    ''' Performs the same substitution as GetCalculatedChannelValue but evaluates with EvaluatorTest
    ''' and writes a report into OutputTextBox. The report is "" when disabled, "X" without a clean
    ''' formula, the substituted formula alone when a reading is missing, and the error lines
    ''' whenever the evaluator reports any. Otherwise it is "?" for no result, "Not boolean!" for a
    ''' non-Boolean result, or the substituted formula followed by a Result = TRUE or FALSE line.
    ''' </summary>
    Public Sub VerificaCondizione(ByRef OutputTextBox As String)
        Dim errlist As List(Of String)
        Dim currenttoken As String = ""
        Dim scanposition As Integer
        Dim startoftitleposition As Integer

        If Not xEnabled Then
            OutputTextBox = ""
            Exit Sub
        End If

        If CleanFormula Is Nothing Then
            OutputTextBox = "X"
            Exit Sub
        End If

        If CleanFormula = "" Then
            OutputTextBox = "X"
            Exit Sub
        End If

        Dim condizioneAggiornata As String
        condizioneAggiornata = CleanFormula

        Dim everything_is_Present As Boolean = True
        Do
            'prendo um token
            EstrapolaStringaFraDelimitatori(1, condizioneAggiornata, "{", "}", currenttoken, scanposition, startoftitleposition, StringComparison.Ordinal)

            If scanposition = 0 Then Exit Do

            Dim chartosubstitute As String
            Dim everything_is_Present_ItemByItem As Boolean

            Dim channelIndex As Integer = 0
            Try
                channelIndex = CInt(Val(currenttoken))
            Catch ex As Exception
                CommonModuleAC.SuperDebugPrint(ex.Message)
                ' On an invalid token the method exits without assigning, so OutputTextBox keeps
                ' whatever the caller passed in.
                Exit Sub
            End Try

            If channelIndex < 0 Or channelIndex > (channelList.Count - 1) Then
                Exit Sub
            End If

            'sostituisco il token col rispettivo valore ottenuto da readchannel
            everything_is_Present_ItemByItem = channelList.Item(channelIndex).GetUEsitoUltimaLettura
            If everything_is_Present_ItemByItem Then
                If channelList.Item(channelIndex).GetValueIsString Then
                    chartosubstitute = Virgolette() & channelList.Item(channelIndex).GetUltimoValoreStringaLetto & Virgolette()
                Else
                    Dim Temp As Double = channelList.Item(channelIndex).GetUltimoValoreNumericoLetto
                    chartosubstitute = Replace(Format(Temp, "##############0.######"), ",", ".")
                End If
            Else
                chartosubstitute = "#"
                everything_is_Present = False
            End If
            SostituisciStringaUnaVolta(condizioneAggiornata, "{" & currenttoken & "}", chartosubstitute)
        Loop While scanposition > 0
        SubstitutedFormula = condizioneAggiornata

        If everything_is_Present Then
            errlist = New List(Of String)
            Dim result As Object = Nothing
            result = EvaluatorTest.Eval(condizioneAggiornata, errlist)

            If result Is Nothing Then
                If errlist.Count > 0 Then
                    OutputTextBox = DaListaAStringaAcapo(errlist)
                Else
                    OutputTextBox = "?"
                End If
            Else
                ' Evaluator errors are reported even when a result was produced.
                If errlist.Count > 0 Then
                    OutputTextBox = DaListaAStringaAcapo(errlist)
                Else
                    If TypeOf (result) Is Boolean Then
                        OutputTextBox = SubstitutedFormula
                        If CBool(result) Then
                            OutputTextBox &= vbCrLf & "Result = TRUE"
                        Else
                            OutputTextBox &= vbCrLf & "Result = FALSE"
                        End If
                    Else
                        OutputTextBox = "Not boolean!"
                    End If
                End If
            End If
        Else
            OutputTextBox = SubstitutedFormula
        End If
    End Sub

    ''' <summary>
    ''' Releases only Ds1, and only when called from Dispose. disposedValue is set either way, so
    ''' later calls do nothing.
    ''' </summary>
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
                If Ds1 IsNot Nothing Then Ds1.Dispose()
            End If
        End If
        Me.disposedValue = True
    End Sub

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

End Class
End Namespace
