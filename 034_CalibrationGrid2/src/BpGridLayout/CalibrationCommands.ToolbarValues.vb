' Shows, hides and fills the value readouts on a calibration editor's online toolbar.
' UpdateToolbarValueVisibility decides from the calibration's animation flags and from the
' selected object which readout groups appear: horizontal, vertical and related channel, along
' with the BUTTON201 item. SetRelatedChannelValues and SetValueTexts then write formatted numbers
' into those readouts, widening an item through FitItemWidthToText when its text needs more room.
' Every member reaches its data through ApplicationState indexed by the editor number e, so
' Calibrations(e) and CalibrationEditors(e) must describe the same calibration. Toolbar items are
' looked up by name on ToolStripOnLine at each use, and each result is used directly.
Imports App.State
Imports LandaVik

Namespace BpGridLayout
Partial Module CalibrationCommands


	''' <summary>
	''' The readouts are shown only when the calibration has animation both available and active;
	''' otherwise the Else branch hides every readout item and BUTTON201. The argument m indexes
	''' OGGETTI_ARRAY and selects the object whose Bp2Count and reference channel decide the
	''' vertical and related-channel groups.
	''' </summary>
	Public Sub UpdateToolbarValueVisibility(ByVal e As Integer, ByVal m As Integer)

		  ' Devo settare le labels
		  If ApplicationState.Calibrations(e).animation_is_available And ApplicationState.Calibrations(e).animation_is_active Then

             ApplicationState.CalibrationEditors(e).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(e).ToolStripOnLine.Items("BUTTON201"), True)

            Dim pichforResource() As String = Nothing
            Dim GridTextVerticalValueForResource As String = ""
            Dim GridTextHorizontalValueForResource As String = ""

            ' The grid's top-left header cell carries the axis captions separated by a backslash,
            ' so that cell must hold a value before this runs, or ToString is called on Nothing.
            Dim GridTextHorizontalValue As String = CType(ApplicationState.CalibrationEditors(e).Grid_New, DataGridView).TopLeftHeaderCell.Value.ToString  ' prendo dalla topleftheadercell
            pichforResource = GridTextHorizontalValue.Split("\"c)

            ' For a header text such as "Speed \ Load", Split gives "Speed " and " Load": the
            ' trimmed second part, "Load", becomes the horizontal label and the first, "Speed",
            ' the vertical one. Text with no backslash yields one part, used as the horizontal
            ' label, and the vertical label stays empty. Parts after the second are ignored.
            If pichforResource.Length = 1 Then
                GridTextHorizontalValueForResource = pichforResource(0).Trim
            ElseIf pichforResource.Length > 1 Then
                GridTextHorizontalValueForResource = pichforResource(1).Trim
                GridTextVerticalValueForResource = pichforResource(0).Trim
            End If

            ApplicationState.CalibrationEditors(e).GetTooStripItemFromName(ApplicationState.CalibrationEditors(e).ToolStripOnLine, "HorizontalValueSeparator").Visible = True
            ApplicationState.CalibrationEditors(e).GetTooStripItemFromName(ApplicationState.CalibrationEditors(e).ToolStripOnLine, "HorizontalValueLabel").Visible = True
            ApplicationState.CalibrationEditors(e).GetTooStripItemFromName(ApplicationState.CalibrationEditors(e).ToolStripOnLine, "HorizontalValueLabel").Text = GridTextHorizontalValueForResource
            ' The value items are reset to width 70 each time the readouts are shown;
            ' FitItemWidthToText can later only make them wider than this.
            ApplicationState.CalibrationEditors(e).GetTooStripItemFromName(ApplicationState.CalibrationEditors(e).ToolStripOnLine, "HorizontalValue").Width = 70
            ApplicationState.CalibrationEditors(e).GetTooStripItemFromName(ApplicationState.CalibrationEditors(e).ToolStripOnLine, "HorizontalValue").Visible = True


            ' The vertical group is shown only when the selected object's Bp2Count is above 1. The
            ' vertical label text is still assigned when the group is hidden, so it is ready if
            ' the group appears later.
            Dim showvertical As Boolean = (CType(ApplicationState.Calibrations(e).OGGETTI_ARRAY(m), GallaNor.OggettoDescrittoreClass).Bp2Count > 1)

            ApplicationState.CalibrationEditors(e).GetTooStripItemFromName(ApplicationState.CalibrationEditors(e).ToolStripOnLine, "VerticalValueSeparator").Visible = showvertical
            ApplicationState.CalibrationEditors(e).GetTooStripItemFromName(ApplicationState.CalibrationEditors(e).ToolStripOnLine, "VerticalValueLabel").Visible = showvertical
            ApplicationState.CalibrationEditors(e).GetTooStripItemFromName(ApplicationState.CalibrationEditors(e).ToolStripOnLine, "VerticalValueLabel").Text = GridTextVerticalValueForResource
            ApplicationState.CalibrationEditors(e).GetTooStripItemFromName(ApplicationState.CalibrationEditors(e).ToolStripOnLine, "VerticalValue").Width = 70
            ApplicationState.CalibrationEditors(e).GetTooStripItemFromName(ApplicationState.CalibrationEditors(e).ToolStripOnLine, "VerticalValue").Visible = showvertical


            ' The related-channel group is shown only when the reference channel name in row 2 of
            ' the object, after trimming, is not empty.
            Dim RelatedChannel As String = (CType(ApplicationState.Calibrations(e).OGGETTI_ARRAY(m).riga(2), GallaNor.RigaClass).ReferenceChannelStatTabOFactoryName.Trim)
            Dim showrelatedchannelvalue As Boolean = (RelatedChannel <> "")


            ApplicationState.CalibrationEditors(e).GetTooStripItemFromName(ApplicationState.CalibrationEditors(e).ToolStripOnLine, "RelatedChannelSeparator").Visible = showrelatedchannelvalue
            ApplicationState.CalibrationEditors(e).GetTooStripItemFromName(ApplicationState.CalibrationEditors(e).ToolStripOnLine, "RelatedChannelLabel").Visible = showrelatedchannelvalue


            Dim ChartTransName As String = (CType(ApplicationState.Calibrations(e).OGGETTI_ARRAY(m).riga(2), GallaNor.RigaClass).ReferenceChannel_DisplayIdentifier.Trim)

            ' The label shows the display identifier rather than the name that was tested above,
            ' and it is assigned whether or not the group is visible.
            ApplicationState.CalibrationEditors(e).GetTooStripItemFromName(ApplicationState.CalibrationEditors(e).ToolStripOnLine, "RelatedChannelLabel").Text = CType(ApplicationState.Calibrations(e).OGGETTI_ARRAY(m).riga(2), GallaNor.RigaClass).ReferenceChannel_DisplayIdentifier.Trim
            ApplicationState.CalibrationEditors(e).GetTooStripItemFromName(ApplicationState.CalibrationEditors(e).ToolStripOnLine, "RelatedChannelValue").Width = 70
            ApplicationState.CalibrationEditors(e).GetTooStripItemFromName(ApplicationState.CalibrationEditors(e).ToolStripOnLine, "RelatedChannelValue").Visible = showrelatedchannelvalue
		  Else

                ' Only visibility changes here; label texts and item widths keep whatever the last
                ' shown state left in them.
                ApplicationState.CalibrationEditors(e).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(e).ToolStripOnLine.Items("BUTTON201"), False)

                ApplicationState.CalibrationEditors(e).GetTooStripItemFromName(ApplicationState.CalibrationEditors(e).ToolStripOnLine, "HorizontalValueSeparator").Visible = False
                ApplicationState.CalibrationEditors(e).GetTooStripItemFromName(ApplicationState.CalibrationEditors(e).ToolStripOnLine, "HorizontalValueLabel").Visible = False
                ApplicationState.CalibrationEditors(e).GetTooStripItemFromName(ApplicationState.CalibrationEditors(e).ToolStripOnLine, "HorizontalValue").Visible = False

                ApplicationState.CalibrationEditors(e).GetTooStripItemFromName(ApplicationState.CalibrationEditors(e).ToolStripOnLine, "VerticalValueSeparator").Visible = False
                ApplicationState.CalibrationEditors(e).GetTooStripItemFromName(ApplicationState.CalibrationEditors(e).ToolStripOnLine, "VerticalValueLabel").Visible = False
                ApplicationState.CalibrationEditors(e).GetTooStripItemFromName(ApplicationState.CalibrationEditors(e).ToolStripOnLine, "VerticalValue").Visible = False

                ApplicationState.CalibrationEditors(e).GetTooStripItemFromName(ApplicationState.CalibrationEditors(e).ToolStripOnLine, "RelatedChannelSeparator").Visible = False
                ApplicationState.CalibrationEditors(e).GetTooStripItemFromName(ApplicationState.CalibrationEditors(e).ToolStripOnLine, "RelatedChannelLabel").Visible = False
                ApplicationState.CalibrationEditors(e).GetTooStripItemFromName(ApplicationState.CalibrationEditors(e).ToolStripOnLine, "RelatedChannelValue").Visible = False
        End If

	End Sub

	''' <summary>
	''' Measures the text in the item's own font through the editor's shared graphics object and
	''' widens the item only, never shrinking it. For example, an item 70 wide with text measuring
	''' 84.6 becomes CInt(84.6) = 85. Items whose width is 0 are left as they are.
	''' </summary>
	Private Sub FitItemWidthToText(ByVal e As Integer, ByVal name As String, ByVal tit2 As ToolStripItem)
		  Dim x As SizeF = DimensionestringaGenerico(ApplicationState.CalibrationEditors(e).myGraphics, name, tit2.Font)

		  If tit2.Width > 0 Then
			  If tit2.Width < x.Width Then
				  tit2.Width = CInt(x.Width)
			  End If
		  End If
	  End Sub

	''' <summary>
	''' Writes value_cq into the related-channel readout and value into the horizontal readout; the
	''' vertical readout is not touched. Each text is fitted before it is assigned, so the item is
	''' already wide enough when the text appears.
	''' </summary>
	Public Sub SetRelatedChannelValues(ByVal e As Integer, ByVal value As Double, ByVal value_cq As Double)

		  Dim textX As String

        textX = NUM_to_STRINGA_decimali_significativi(value_cq, 3, ".")
        FitItemWidthToText(e, textX, ApplicationState.CalibrationEditors(e).GetTooStripItemFromName(ApplicationState.CalibrationEditors(e).ToolStripOnLine, "RelatedChannelValue"))
        ApplicationState.CalibrationEditors(e).GetTooStripItemFromName(ApplicationState.CalibrationEditors(e).ToolStripOnLine, "RelatedChannelValue").Text = textX

        textX = NUM_to_STRINGA_decimali_significativi(value, 3, ".")
        FitItemWidthToText(e, textX, ApplicationState.CalibrationEditors(e).GetTooStripItemFromName(ApplicationState.CalibrationEditors(e).ToolStripOnLine, "HorizontalValue"))
        ApplicationState.CalibrationEditors(e).GetTooStripItemFromName(ApplicationState.CalibrationEditors(e).ToolStripOnLine, "HorizontalValue").Text = textX

	End Sub

    ''' <summary>
    ''' Writes value_cq into the related-channel readout and places y and x in the horizontal and
    ''' vertical readouts, in an order that depends on MaxIterations.
    ''' </summary>
    Public Sub SetValueTexts(ByVal e As Integer, ByVal y As Double, ByVal x As Double, ByVal value_cq As Double)

        Dim textX As String

        textX = NUM_to_STRINGA_decimali_significativi(value_cq, 3, ".")
        FitItemWidthToText(e, textX, ApplicationState.CalibrationEditors(e).GetTooStripItemFromName(ApplicationState.CalibrationEditors(e).ToolStripOnLine, "RelatedChannelValue"))
        ApplicationState.CalibrationEditors(e).GetTooStripItemFromName(ApplicationState.CalibrationEditors(e).ToolStripOnLine, "RelatedChannelValue").Text = textX

        ' Both coordinates are formatted the same way as value_cq, with the same two extra
        ' arguments, before the branch decides where each one goes.
        Dim tx As String = NUM_to_STRINGA_decimali_significativi(y, 3, ".")
        Dim tx2 As String = NUM_to_STRINGA_decimali_significativi(x, 3, ".")

        ' When MaxIterations is 1, x goes to the horizontal readout and y to the vertical one. For
        ' any other value the two are swapped, so with y = 2 and x = 5 the horizontal readout
        ' shows the text for 2.
        If ApplicationState.MaxIterations = 1 Then

            FitItemWidthToText(e, tx2, ApplicationState.CalibrationEditors(e).GetTooStripItemFromName(ApplicationState.CalibrationEditors(e).ToolStripOnLine, "HorizontalValue"))
            ApplicationState.CalibrationEditors(e).GetTooStripItemFromName(ApplicationState.CalibrationEditors(e).ToolStripOnLine, "HorizontalValue").Text = tx2

            FitItemWidthToText(e, tx, ApplicationState.CalibrationEditors(e).GetTooStripItemFromName(ApplicationState.CalibrationEditors(e).ToolStripOnLine, "VerticalValue"))
            ApplicationState.CalibrationEditors(e).GetTooStripItemFromName(ApplicationState.CalibrationEditors(e).ToolStripOnLine, "VerticalValue").Text = tx

        Else

            ' This swapped order mirrors the branch above, so any change to one branch's item
            ' names should be matched in the other.
            FitItemWidthToText(e, tx, ApplicationState.CalibrationEditors(e).GetTooStripItemFromName(ApplicationState.CalibrationEditors(e).ToolStripOnLine, "HorizontalValue"))
            ApplicationState.CalibrationEditors(e).GetTooStripItemFromName(ApplicationState.CalibrationEditors(e).ToolStripOnLine, "HorizontalValue").Text = tx

            FitItemWidthToText(e, tx2, ApplicationState.CalibrationEditors(e).GetTooStripItemFromName(ApplicationState.CalibrationEditors(e).ToolStripOnLine, "VerticalValue"))
            ApplicationState.CalibrationEditors(e).GetTooStripItemFromName(ApplicationState.CalibrationEditors(e).ToolStripOnLine, "VerticalValue").Text = tx2

        End If

    End Sub


End Module
End Namespace
