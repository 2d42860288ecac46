' Builds the caption and tooltip of a calibration editor's main group box from a descriptor
' object, and gives a tree element style a fixed red square border.
Imports DevComponents.Tree
Imports GallaNor
Imports App.State


Namespace CalibrationGrid2
Partial Friend Module CalibrationGridModule


#Region "Public Sub and Functions - array calibrazione"

  Public Sub UpdateObjectLabel(ByVal e As Integer, ByVal m As Integer)
    Dim Temp As String

    ' The same e indexes both Calibrations and CalibrationEditors, and m picks the object. The
    ' language index is shifted by one before lookup, and the DirectCast requires the entry to be
    ' an OggettoDescrittoreClass.
    Temp = DirectCast(ApplicationState.Calibrations(e).OGGETTI_ARRAY(m), OggettoDescrittoreClass).DescrizioneOggetto(ApplicationState.LanguageIndex + 1) & FormatUnitSuffix(ApplicationState.Calibrations(e).OGGETTI_ARRAY(m))
    ApplicationState.CalibrationEditors(e).GroupBoxPrincipaleArrayCalibrazione.Text = Temp
    ApplicationState.CalibrationEditors(e).GetToolTip().SetToolTip(ApplicationState.CalibrationEditors(e).GroupBoxPrincipaleArrayCalibrazione, DirectCast(ApplicationState.Calibrations(e).OGGETTI_ARRAY(m), OggettoDescrittoreClass).DisplayIdentifierOggetto(ApplicationState.LanguageIndex + 1))

  End Sub


#End Region


#Region "Public Sub and Functions - array strumenti"

  ''' <summary>
  ''' Overwrites any existing border settings on e, making the left edge thicker than the other
  ''' three.
  ''' </summary>
  Public Sub ApplyBorderStyle(ByVal e As ElementStyle)
    e.BorderBottom = eStyleBorderType.Solid
    e.BorderBottomWidth = 3
    e.BorderColor = Color.Red
    e.BorderLeft = eStyleBorderType.Solid
    e.BorderLeftWidth = 5
    e.BorderRight = eStyleBorderType.Solid
    e.BorderRightWidth = 3
    e.BorderTop = eStyleBorderType.Solid
    e.BorderTopWidth = 3
    e.CornerDiameter = 0
    e.CornerType = eCornerType.Square
  End Sub

#End Region


End Module
End Namespace
