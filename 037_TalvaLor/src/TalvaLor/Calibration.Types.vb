Imports TalvaLor.HelperClasses
Imports TalvaLor.ParametersManagementNew
Imports TalvaLor.Classes.DataStatus
Imports TalvaLor.Classes
Imports GallaNor
Imports VallaLin
Imports TalvaLor
Imports GallaNor.frmMessageBox

Namespace TalvaLor
Partial Public Class Calibration

    Public Enum KeyFieldEnum
        ''' <summary>
        ''' Kept at -1 so it can never collide with the named fields, which count up from 0.
        ''' </summary>
        Undefined = -1
        FactoryName = 0
        DisplayName = 1
        ASAPName = 2
        ' The calibration editor's names of the same fields: the display identifier is the object's VarName, and its
        ' import menus name the three keys by their columns (name, title, key).
        varName = DisplayName
        Identifier = DisplayName
        NameCol = FactoryName
        TitleCol = DisplayName
        KeyCol = ASAPName
        ' The memory interface's (024) default key of its HDR/CRP and CDFX transfers.
        KEY_HDR_CRP = FactoryName
    End Enum
    Public Structure CalibrationInfo
        Public ECURetrievedName As String
        Public ProgressiveMemoryMapCalibration1BasedIndex As Integer
        ''' <summary>
        ''' A new value holds Nothing and 0 until this runs, because a Structure cannot declare a
        ''' parameterless constructor. Afterwards -1 marks a calibration with no place in the memory
        ''' map, since real indices start at 1.
        ''' </summary>
        Public Sub Initialize()
            ECURetrievedName = ""
            ProgressiveMemoryMapCalibration1BasedIndex = -1
        End Sub
    End Structure
    Public Structure CalibraType
        Dim IDInBase1AssolutoSenzaFiltraturaDellaCalibrazioneNelMemoryMap As Integer
        Dim Partenza As ULong
        Dim Arrivo As ULong
        Dim fbs As String
        Dim source As String
    End Structure

#Region ""
    Public Structure Point3d
        Dim X As Double
        Dim z As Double
        Dim y As Double
    End Structure
    Public Structure TypeDati3d
        Dim matrix3d(,) As Point3d
        Dim bp1_min As Double
        Dim value_min As Double
        Dim bp2_min As Double
        Dim bp1_max As Double
        Dim value_max As Double
        Dim bp2_max As Double
    End Structure

#End Region

End Class
End Namespace
