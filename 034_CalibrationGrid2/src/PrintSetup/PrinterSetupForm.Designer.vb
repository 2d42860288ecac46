Namespace PrintSetup
Partial Class PrinterSetupForm
  Inherits System.Windows.Forms.Form

  Public WithEvents _layoutOptionZeroRadio As System.Windows.Forms.RadioButton
  Public WithEvents _captionLabelFive As System.Windows.Forms.Label
  Public WithEvents _captionLabelFour As System.Windows.Forms.Label
  Public WithEvents _captionLabelThree As System.Windows.Forms.Label
  Public WithEvents _captionLabelTwo As System.Windows.Forms.Label
  Public WithEvents _outputDeviceGroup As System.Windows.Forms.GroupBox
  Public WithEvents _sortByVariableCheck As System.Windows.Forms.CheckBox
  Public WithEvents _sortByGroupCheck As System.Windows.Forms.CheckBox
  Public WithEvents _orderGroup As System.Windows.Forms.GroupBox
  Public WithEvents _optionTwoCheck As System.Windows.Forms.CheckBox
  Public WithEvents _separatorBox As System.Windows.Forms.TextBox
  Public WithEvents _captionLabelOne As System.Windows.Forms.Label
  Public WithEvents _tableFormatGroup As System.Windows.Forms.GroupBox
  Public WithEvents _includedLettersBoxTwo As System.Windows.Forms.TextBox
  Public WithEvents _includedLettersBoxOne As System.Windows.Forms.TextBox
  Public WithEvents _includedLettersBoxZero As System.Windows.Forms.TextBox
  Public WithEvents _captionLabelZero As System.Windows.Forms.Label
  Public WithEvents _filterGroup As System.Windows.Forms.GroupBox
  Public WithEvents _groupsBox As System.Windows.Forms.ComboBox
  Public WithEvents _exportMapsCheck As System.Windows.Forms.CheckBox
  Public WithEvents _exportCurvesCheck As System.Windows.Forms.CheckBox
  Public WithEvents _exportValuesCheck As System.Windows.Forms.CheckBox
  Public WithEvents _exportLimitsCheck As System.Windows.Forms.CheckBox
  Public WithEvents _groupToPrintLabel As System.Windows.Forms.Label
  Public WithEvents _sectionsGroup As System.Windows.Forms.GroupBox
  Public WithEvents _cancelButton As System.Windows.Forms.Button
  Public WithEvents _printButton As System.Windows.Forms.Button
  Public WithEvents _allGroupsLabel As System.Windows.Forms.Label
End Class
End Namespace
