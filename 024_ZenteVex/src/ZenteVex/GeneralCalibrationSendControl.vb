' Stores the given calibration category and rebuilds the grid as an empty, disabled table with a
' hidden check column followed by localized name, date and size columns.
Imports System.Windows.Forms
Imports LandaVik.LorneNex

Namespace ZenteVex
Public Class GeneralCalibrationSendControl
	Public Property CalibrationCategoryProperty As SoftwareCategory

	Public Sub Initialize(CalibrationCategory As SoftwareCategory)
		CalibrationCategoryProperty = CalibrationCategory

		' The grid is disabled and cleared of rows and columns, so each call starts from an empty
		' table.
		GeneralCalibrationList.Enabled = False
		GeneralCalibrationList.Rows.Clear()
		GeneralCalibrationList.Columns.Clear()

		GeneralCalibrationList.Columns.Add("Check", "")
		' The check column keeps the first position but is hidden.
		GeneralCalibrationList.Columns("Check").Visible = False
		GeneralCalibrationList.Columns.Add("Name", DeviceGridHelpers.DeviceGridUtilities.GetLocalizedMenuItem("Common", "COLUMN_FILE_NAME", Nothing))
		GeneralCalibrationList.Columns.Add("Date", DeviceGridHelpers.DeviceGridUtilities.GetLocalizedMenuItem("Common", "COLUMN_DATE", Nothing))
		GeneralCalibrationList.Columns.Add("Size", DeviceGridHelpers.DeviceGridUtilities.GetLocalizedMenuItem("Common", "COLUMN_SIZE", Nothing))

	End Sub
End Class
End Namespace
