' Drives the live animation of calibration tables. Each call to UpdateAnimatedCharts walks every
' calibration form, reads the current value of one or two breakpoint channels plus a reference
' channel, finds the matching breakpoint cells in the grid, and pushes the result into the 2D
' strip markers or the 3D surface. Channel values come through ReadChannelValue and
' ReadReferenceChannelValue, which choose a standard path (a value taken from the shared charting
' channel) or a special path (a raw device read followed by scaling). The reads must run before
' SyncGridSelection or InterpolateGridSelection: the main read sets LastDatoX_Grid to "" or "no",
' which gates the search, and the search fills the ChartVar_animated_pre_* fields that the chart
' update then copies. All state shared between these steps lives in
' App.State.ApplicationState.Calibrations(i).
Option Strict Off
Option Explicit On

Imports GallaNor


Namespace ChartAnimation
''' <summary>
''' Declares no fields of its own. Every method reads and writes per-form state in
''' App.State.ApplicationState, so calls for different forms are kept apart only by the form index
''' passed in.
''' </summary>
Module ChartAnimator
	''' <summary>
	''' Polling entry point that refreshes every animated form in one pass. For each eligible form
	''' it reads the breakpoint channels, runs the grid search that matches the object type, and
	''' updates the 2D or 3D chart from the ChartVar_animated_pre_* values the search leaves behind.
	''' When animation is not ready, it marks the grid values as "no" and invalidates the 3D point
	''' instead.
	''' </summary>
	Public Sub UpdateAnimatedCharts()
		
		' The values read from the device land in d_riga (first breakpoint), d_x (second
		' breakpoint) and d_riga2 (reference). They are declared once for the whole loop. In the
		' single-axis cases d_x is not read, so it goes to SyncGridSelection or
		' InterpolateGridSelection holding whatever value it already has.
		Dim i, pagina_corrente, Ind_OGGETTO, strip_to_see, location As Integer
		Dim pagina_destra As Integer
		Dim d_riga As Double
		Dim d_riga2 As Double = 0
		Dim d_x As Double
		Dim multichart As Boolean
		
		' When the application is read-only, every loaded form is animated whatever its table
		' type. Otherwise only forms with TabelType 1 qualify.
		multichart = App.State.ApplicationState.IsReadOnly
		
		' Iterates over every calibration slot. Slots whose form is not loaded are skipped, so
		' unloaded entries in the array are harmless.
		For i = 0 To UBound(App.State.ApplicationState.Calibrations)
			If App.State.ApplicationState.Calibrations(i).FormLoaded Then
				If (App.State.ApplicationState.Calibrations(i).BasicCalibrationInfo.TabelType = 1) Or multichart Then
					
					' Consumes a one-shot flag. It is cleared before UpdateChangedCalibrationArea
					' runs, so the area refresh happens once per raised flag even though this loop
					' visits many forms.
					If CalibrationMessaging.CalibrationBridge.CalibrationFlagSix Then
						CalibrationMessaging.CalibrationBridge.CalibrationFlagSix = False
						CalibrationEditorCore.CalibrationSession.UpdateChangedCalibrationArea()
					End If
					
					'If the object is animated and ChartVar.ValidAnimationPoint set the value of the variables of the last row in the grid
					If CalibrationGrid2.CalibrationGridModule.IsVectorFlagSet(i) Then
						
						' Animation runs only when all three conditions hold: the external
						' reference is OK, animation is active, and animation is available. Any
						' one of them being false sends the form to the reset branch below.
						If App.State.ApplicationState.Calibrations(i).extern_animation_referenceOK And App.State.ApplicationState.Calibrations(i).animation_is_active And App.State.ApplicationState.Calibrations(i).animation_is_available Then
							
							
							Ind_OGGETTO = App.State.ApplicationState.Calibrations(i).indice_oggetto
							' Maps the object's StripRC to the strip page that may show a working
							' point. StripRC 1 or 2 gives page 3 (left), StripRC 3 gives page 4
							' (right), and any other value leaves -1, so neither strip counts as
							' active.
							strip_to_see = -1
							If CType(App.State.ApplicationState.Calibrations(i).OGGETTI_ARRAY(Ind_OGGETTO), OggettoDescrittoreClass).StripRC > 0 Then
								Select Case CType(App.State.ApplicationState.Calibrations(i).OGGETTI_ARRAY(Ind_OGGETTO), OggettoDescrittoreClass).StripRC
									Case 1 : strip_to_see = 3
									Case 2 : strip_to_see = 3
									Case 3 : strip_to_see = 4
								End Select
							End If
							Dim is_active_strip As Boolean
							Dim is_active_strip_destra As Boolean
							
							' Object types are grouped by axis count and search style. 2/4/62/64
							' are one-axis nearest-value; 7/67 are one-axis interval; 3/5/63/65
							' are two-axis nearest-value; 8/68 are two-axis interval. Types 6 and
							' 66 do nothing.
							Select Case CType(App.State.ApplicationState.Calibrations(i).OGGETTI_ARRAY(Ind_OGGETTO), OggettoDescrittoreClass).tipo
								
								Case 2, 4, 62, 64
									
									'get the come from the right strip
									'mandatory for single object on multiple charts
									pagina_corrente = 3
									location = 1
									' True only when StripRC is 1 or 2, because only those values
									' set strip_to_see to 3.
									is_active_strip = pagina_corrente = strip_to_see
									' The main read must come first. It turns a "no" grid flag
									' back into a usable value on success, or sets "no" on
									' failure, and the check below depends on that result.
									ReadChannelValue(i, Ind_OGGETTO, location, pagina_corrente, d_riga)
									
									' The reference channel always uses animation channel 0 and
									' row page 2, whatever the object type. Its value only feeds
									' the value texts, not the grid search.
									Call ReadReferenceChannelValue(i, Ind_OGGETTO, 0, 2, d_riga2)
									
									' Skips the grid search after a failed read, which leaves
									' LastDatoX_Grid(1) at "no". For this single-axis type only
									' the first flag is checked.
									If Not App.State.ApplicationState.Calibrations(i).LastDatoX_Grid(1) = "no" Then
										If App.State.ApplicationState.Calibrations(i).FormLoaded Then
											' Nearest-value search over the first breakpoint. It
											' fills ChartVar_animated_pre_Bp1_Val and pre_Bp1_BP,
											' which the 2D update below copies.
											SyncGridSelection(i, d_riga, d_x)
											BpGridLayout.CalibrationCommands.SetRelatedChannelValues(i, d_riga, d_riga2)
										End If
									End If
									
									If App.State.ApplicationState.Calibrations(i).FormLoaded Then
										If CalibrationGrid2.CalibrationGridModule.Is2dVisible(i) Then
											
											' Either flag still at "no" means there is no valid
											' point. The strip then shows only its minimum marker
											' instead of a working point.
											If App.State.ApplicationState.Calibrations(i).LastDatoX_Grid(1) = "no" Or App.State.ApplicationState.Calibrations(i).LastDatoX_Grid(2) = "no" Then
												Call CalibrationViewHelper.StripChartHelper.UpdateMinMarker(i)
											Else
												
												' Copies the search result into the 2D chart fields.
												' The BP value is copied only together with a
												' changed BP index, so an unchanged index keeps the
												' previous BP value.
												App.State.ApplicationState.Calibrations(i).ChartVar_ValidAnimationPoint = True
												If Not App.State.ApplicationState.Calibrations(i).ChartVar_animated_2D_Val = App.State.ApplicationState.Calibrations(i).ChartVar_animated_pre_Bp1_Val Then
													App.State.ApplicationState.Calibrations(i).ChartVar_animated_2D_Val = App.State.ApplicationState.Calibrations(i).ChartVar_animated_pre_Bp1_Val
												End If
												If Not App.State.ApplicationState.Calibrations(i).ChartVar_animated_2D_BP = App.State.ApplicationState.Calibrations(i).ChartVar_animated_pre_Bp1_BP Then
													App.State.ApplicationState.Calibrations(i).ChartVar_animated_2D_BP = App.State.ApplicationState.Calibrations(i).ChartVar_animated_pre_Bp1_BP
													App.State.ApplicationState.Calibrations(i).ChartVar_animated_2D_BP_Val = App.State.ApplicationState.Calibrations(i).ChartVar_animated_pre_Bp1_BP_Val
												End If
												
												' GetStripChannelIndex returns 1 for StripRC 1 or 2,
												' matching is_active_strip. The working point on the
												' left strip is therefore drawn only when that strip
												' is the one selected for viewing. It is clamped to
												' the MinEdit and MaxEdit of row page 3.
												If GetStripChannelIndex(i, Ind_OGGETTO) = 1 And is_active_strip Then
													'currently tab is left
													'*** verifica parte dello STRIP ATTIVO
													Call CalibrationViewHelper.StripChartHelper.UpdateWorkingPoint(i, Ind_OGGETTO, d_riga, CType(App.State.ApplicationState.Calibrations(i).OGGETTI_ARRAY(Ind_OGGETTO).riga(pagina_corrente), RigaClass).MinEdit, CType(App.State.ApplicationState.Calibrations(i).OGGETTI_ARRAY(Ind_OGGETTO).riga(pagina_corrente), RigaClass).MaxEdit, pagina_corrente)
												End If
												
											End If
											
										End If
									End If
									
								' Same flow as the previous case, except that the first breakpoint
								' is placed by interval (InterpolateGridSelection) rather than by
								' nearest header value.
								Case 7, 67
									'get the come from the right strip
									'mandatory for single object on multiple charts
									pagina_corrente = 3
									location = 1
									is_active_strip = pagina_corrente = strip_to_see
									ReadChannelValue(i, Ind_OGGETTO, location, pagina_corrente, d_riga)
									
									Call ReadReferenceChannelValue(i, Ind_OGGETTO, 0, 2, d_riga2)
									
									If Not App.State.ApplicationState.Calibrations(i).LastDatoX_Grid(1) = "no" Then
										If App.State.ApplicationState.Calibrations(i).FormLoaded Then
											InterpolateGridSelection(i, d_riga, d_x)
											BpGridLayout.CalibrationCommands.SetRelatedChannelValues(i, d_riga, d_riga2)
										End If
									End If
									
									If App.State.ApplicationState.Calibrations(i).FormLoaded Then
										
										If CalibrationGrid2.CalibrationGridModule.Is2dVisible(i) Then
											If App.State.ApplicationState.Calibrations(i).LastDatoX_Grid(1) = "no" Or App.State.ApplicationState.Calibrations(i).LastDatoX_Grid(2) = "no" Then
												Call CalibrationViewHelper.StripChartHelper.UpdateMinMarker(i)
											Else
												
												App.State.ApplicationState.Calibrations(i).ChartVar_ValidAnimationPoint = True
												If Not App.State.ApplicationState.Calibrations(i).ChartVar_animated_2D_Val = App.State.ApplicationState.Calibrations(i).ChartVar_animated_pre_Bp1_Val Then
													App.State.ApplicationState.Calibrations(i).ChartVar_animated_2D_Val = App.State.ApplicationState.Calibrations(i).ChartVar_animated_pre_Bp1_Val
												End If
												If Not App.State.ApplicationState.Calibrations(i).ChartVar_animated_2D_BP = App.State.ApplicationState.Calibrations(i).ChartVar_animated_pre_Bp1_BP Then
													App.State.ApplicationState.Calibrations(i).ChartVar_animated_2D_BP = App.State.ApplicationState.Calibrations(i).ChartVar_animated_pre_Bp1_BP
													App.State.ApplicationState.Calibrations(i).ChartVar_animated_2D_BP_Val = App.State.ApplicationState.Calibrations(i).ChartVar_animated_pre_Bp1_BP_Val
												End If
												
												If GetStripChannelIndex(i, Ind_OGGETTO) = 1 And is_active_strip Then
													'currently tab is left
													'*** verifica parte dello STRIP ATTIVO
													Call CalibrationViewHelper.StripChartHelper.UpdateWorkingPoint(i, Ind_OGGETTO, d_riga, CType(App.State.ApplicationState.Calibrations(i).OGGETTI_ARRAY(Ind_OGGETTO).riga(pagina_corrente), RigaClass).MinEdit, CType(App.State.ApplicationState.Calibrations(i).OGGETTI_ARRAY(Ind_OGGETTO).riga(pagina_corrente), RigaClass).MaxEdit, pagina_corrente)
												End If
												
											End If
										End If
									End If
									
									
								' Two-axis nearest-value case. The first breakpoint is read from
								' channel 1 and page 3 into d_riga, the second from channel 2 and
								' page 4 into d_x.
								Case 3, 5, 63, 65
									
									'get the come from the right strip
									'mandatory for single object on multiple charts
									pagina_corrente = 3
									location = 1
									is_active_strip = pagina_corrente = strip_to_see
									ReadChannelValue(i, Ind_OGGETTO, location, pagina_corrente, d_riga)
									pagina_destra = 4
									location = 2
									' True only when StripRC is 3, the single value that makes
									' strip_to_see equal to the right page 4.
									is_active_strip_destra = pagina_destra = strip_to_see
									ReadChannelValue(i, Ind_OGGETTO, location, pagina_destra, d_x)
									
									Call ReadReferenceChannelValue(i, Ind_OGGETTO, 0, 2, d_riga2)
									
									' Both flags must be usable before the two-axis search runs. A
									' failed read on either channel blocks it.
									If (Not App.State.ApplicationState.Calibrations(i).LastDatoX_Grid(1) = "no") And (Not App.State.ApplicationState.Calibrations(i).LastDatoX_Grid(2) = "no") Then
										If App.State.ApplicationState.Calibrations(i).FormLoaded Then
											SyncGridSelection(i, d_riga, d_x)
											BpGridLayout.CalibrationCommands.SetValueTexts(i, d_riga, d_x, d_riga2)
										End If
									End If
									
									If App.State.ApplicationState.Calibrations(i).FormLoaded Then
										
										If CalibrationGrid2.CalibrationGridModule.Is2dVisible(i) Then
											If App.State.ApplicationState.Calibrations(i).LastDatoX_Grid(1) = "no" Or App.State.ApplicationState.Calibrations(i).LastDatoX_Grid(2) = "no" Then
												Call CalibrationViewHelper.StripChartHelper.UpdateMinMarker(i)
											Else
												
												App.State.ApplicationState.Calibrations(i).ChartVar_ValidAnimationPoint = True
												
												' Left strip. It takes the Bp1 search result and
												' draws d_riga against the limits of row page 3.
												If GetStripChannelIndex(i, Ind_OGGETTO) = 1 And is_active_strip Then
													
													If Not App.State.ApplicationState.Calibrations(i).ChartVar_animated_2D_Val = App.State.ApplicationState.Calibrations(i).ChartVar_animated_pre_Bp1_Val Then
														App.State.ApplicationState.Calibrations(i).ChartVar_animated_2D_Val = App.State.ApplicationState.Calibrations(i).ChartVar_animated_pre_Bp1_Val
													End If
													If Not App.State.ApplicationState.Calibrations(i).ChartVar_animated_2D_BP = App.State.ApplicationState.Calibrations(i).ChartVar_animated_pre_Bp1_BP Then
														App.State.ApplicationState.Calibrations(i).ChartVar_animated_2D_BP = App.State.ApplicationState.Calibrations(i).ChartVar_animated_pre_Bp1_BP
														App.State.ApplicationState.Calibrations(i).ChartVar_animated_2D_BP_Val = App.State.ApplicationState.Calibrations(i).ChartVar_animated_pre_Bp1_BP_Val
													End If
													
													'*** verifica parte dello STRIP ATTIVO
													Call CalibrationViewHelper.StripChartHelper.UpdateWorkingPoint(i, Ind_OGGETTO, d_riga, CType(App.State.ApplicationState.Calibrations(i).OGGETTI_ARRAY(Ind_OGGETTO).riga(pagina_corrente), RigaClass).MinEdit, CType(App.State.ApplicationState.Calibrations(i).OGGETTI_ARRAY(Ind_OGGETTO).riga(pagina_corrente), RigaClass).MaxEdit, pagina_corrente)
												End If
												
												' Right strip. It takes the Bp2 search result and
												' draws d_x against the limits of row page 4. The
												' two strip branches exclude each other because the
												' strip index is either 1 or 2.
												If GetStripChannelIndex(i, Ind_OGGETTO) = 2 And is_active_strip_destra Then
													
													If Not App.State.ApplicationState.Calibrations(i).ChartVar_animated_2D_Val = App.State.ApplicationState.Calibrations(i).ChartVar_animated_pre_Bp2_Val Then
														App.State.ApplicationState.Calibrations(i).ChartVar_animated_2D_Val = App.State.ApplicationState.Calibrations(i).ChartVar_animated_pre_Bp2_Val
													End If
													If Not App.State.ApplicationState.Calibrations(i).ChartVar_animated_2D_BP = App.State.ApplicationState.Calibrations(i).ChartVar_animated_pre_Bp2_BP Then
														App.State.ApplicationState.Calibrations(i).ChartVar_animated_2D_BP = App.State.ApplicationState.Calibrations(i).ChartVar_animated_pre_Bp2_BP
														App.State.ApplicationState.Calibrations(i).ChartVar_animated_2D_BP_Val = App.State.ApplicationState.Calibrations(i).ChartVar_animated_pre_Bp2_BP_Val
													End If
													
													'*** verifica parte dello STRIP ATTIVO
													Call CalibrationViewHelper.StripChartHelper.UpdateWorkingPoint(i, Ind_OGGETTO, d_x, CType(App.State.ApplicationState.Calibrations(i).OGGETTI_ARRAY(Ind_OGGETTO).riga(pagina_destra), RigaClass).MinEdit, CType(App.State.ApplicationState.Calibrations(i).OGGETTI_ARRAY(Ind_OGGETTO).riga(pagina_destra), RigaClass).MaxEdit, pagina_destra)
												End If
												
											End If
										ElseIf CalibrationGrid2.CalibrationGridModule.Is3dVisualization(i) Then
											' In the 3D view an invalid point triggers a redraw
											' only on the transition from valid to invalid.
											' Repeated invalid polls therefore do not redraw the
											' surface each time.
											If App.State.ApplicationState.Calibrations(i).LastDatoX_Grid(1) = "no" Or App.State.ApplicationState.Calibrations(i).LastDatoX_Grid(2) = "no" Then
												If App.State.ApplicationState.Calibrations(i).ChartVar_ValidAnimationPoint Then
													App.State.ApplicationState.Calibrations(i).ChartVar_ValidAnimationPoint = False
													Chart3dEditor.Surface3dEditor.RefreshChart(i)
												End If
											Else
												App.State.ApplicationState.Calibrations(i).ChartVar_ValidAnimationPoint = True
												' Labels are refreshed only when either axis value
												' changed since the last poll. This avoids a label
												' update on every call.
												If Not App.State.ApplicationState.Calibrations(i).ChartVar_animated_x_Val = App.State.ApplicationState.Calibrations(i).ChartVar_animated_pre_Bp1_Val Or Not App.State.ApplicationState.Calibrations(i).ChartVar_animated_y_Val = App.State.ApplicationState.Calibrations(i).ChartVar_animated_pre_Bp2_Val Then
													App.State.ApplicationState.Calibrations(i).ChartVar_animated_x_Val = App.State.ApplicationState.Calibrations(i).ChartVar_animated_pre_Bp1_Val
													App.State.ApplicationState.Calibrations(i).ChartVar_animated_y_Val = App.State.ApplicationState.Calibrations(i).ChartVar_animated_pre_Bp2_Val
													Chart3dEditor.Surface3dEditor.UpdateLabelTexts(i)
												End If
												' The full surface redraw is reserved for a change
												' of breakpoint index on either axis, which is the
												' costlier case.
												If Not App.State.ApplicationState.Calibrations(i).ChartVar_animated_x_BP = App.State.ApplicationState.Calibrations(i).ChartVar_animated_pre_Bp1_BP Or Not App.State.ApplicationState.Calibrations(i).ChartVar_animated_y_BP = App.State.ApplicationState.Calibrations(i).ChartVar_animated_pre_Bp2_BP Then
													App.State.ApplicationState.Calibrations(i).ChartVar_animated_x_BP = App.State.ApplicationState.Calibrations(i).ChartVar_animated_pre_Bp1_BP
													App.State.ApplicationState.Calibrations(i).ChartVar_animated_y_BP = App.State.ApplicationState.Calibrations(i).ChartVar_animated_pre_Bp2_BP
													Chart3dEditor.Surface3dEditor.RefreshChart(i)
												End If
											End If
										End If
									End If
									
								' Two-axis interval case. It updates only the grid selection and
								' value texts; no 2D or 3D chart is touched here. is_active_strip
								' is assigned twice and ends up reflecting page 4.
								Case 8, 68
									
									'get the come from the right strip
									'mandatory for single object on multiple charts
									pagina_corrente = 3
									location = 1
									is_active_strip = pagina_corrente = strip_to_see
									ReadChannelValue(i, Ind_OGGETTO, location, pagina_corrente, d_riga)
									pagina_corrente = 4
									location = 2
									is_active_strip = pagina_corrente = strip_to_see
									ReadChannelValue(i, Ind_OGGETTO, location, pagina_corrente, d_x)
									
									Call ReadReferenceChannelValue(i, Ind_OGGETTO, 0, 2, d_riga2)
									
									If (Not App.State.ApplicationState.Calibrations(i).LastDatoX_Grid(1) = "no") And (Not App.State.ApplicationState.Calibrations(i).LastDatoX_Grid(2) = "no") Then
										If App.State.ApplicationState.Calibrations(i).FormLoaded Then
											InterpolateGridSelection(i, d_riga, d_x)
											BpGridLayout.CalibrationCommands.SetValueTexts(i, d_riga, d_x, d_riga2)
										End If
									End If
									
								' Types 6 and 66 are recognised but left without animation.
								Case 6
								Case 66
									
							End Select
						Else
							' Animation not ready: the grid cell highlight is reset, both flags go
							' to "no", and the remembered breakpoint indexes go to 0. The next
							' successful search then sees a change and highlights again.
							Ind_OGGETTO = App.State.ApplicationState.Calibrations(i).indice_oggetto
							If App.State.ApplicationState.Calibrations(i).FormLoaded Then
								If App.State.ApplicationState.Calibrations(i).animation_is_active Then
									Call CalibrationGrid2.CalibrationGridModule.HighlightFoundCell(i, Ind_OGGETTO)
								End If
								App.State.ApplicationState.Calibrations(i).LastDatoX_Grid(1) = "no"
								App.State.ApplicationState.Calibrations(i).LastDatoX_Grid(2) = "no"
								
								App.State.ApplicationState.Calibrations(i).LastBp2_trovato = 0
								App.State.ApplicationState.Calibrations(i).LastBp1_trovato = 0
								
							End If
							
							' In the 3D view the point is invalidated once. All axis indexes and
							' values are set to -1 and the surface is redrawn, guarded by
							' ChartVar_ValidAnimationPoint so this happens only on the first
							' invalid poll.
							If CalibrationGrid2.CalibrationGridModule.Is3dVisualization(i) Then
								'***qui ritorno punto animazione invalido
								If App.State.ApplicationState.Calibrations(i).ChartVar_ValidAnimationPoint Then
									App.State.ApplicationState.Calibrations(i).ChartVar_ValidAnimationPoint = False
									'***qui ritorno punto animazione invalido
									App.State.ApplicationState.Calibrations(i).ChartVar_animated_x_BP = -1
									App.State.ApplicationState.Calibrations(i).ChartVar_animated_y_BP = -1
									App.State.ApplicationState.Calibrations(i).ChartVar_animated_x_Val = -1
									App.State.ApplicationState.Calibrations(i).ChartVar_animated_y_Val = -1
									Chart3dEditor.Surface3dEditor.RefreshChart(i)
								End If
							End If
						End If
					End If
				End If
			End If
		Next 'loop whole form - object
	End Sub
	
	''' <summary>
	''' Reads one breakpoint channel of an object into d_value. The row on the given page supplies
	''' the channel name used for the database lookup, and the table type picks the path: TabelType
	''' 0 takes the standard path through the shared charting channel, any other value reads the
	''' device directly.
	''' </summary>
	Public Sub ReadChannelValue(ByVal whichform As Integer, ByVal i_obj As Integer, ByVal location As Integer, ByVal pagina As Integer, ByRef d_value As Double)
		
		Dim RiferimentoCanaleVerificaPresenzaInTACCorrente As String
		
		' The same row field that the reference read uses as its channel name. Here it is passed
		' as the lookup key for the channel's database row.
		RiferimentoCanaleVerificaPresenzaInTACCorrente = CType(App.State.ApplicationState.Calibrations(whichform).OGGETTI_ARRAY(i_obj).riga(pagina), RigaClass).ReferenceChannelStatTabOFactoryName
		
		If App.State.ApplicationState.Calibrations(whichform).BasicCalibrationInfo.TabelType = 0 Then
			Call ReadStandardTableChannelValue(whichform, i_obj, location, d_value, RiferimentoCanaleVerificaPresenzaInTACCorrente)
		Else
			Call ReadSpecialTableChannelValue(whichform, i_obj, location, pagina, d_value, RiferimentoCanaleVerificaPresenzaInTACCorrente)
		End If
	End Sub
	
	''' <summary>
	''' Special-table read. It resolves the channel's address and scaling once from the device
	''' database, then reads the raw value over the communication object and scales it. On failure
	''' it resets the grid state so that UpdateAnimatedCharts treats the point as invalid.
	''' </summary>
	Private Sub ReadSpecialTableChannelValue(ByVal whichform As Integer, ByVal i_obj As Integer, ByVal location As Integer, ByVal pagina As Integer, ByRef d_value As Double, ByVal RiferimentoCanaleVerificaPresenzaInTACCorrente As String)
		
		Dim lettura_ok As Boolean
		Dim varGotValueQword As ULong
		Dim conta_letti As Integer
		Dim RawData() As Byte
		
		' An empty base channel name, or one missing from DevIDVAR, yields 0 without touching the
		' grid flags. Whatever state the flags already had stays in place.
		If App.State.ApplicationState.Calibrations(whichform).CanaliAnimazioni(location).DbMisBasePuro_get() = vbNullString Then
			d_value = 0
			Exit Sub
		End If
		
		If Not App.State.ApplicationState.Calibrations(whichform).ECTCommObj.DevIDVAR.ContainsKey(App.State.ApplicationState.Calibrations(whichform).CanaliAnimazioni(location).DbMisBasePuro_get()) Then
			d_value = 0
			Exit Sub
		End If
		
		' The database lookup runs only while the address is not yet resolved for the current
		' online or offline mode. Once CalcolaIndirizzoASize has succeeded, later polls go
		' straight to the device read.
		If Not App.State.ApplicationState.Calibrations(whichform).CanaliAnimazioni(location).VarAddressAndSize.AddressIsOk(CalibrationEditorCore.CalibrationSession.IsOnline) Then
			Dim ElfOriented As Boolean
			ElfOriented = App.State.ApplicationState.Calibrations(whichform).ECTCommObj.DevIDVAR(App.State.ApplicationState.Calibrations(whichform).CanaliAnimazioni(location).DbMisBasePuro_get).ElfOriented
			Dim dev_fullpath As String
			dev_fullpath = App.State.ApplicationState.Calibrations(whichform).Device_selezionato_fullPathDeviceName
			Dim stDs As New DataSet
			Dim Access_Full_Control_Automatic_Assignement As Boolean
			'open  chanel info
			Dim MSG As String
			Access_Full_Control_Automatic_Assignement = False
			Dim ChannelTable_isReadOnly As Boolean
			Dim IsMultitabByTable As Boolean
			Dim IsMultitabByChannel As Boolean
			Dim ViewTable_isReadOnly As Boolean
			MSG = ""
			' Loads the device description into stDs. If this call returns False, the lookup is
			' skipped but the code still falls through to the device read with whatever address is
			' cached.
			If App.State.ApplicationState.Calibrations(whichform).CalibJalvaNoObj.MyRead_DEVICE_MACRO( _
				App.Data.StartupModule.DeviceManagement, _
				App.Data.StartupModule.Remotable32Agent, App.Data.StartupModule.AlterDeviceMode, _
				stDs, LandaVik.ECTDeviceFunctions.CleanMultiDeviceSuffix(dev_fullpath), _
				ChannelTable_isReadOnly, IsMultitabByTable, _
				IsMultitabByChannel, MSG, _
				Not App.Data.StartupModule.DeviceAlterFlag, Access_Full_Control_Automatic_Assignement, ViewTable_isReadOnly, _
				False, True) Then
				' Only Calculate FullAddrress of the Table
				App.State.ApplicationState.Calibrations(whichform).CanaliAnimazioni(location).VarAddressAndSize.CalcolaIndirizzoASize( _
					App.State.ApplicationState.Calibrations(whichform).ECTCommObj, _
					App.State.ApplicationState.Calibrations(whichform).CanaliAnimazioni(location).DbMisBasePuro_get, CalibrationEditorCore.CalibrationSession.IsOnline, RiferimentoCanaleVerificaPresenzaInTACCorrente, 0)
				
				Dim Tb As DataTable
				Dim Rxs() As DataRow
				Dim DevSuff As String
				Tb = stDs.Tables("Channels")
				If ElfOriented Then
					' Single quotes in the name are doubled for the DataTable filter, so a name
					' A'B becomes 'A''B'. Rows without an address are excluded, and so are
					' unvalidated rows when the table has a Validated column.
					DevSuff = "(FactoryName = '" & Replace(RiferimentoCanaleVerificaPresenzaInTACCorrente, "'", "''") & "') AND (Address <> '')"
					If Tb.Columns.Contains("Validated") Then DevSuff = DevSuff & " AND (Validated=True)"
					Rxs = Tb.Select(DevSuff)
					'ELIMINARE TUTTE LE RIGHE NON AMMESSE
					Call GallaNor.CommonModuleAC.RiduciRigheInBaseACase2(Rxs, "FactoryName", RiferimentoCanaleVerificaPresenzaInTACCorrente, True, ElfOriented)
				Else
					' Non-ELF devices are matched on TabAdr, with the name used unquoted as a
					' number. An empty name leaves zero rows, which takes the failure branch
					' below.
					ReDim Rxs(-1)
					If RiferimentoCanaleVerificaPresenzaInTACCorrente <> vbNullString Then Rxs = Tb.Select("TabAdr = " & RiferimentoCanaleVerificaPresenzaInTACCorrente)
				End If
				
				' Exactly one matching row is required. Zero rows or several rows both disable
				' animation for the form and return without reading, leaving d_value as the caller
				' passed it.
				If Rxs.Length = 1 Then
					Dim j As GallaNor.ScaleConverter
					' Starts from fixed constructor values. GetScalingParameters fills the
					' converter from the CalibrationScalings table, and a clone is stored on the
					' row so later reads reuse it without the database.
					j = New GallaNor.ScaleConverter(0, 0, 0, 0, 1, 0, 1, 0, 0, 0, 0)
					
					Call GallaNor.EvneZa.GetScalingParameters(Rxs(0), stDs.Tables("CalibrationScalings"), "Channel_ScalingID", j)
					App.State.ApplicationState.Calibrations(whichform).OGGETTI_ARRAY(i_obj).riga(pagina).DtbScaling = CType(j.Clone(), GallaNor.ScaleConverter)
					
					' The signed flag comes from the row's Type column. The float flag comes from
					' ELFVarType when that column exists and is False otherwise.
					CType(App.State.ApplicationState.Calibrations(whichform).OGGETTI_ARRAY(i_obj).riga(pagina), RigaClass).dtbcomp2 = GallaNor.EvneZa.IsSigned(CInt(Val(Rxs(0)("Type"))))
					
					If Rxs(0).Table.Columns.Contains("ELFVarType") Then
						CType(App.State.ApplicationState.Calibrations(whichform).OGGETTI_ARRAY(i_obj).riga(pagina), RigaClass).dtbFloat = GallaNor.EvneZa.IsFloat(CByte(Val(Rxs(0)("ELFVarType"))))
					Else
						CType(App.State.ApplicationState.Calibrations(whichform).OGGETTI_ARRAY(i_obj).riga(pagina), RigaClass).dtbFloat = False
					End If
					
				Else
					CalibrationGrid2.CalibrationGridModule.SetAnimationAvailable(whichform, False)
					stDs.Dispose()
					Exit Sub
				End If
				
			End If
			stDs.Dispose()
		End If
		
		ReDim RawData(-1)
		' Raw read of CustomSize bytes at the resolved address. The value arrives as an unsigned
		' 64-bit integer in varGotValueQword.
		lettura_ok = App.State.ApplicationState.Calibrations(whichform).ECTCommObj.SCO_ReadDataCAN(CalibrationEditorCore.CalibrationSession.IsOnline, App.State.ApplicationState.Calibrations(whichform).CanaliAnimazioni(location).DbMisBasePuro_get(), App.State.ApplicationState.Calibrations(whichform).CanaliAnimazioni(location).VarAddressAndSize.VarSource.FullAddressProperty(CalibrationEditorCore.CalibrationSession.IsOnline).ReadOnlyAddressValue(), App.State.ApplicationState.Calibrations(whichform).CanaliAnimazioni(location).VarAddressAndSize.VarSource.CustomSize(CalibrationEditorCore.CalibrationSession.IsOnline), conta_letti, varGotValueQword, RawData)
		If lettura_ok Then
			d_value = varGotValueQword
			
			With App.State.ApplicationState.Calibrations(whichform).OGGETTI_ARRAY(i_obj).riga(pagina)
				Dim SignedSize As Double
				Dim j As Integer
				If CType(App.State.ApplicationState.Calibrations(whichform).OGGETTI_ARRAY(i_obj).riga(pagina), RigaClass).dtbcomp2 Then
					'time for check signed 
					
					SignedSize = 1
					' Two's-complement conversion. SignedSize becomes 256 to the power of the
					' designed size in bytes. For a 2-byte variable SignedSize is 65536, so a raw
					' 65535 (at least 32768) becomes 65535 - 65536 = -1.
					For j = 1 To App.State.ApplicationState.Calibrations(whichform).CanaliAnimazioni(location).VarAddressAndSize.VarSource.VariableDesignedSize(CalibrationEditorCore.CalibrationSession.IsOnline)
						SignedSize = SignedSize * 256
					Next j
					
					If d_value >= SignedSize / 2 Then 'check big number sign
						d_value = d_value - SignedSize
					End If
					
				End If
				
				Dim dinpage As Double
				'prepare results
				dinpage = d_value * .DtbScaling.G2 + .DtbScaling.O2
				' Rational scaling: (v*G1+O1)/(v*G2+O2), then *G3+O3. A zero denominator gives 0
				' before the final step instead of a division error. With G1=2, O1=0, G2=0, O2=1,
				' G3=1, O3=0, a raw 5 becomes 10.
				If dinpage = 0 Then
					d_value = 0
				Else
					d_value = (d_value * .DtbScaling.G1 + .DtbScaling.O1) / dinpage
				End If
				d_value = d_value * .DtbScaling.G3 + .DtbScaling.O3
				
			End With
			
			'work around
			'-----------------------------------
			If App.State.ApplicationState.Calibrations(whichform).LastDatoX_Grid(1) = "no" Then App.State.ApplicationState.Calibrations(whichform).LastDatoX_Grid(1) = ""
			' A successful read turns a "no" flag into "". "" never equals a formatted number, so
			' the next SyncGridSelection or InterpolateGridSelection sees a change and runs its
			' search.
			If App.State.ApplicationState.Calibrations(whichform).LastDatoX_Grid(2) = "no" Then App.State.ApplicationState.Calibrations(whichform).LastDatoX_Grid(2) = ""
		Else
			' Failed read: while online the calibration flags are disabled and the device's static
			' table start address is reinitialised. All of this happens only for a loaded form.
			If App.State.ApplicationState.Calibrations(whichform).FormLoaded Then
				If CalibrationEditorCore.CalibrationSession.IsOnline Then
					Call CalibrationFlags.SetEnabled(False)
					If App.State.ApplicationState.Calibrations(whichform).CanaliAnimazioni(location).DbMisBasePuro_get() <> vbNullString Then
						If App.State.ApplicationState.Calibrations(whichform).ECTCommObj.DevIDVAR.ContainsKey(App.State.ApplicationState.Calibrations(whichform).CanaliAnimazioni(location).DbMisBasePuro_get) Then
							App.State.ApplicationState.Calibrations(whichform).ECTCommObj.DevIDVAR(App.State.ApplicationState.Calibrations(whichform).CanaliAnimazioni(location).DbMisBasePuro_get).StaticTableStartAddress.Initialize()
						End If
					End If
				End If
				
				If App.State.ApplicationState.Calibrations(whichform).FormLoaded Then
					' The found-cell highlight is cleared only when toolbar item BUTTON20 is
					' visible.
					If App.State.ApplicationState.CalibrationEditors(whichform).GetToolbarItemVisibility(App.State.ApplicationState.CalibrationEditors(whichform).ToolStripOnLine.Items("BUTTON20")) Then
						Call CalibrationGrid2.CalibrationGridModule.HighlightFoundCell(whichform, i_obj)
					End If
				End If
				
				' Marking both flags "no" and the found indexes 0 makes UpdateAnimatedCharts skip
				' the search and draw the minimum marker. The next valid value is then treated as
				' a new position.
				App.State.ApplicationState.Calibrations(whichform).LastDatoX_Grid(1) = "no"
				App.State.ApplicationState.Calibrations(whichform).LastDatoX_Grid(2) = "no"
				
				App.State.ApplicationState.Calibrations(whichform).LastBp2_trovato = 0
				App.State.ApplicationState.Calibrations(whichform).LastBp1_trovato = 0
				
			End If
			
		End If
		
	End Sub
	
	''' <summary>
	''' Standard-table read. It resolves the channel's localized titles and factory name once, then
	''' asks the shared charting channel for the live value under three successively broader keys.
	''' Unlike the special path it never reads the device or applies scaling here.
	''' </summary>
	Private Sub ReadStandardTableChannelValue(ByVal whichform As Integer, ByVal i_obj As Integer, ByVal location As Integer, ByRef d_value As Double, ByVal RiferimentoCanaleVerificaPresenzaInTACCorrente As String)
		Dim ElfOriented As Boolean
		Dim dev_fullpath As String
		
		' Here the device key, not the channel name, must be present in DevIDVAR. A missing key
		' yields 0 and leaves the flags untouched.
		If App.State.ApplicationState.Calibrations(whichform).Device_selezionato_DeviceKey = vbNullString Then
			d_value = 0
			Exit Sub
		End If
		If Not App.State.ApplicationState.Calibrations(whichform).ECTCommObj.DevIDVAR.ContainsKey(App.State.ApplicationState.Calibrations(whichform).Device_selezionato_DeviceKey) Then
			d_value = 0
			Exit Sub
		End If
		
		' CustomTitle works as the cache. A non-empty title skips the database. If the lookup does
		' not find exactly one row the title stays empty, so the lookup is retried on every poll
		' until it succeeds.
		If App.State.ApplicationState.Calibrations(whichform).CanaliAnimazioni(location).CustomTitle = "" Then
			
			ElfOriented = App.State.ApplicationState.Calibrations(whichform).ECTCommObj.DevIDVAR(App.State.ApplicationState.Calibrations(whichform).Device_selezionato_DeviceKey).ElfOriented
			dev_fullpath = App.State.ApplicationState.Calibrations(whichform).Device_selezionato_fullPathDeviceName
			Dim stDs As New DataSet
			Dim Access_Full_Control_Automatic_Assignement As Boolean
			'open  chanel info
			Dim MSG As String
			Access_Full_Control_Automatic_Assignement = False
			Dim ChannelTable_isReadOnly As Boolean
			Dim IsMultitabByTable As Boolean
			Dim IsMultitabByChannel As Boolean
			Dim ViewTable_isReadOnly As Boolean
			MSG = ""
			If App.State.ApplicationState.Calibrations(whichform).CalibJalvaNoObj.MyRead_DEVICE_MACRO( _
						App.Data.StartupModule.DeviceManagement, _
						App.Data.StartupModule.Remotable32Agent, App.Data.StartupModule.AlterDeviceMode, _
						stDs, LandaVik.ECTDeviceFunctions.CleanMultiDeviceSuffix(dev_fullpath), _
						ChannelTable_isReadOnly, IsMultitabByTable, _
						IsMultitabByChannel, MSG, _
						Not App.Data.StartupModule.DeviceAlterFlag, Access_Full_Control_Automatic_Assignement, ViewTable_isReadOnly, _
						False, True) Then
				' Only Calculate FullAddrress of the Table
				App.State.ApplicationState.Calibrations(whichform).CanaliAnimazioni(location).VarAddressAndSize.CalcolaIndirizzoASize( _
							App.State.ApplicationState.Calibrations(whichform).ECTCommObj, _
							App.State.ApplicationState.Calibrations(whichform).Device_selezionato_DeviceKey, CalibrationEditorCore.CalibrationSession.IsOnline, RiferimentoCanaleVerificaPresenzaInTACCorrente, 0)
				
				Dim Tb As DataTable
				Dim Rxs() As DataRow
				Tb = stDs.Tables("Channels")
				ReDim Rxs(-1)
				Dim DevSuff As String
				If ElfOriented Then
					DevSuff = "(FactoryName = '" & Replace(RiferimentoCanaleVerificaPresenzaInTACCorrente, "'", "''") & "') AND (Address <> '')"
					If Tb.Columns.Contains("Validated") Then DevSuff = DevSuff & " AND (Validated=True)"
					Rxs = Tb.Select(DevSuff)
					'ELIMINARE TUTTE LE RIGHE NON AMMESSE
					Call GallaNor.CommonModuleAC.RiduciRigheInBaseACase2(Rxs, "FactoryName", RiferimentoCanaleVerificaPresenzaInTACCorrente, True, ElfOriented)
				Else
					If RiferimentoCanaleVerificaPresenzaInTACCorrente <> vbNullString Then Rxs = Tb.Select("TabAdr = " & RiferimentoCanaleVerificaPresenzaInTACCorrente)
					
				End If
				
				If Rxs.Length = 1 Then
					' Str(0) yields " 0" with a leading space for the sign, and Trim removes it,
					' giving the column name VarNameL0. Only language slots 0 and 1 are filled.
					App.State.ApplicationState.Calibrations(whichform).CanaliAnimazioni(location).DtbTitle(0) = Rxs(0)("VarNameL" & Trim(Str(0)))
					App.State.ApplicationState.Calibrations(whichform).CanaliAnimazioni(location).DtbTitle(1) = Rxs(0)("VarNameL" & Trim(Str(1)))
					
					' The cached title follows the language active at resolution time. A later
					' language change does not refresh it, because the non-empty title stops
					' further lookups.
					App.State.ApplicationState.Calibrations(whichform).CanaliAnimazioni(location).CustomTitle = App.State.ApplicationState.Calibrations(whichform).CanaliAnimazioni(location).DtbTitle(App.State.ApplicationState.LanguageIndex)
					App.State.ApplicationState.Calibrations(whichform).CanaliAnimazioni(location).VarAddressAndSize.VarSource.FactoryName = CStr(Rxs(0)("FactoryName"))
					
				End If
			End If
			stDs.Dispose()
			
		End If
		
		' The standard path clears both flags on every call. SyncGridSelection therefore always
		' sees a change and searches, and only its comparison with the last found indexes avoids
		' repeated highlighting.
		App.State.ApplicationState.Calibrations(whichform).LastDatoX_Grid(1) = ""
		App.State.ApplicationState.Calibrations(whichform).LastDatoX_Grid(2) = ""
		
		' Tries the factory name first, then the title in the current language, then the title in
		' the default language. Only if all three return False is the point treated as invalid.
		If Not App.Data.StartupModule.SharedChartChannel.GetChartingTooolChannelValue(App.Data.StartupModule.ChartValueGetSet, App.State.ApplicationState.Calibrations(whichform).Device_selezionato_DeviceKey, App.State.ApplicationState.Calibrations(whichform).device_selezionato_descrizione_IDSymbol, App.State.ApplicationState.Calibrations(whichform).CanaliAnimazioni(location).VarAddressAndSize.VarSource.FactoryName, d_value) Then
			If Not App.Data.StartupModule.SharedChartChannel.GetChartingTooolChannelValue(App.Data.StartupModule.ChartValueGetSet, App.State.ApplicationState.Calibrations(whichform).Device_selezionato_DeviceKey, App.State.ApplicationState.Calibrations(whichform).device_selezionato_descrizione_IDSymbol, App.State.ApplicationState.Calibrations(whichform).CanaliAnimazioni(location).DtbTitle(App.State.ApplicationState.LanguageIndex), d_value) Then
				If Not App.Data.StartupModule.SharedChartChannel.GetChartingTooolChannelValue(App.Data.StartupModule.ChartValueGetSet, App.State.ApplicationState.Calibrations(whichform).Device_selezionato_DeviceKey, App.State.ApplicationState.Calibrations(whichform).device_selezionato_descrizione_IDSymbol, App.State.ApplicationState.Calibrations(whichform).CanaliAnimazioni(location).DtbTitle(App.State.ApplicationState.DefaultLanguageFlag), d_value) Then
					
					' Same invalidation as the special path: conditional highlight reset, both
					' flags to "no", found indexes to 0. The online flag handling is absent here.
					If App.State.ApplicationState.Calibrations(whichform).FormLoaded Then
						If App.State.ApplicationState.CalibrationEditors(whichform).GetToolbarItemVisibility(App.State.ApplicationState.CalibrationEditors(whichform).ToolStripOnLine.Items("BUTTON20")) Then
							Call CalibrationGrid2.CalibrationGridModule.HighlightFoundCell(whichform, i_obj)
						End If
					End If
					
					App.State.ApplicationState.Calibrations(whichform).LastDatoX_Grid(1) = "no"
					App.State.ApplicationState.Calibrations(whichform).LastDatoX_Grid(2) = "no"
					
					App.State.ApplicationState.Calibrations(whichform).LastBp2_trovato = 0
					App.State.ApplicationState.Calibrations(whichform).LastBp1_trovato = 0
					
				End If
			End If
		End If
		
	End Sub
	
	''' <summary>
	''' Reads the reference channel named on the given row page into d_value. A name rejected by
	''' ChannelNameIsPlausible gives 0 without any lookup, and otherwise the table type chooses the
	''' standard or special path, as for the main channel.
	''' </summary>
	Public Sub ReadReferenceChannelValue(ByVal X As Integer, ByVal i_obj As Integer, ByVal location As Integer, ByVal pagina As Integer, ByRef d_value As Double)
		Dim ChannelName As String
		
		' The name is trimmed here but not in ReadChannelValue, so padded names reach the two
		' paths differently.
		ChannelName = CType(App.State.ApplicationState.Calibrations(X).OGGETTI_ARRAY(i_obj).riga(pagina), RigaClass).ReferenceChannelStatTabOFactoryName.Trim
		
		If App.State.ApplicationState.Calibrations(X).ECTCommObj.ChannelNameIsPlausible(ChannelName) = False Then
			d_value = 0
			Exit Sub
		End If
		
		If App.State.ApplicationState.Calibrations(X).BasicCalibrationInfo.TabelType = 0 Then
			Call ReadStandardTableReferenceValue(X, i_obj, location, d_value, ChannelName)
		Else
			Call ReadSpecialTableReferenceValue(X, i_obj, location, pagina, d_value, ChannelName)
		End If
		
	End Sub
	
	''' <summary>
	''' Reference counterpart of ReadStandardTableChannelValue, using the same title cache in
	''' CanaliAnimazioni(location). It never changes LastDatoX_Grid or the found indexes, so a
	''' missing reference cannot invalidate the animation point.
	''' </summary>
	Private Sub ReadStandardTableReferenceValue(ByVal whichform As Integer, ByVal i_obj As Integer, ByVal location As Integer, ByRef d_value As Double, ByVal RiferimentoCanaleVerificaPresenzaInTACCorrente As String)
		Dim ElfOriented As Boolean
		Dim dev_fullpath As String
		
		If App.State.ApplicationState.Calibrations(whichform).Device_selezionato_DeviceKey = vbNullString Then
			d_value = 0
			Exit Sub
		End If
		If Not App.State.ApplicationState.Calibrations(whichform).ECTCommObj.DevIDVAR.ContainsKey(App.State.ApplicationState.Calibrations(whichform).Device_selezionato_DeviceKey) Then
			d_value = 0
			Exit Sub
		End If
		
		If App.State.ApplicationState.Calibrations(whichform).CanaliAnimazioni(location).CustomTitle = "" Then
			
			ElfOriented = App.State.ApplicationState.Calibrations(whichform).ECTCommObj.DevIDVAR(App.State.ApplicationState.Calibrations(whichform).Device_selezionato_DeviceKey).ElfOriented
			dev_fullpath = App.State.ApplicationState.Calibrations(whichform).Device_selezionato_fullPathDeviceName
			Dim stDs As New DataSet
			Dim Access_Full_Control_Automatic_Assignement As Boolean
			'open  chanel info
			Dim MSG As String
			Access_Full_Control_Automatic_Assignement = False
			Dim ChannelTable_isReadOnly As Boolean
			Dim IsMultitabByTable As Boolean
			Dim IsMultitabByChannel As Boolean
			Dim ViewTable_isReadOnly As Boolean
			MSG = ""
			If App.State.ApplicationState.Calibrations(whichform).CalibJalvaNoObj.MyRead_DEVICE_MACRO( _
				App.Data.StartupModule.DeviceManagement, _
				App.Data.StartupModule.Remotable32Agent, App.Data.StartupModule.AlterDeviceMode, _
				stDs, LandaVik.ECTDeviceFunctions.CleanMultiDeviceSuffix(dev_fullpath), _
				ChannelTable_isReadOnly, IsMultitabByTable, _
				IsMultitabByChannel, MSG, _
				Not App.Data.StartupModule.DeviceAlterFlag, Access_Full_Control_Automatic_Assignement, ViewTable_isReadOnly, _
				False, True) Then
				' Only Calculate FullAddrress of the Table
				App.State.ApplicationState.Calibrations(whichform).CanaliAnimazioni(location).VarAddressAndSize.CalcolaIndirizzoASize( _
					App.State.ApplicationState.Calibrations(whichform).ECTCommObj, _
					App.State.ApplicationState.Calibrations(whichform).Device_selezionato_DeviceKey, CalibrationEditorCore.CalibrationSession.IsOnline, RiferimentoCanaleVerificaPresenzaInTACCorrente, 0)
				
				Dim Tb As DataTable
				Dim Rxs() As DataRow
				Tb = stDs.Tables("Channels")
				ReDim Rxs(-1)
				Dim DevSuff As String
				If ElfOriented Then
					' Besides the filters of the main read, ELF reference rows must have Type 1 or
					' 257.
					DevSuff = "(FactoryName = '" & Replace(RiferimentoCanaleVerificaPresenzaInTACCorrente, "'", "''") & "') AND (Address <> '') AND (Type = 1 OR Type = 257)"
					If Tb.Columns.Contains("Validated") Then DevSuff = DevSuff & " AND (Validated=True)"
					Rxs = Tb.Select(DevSuff)
					'ELIMINARE TUTTE LE RIGHE NON AMMESSE
					Call GallaNor.CommonModuleAC.RiduciRigheInBaseACase2(Rxs, "FactoryName", RiferimentoCanaleVerificaPresenzaInTACCorrente, True, ElfOriented)
				Else
					If RiferimentoCanaleVerificaPresenzaInTACCorrente <> vbNullString Then Rxs = Tb.Select("TabAdr = " & RiferimentoCanaleVerificaPresenzaInTACCorrente)
					
				End If
				
				If Rxs.Length = 1 Then
					App.State.ApplicationState.Calibrations(whichform).CanaliAnimazioni(location).DtbTitle(0) = Rxs(0)("VarNameL" & Trim(Str(0)))
					App.State.ApplicationState.Calibrations(whichform).CanaliAnimazioni(location).DtbTitle(1) = Rxs(0)("VarNameL" & Trim(Str(1)))
					
					App.State.ApplicationState.Calibrations(whichform).CanaliAnimazioni(location).CustomTitle = App.State.ApplicationState.Calibrations(whichform).CanaliAnimazioni(location).DtbTitle(App.State.ApplicationState.LanguageIndex)
					App.State.ApplicationState.Calibrations(whichform).CanaliAnimazioni(location).VarAddressAndSize.VarSource.FactoryName = CStr(Rxs(0)("FactoryName"))
					
				End If
			End If
			stDs.Dispose()
		End If
		
		' The reference read leaves the grid flags as the main channel read set them.
		
		If Not App.Data.StartupModule.SharedChartChannel.GetChartingTooolChannelValue(App.Data.StartupModule.ChartValueGetSet, App.State.ApplicationState.Calibrations(whichform).Device_selezionato_DeviceKey, App.State.ApplicationState.Calibrations(whichform).device_selezionato_descrizione_IDSymbol, App.State.ApplicationState.Calibrations(whichform).CanaliAnimazioni(location).VarAddressAndSize.VarSource.FactoryName, d_value) Then
			' Same three-key fallback as the main read. If all three fail, nothing further happens
			' and d_value keeps whatever the last attempt left in it.
			If Not App.Data.StartupModule.SharedChartChannel.GetChartingTooolChannelValue(App.Data.StartupModule.ChartValueGetSet, App.State.ApplicationState.Calibrations(whichform).Device_selezionato_DeviceKey, App.State.ApplicationState.Calibrations(whichform).device_selezionato_descrizione_IDSymbol, App.State.ApplicationState.Calibrations(whichform).CanaliAnimazioni(location).DtbTitle(App.State.ApplicationState.LanguageIndex), d_value) Then
				If Not App.Data.StartupModule.SharedChartChannel.GetChartingTooolChannelValue(App.Data.StartupModule.ChartValueGetSet, App.State.ApplicationState.Calibrations(whichform).Device_selezionato_DeviceKey, App.State.ApplicationState.Calibrations(whichform).device_selezionato_descrizione_IDSymbol, App.State.ApplicationState.Calibrations(whichform).CanaliAnimazioni(location).DtbTitle(App.State.ApplicationState.DefaultLanguageFlag), d_value) Then
				End If
			End If
		End If
		
	End Sub
	
	''' <summary>
	''' Reference counterpart of ReadSpecialTableChannelValue. It also caches a display identifier
	''' and refreshes toolbar value visibility. A missing database row clears the row's reference
	''' name instead of disabling animation, and a failed device read changes no grid flags.
	''' </summary>
	Private Sub ReadSpecialTableReferenceValue(ByVal whichform As Integer, ByVal i_obj As Integer, ByVal location As Integer, ByVal pagina As Integer, ByRef d_value As Double, ByVal RiferimentoCanaleVerificaPresenzaInTACCorrente As String)
		Dim lettura_ok As Boolean
		Dim varGotValueQword As ULong
		Dim conta_letti As Integer
		Dim RawData() As Byte
		
		If App.State.ApplicationState.Calibrations(whichform).CanaliAnimazioni(location).DbMisBasePuro_get() = vbNullString Then
			d_value = 0
			Exit Sub
		End If
		
		If Not App.State.ApplicationState.Calibrations(whichform).ECTCommObj.DevIDVAR.ContainsKey(App.State.ApplicationState.Calibrations(whichform).CanaliAnimazioni(location).DbMisBasePuro_get()) Then
			d_value = 0
			Exit Sub
		End If
		
		'Controlla se l'indirizzo ha gi calcolato il proprio indirizzo assoluto.
		'tale operazione necessita di identificazione univoca del device e al termine
		'il risultato viene "cachato" all'interno della variabile
		'viene anche cachato internamente il tipo di variable (i.e. one o multy channel)
		'per limitare gli accessi al database
		If Not App.State.ApplicationState.Calibrations(whichform).CanaliAnimazioni(location).VarAddressAndSize.AddressIsOk(CalibrationEditorCore.CalibrationSession.IsOnline) Then
			Dim ElfOriented As Boolean
			ElfOriented = App.State.ApplicationState.Calibrations(whichform).ECTCommObj.DevIDVAR(App.State.ApplicationState.Calibrations(whichform).CanaliAnimazioni(location).DbMisBasePuro_get).ElfOriented
			Dim dev_fullpath As String
			dev_fullpath = App.State.ApplicationState.Calibrations(whichform).Device_selezionato_fullPathDeviceName
			Dim stDs As New DataSet
			Dim Access_Full_Control_Automatic_Assignement As Boolean
			'open  chanel info
			Dim MSG As String
			Access_Full_Control_Automatic_Assignement = False
			Dim ChannelTable_isReadOnly As Boolean
			Dim IsMultitabByTable As Boolean
			Dim IsMultitabByChannel As Boolean
			Dim ViewTable_isReadOnly As Boolean
			MSG = ""
			If App.State.ApplicationState.Calibrations(whichform).CalibJalvaNoObj.MyRead_DEVICE_MACRO( _
				App.Data.StartupModule.DeviceManagement, _
				App.Data.StartupModule.Remotable32Agent, App.Data.StartupModule.AlterDeviceMode, _
				stDs, LandaVik.ECTDeviceFunctions.CleanMultiDeviceSuffix(dev_fullpath), _
				ChannelTable_isReadOnly, IsMultitabByTable, _
				IsMultitabByChannel, MSG, _
				Not App.Data.StartupModule.DeviceAlterFlag, Access_Full_Control_Automatic_Assignement, ViewTable_isReadOnly, _
				False, True) Then
				' Only Calculate FullAddrress of the Table
				App.State.ApplicationState.Calibrations(whichform).CanaliAnimazioni(location).VarAddressAndSize.CalcolaIndirizzoASize( _
					App.State.ApplicationState.Calibrations(whichform).ECTCommObj, _
					App.State.ApplicationState.Calibrations(whichform).CanaliAnimazioni(location).DbMisBasePuro_get, CalibrationEditorCore.CalibrationSession.IsOnline, RiferimentoCanaleVerificaPresenzaInTACCorrente, 0)
				
				Dim Tb As DataTable
				Dim Rxs() As DataRow
				Dim DevSuff As String
				Tb = stDs.Tables("Channels")
				If ElfOriented Then
					' Same type restriction as the standard reference lookup: only Type 1 or 257
					' rows are accepted for ELF devices.
					DevSuff = "(FactoryName = '" & Replace(RiferimentoCanaleVerificaPresenzaInTACCorrente, "'", "''") & "') AND (Address <> '') AND (Type = 1 OR Type = 257)"
					If Tb.Columns.Contains("Validated") Then DevSuff = DevSuff & " AND (Validated=True)"
					Rxs = Tb.Select(DevSuff)
					'ELIMINARE TUTTE LE RIGHE NON AMMESSE
					Call GallaNor.CommonModuleAC.RiduciRigheInBaseACase2(Rxs, "FactoryName", RiferimentoCanaleVerificaPresenzaInTACCorrente, True, ElfOriented)
				Else
					Rxs = Tb.Select("TabAdr = " & RiferimentoCanaleVerificaPresenzaInTACCorrente)
				End If
				
				If Rxs.Length = 1 Then
					' The display identifier is taken in the current language only, with the same
					' Str/Trim column naming as above, e.g. VarNameL1 for language index 1.
					CType(App.State.ApplicationState.Calibrations(whichform).OGGETTI_ARRAY(i_obj).riga(pagina), RigaClass).ReferenceChannel_DisplayIdentifier = Rxs(0)("VarNameL" & Trim(Str(App.State.ApplicationState.LanguageIndex)))
					Dim j As GallaNor.ScaleConverter
					j = New GallaNor.ScaleConverter(0, 0, 0, 0, 1, 0, 1, 0, 0, 0, 0)
					
					Call GallaNor.EvneZa.GetScalingParameters(Rxs(0), stDs.Tables("CalibrationScalings"), "Channel_ScalingID", j)
					App.State.ApplicationState.Calibrations(whichform).OGGETTI_ARRAY(i_obj).riga(pagina).DtbScaling = CType(j.Clone(), GallaNor.ScaleConverter)
					
					CType(App.State.ApplicationState.Calibrations(whichform).OGGETTI_ARRAY(i_obj).riga(pagina), RigaClass).dtbcomp2 = GallaNor.EvneZa.IsSigned(CInt(Val(Rxs(0)("Type"))))
					
					If Rxs(0).Table.Columns.Contains("ELFVarType") Then
						CType(App.State.ApplicationState.Calibrations(whichform).OGGETTI_ARRAY(i_obj).riga(pagina), RigaClass).dtbFloat = GallaNor.EvneZa.IsFloat(CByte(Val(Rxs(0)("ELFVarType"))))
					Else
						CType(App.State.ApplicationState.Calibrations(whichform).OGGETTI_ARRAY(i_obj).riga(pagina), RigaClass).dtbFloat = False
					End If
					' Called on both the success and the failure branch, so the toolbar always
					' reflects whether a reference channel was found.
					BpGridLayout.CalibrationCommands.UpdateToolbarValueVisibility(whichform, i_obj)
				Else
					' Clearing the name records that the channel is absent. Later polls pass an
					' empty name to ChannelNameIsPlausible before any lookup.
					CType(App.State.ApplicationState.Calibrations(whichform).OGGETTI_ARRAY(i_obj).riga(pagina), RigaClass).ReferenceChannelStatTabOFactoryName = "" '> ASSENZA DI CANALE
					BpGridLayout.CalibrationCommands.UpdateToolbarValueVisibility(whichform, i_obj)
					stDs.Dispose()
					Exit Sub
				End If
				
			End If
			stDs.Dispose()
		End If
		
		ReDim RawData(-1)
		' Same raw read, sign conversion and rational scaling as the main channel, using the
		' scaling stored on the same row page.
		lettura_ok = App.State.ApplicationState.Calibrations(whichform).ECTCommObj.SCO_ReadDataCAN(CalibrationEditorCore.CalibrationSession.IsOnline, App.State.ApplicationState.Calibrations(whichform).CanaliAnimazioni(location).DbMisBasePuro_get(), App.State.ApplicationState.Calibrations(whichform).CanaliAnimazioni(location).VarAddressAndSize.VarSource.FullAddressProperty(CalibrationEditorCore.CalibrationSession.IsOnline).ReadOnlyAddressValue(), App.State.ApplicationState.Calibrations(whichform).CanaliAnimazioni(location).VarAddressAndSize.VarSource.CustomSize(CalibrationEditorCore.CalibrationSession.IsOnline), conta_letti, varGotValueQword, RawData)
		If lettura_ok Then
			d_value = varGotValueQword
			
			With App.State.ApplicationState.Calibrations(whichform).OGGETTI_ARRAY(i_obj).riga(pagina)
				Dim SignedSize As Double
				Dim j As Integer
				If CType(App.State.ApplicationState.Calibrations(whichform).OGGETTI_ARRAY(i_obj).riga(pagina), RigaClass).dtbcomp2 Then
					'time for check signed 
					
					SignedSize = 1
					For j = 1 To App.State.ApplicationState.Calibrations(whichform).CanaliAnimazioni(location).VarAddressAndSize.VarSource.VariableDesignedSize(CalibrationEditorCore.CalibrationSession.IsOnline)
						SignedSize = SignedSize * 256
					Next j
					
					If d_value >= SignedSize / 2 Then 'check big number sign
						d_value = d_value - SignedSize
					End If
					
				End If
				
				Dim dinpage As Double
				'prepare results
				dinpage = d_value * .DtbScaling.G2 + .DtbScaling.O2
				If dinpage = 0 Then
					d_value = 0
				Else
					d_value = (d_value * .DtbScaling.G1 + .DtbScaling.O1) / dinpage
				End If
				d_value = d_value * .DtbScaling.G3 + .DtbScaling.O3
				
			End With
			
		Else
			' Unlike the main read, a failed reference read only disables flags and resets the
			' start address while online. The grid flags and found indexes stay as the main read
			' left them.
			If App.State.ApplicationState.Calibrations(whichform).FormLoaded Then
				If CalibrationEditorCore.CalibrationSession.IsOnline Then
					Call CalibrationFlags.SetEnabled(False)
					If App.State.ApplicationState.Calibrations(whichform).CanaliAnimazioni(location).DbMisBasePuro_get() <> vbNullString Then
						If App.State.ApplicationState.Calibrations(whichform).ECTCommObj.DevIDVAR.ContainsKey(App.State.ApplicationState.Calibrations(whichform).CanaliAnimazioni(location).DbMisBasePuro_get()) Then
							App.State.ApplicationState.Calibrations(whichform).ECTCommObj.DevIDVAR(App.State.ApplicationState.Calibrations(whichform).CanaliAnimazioni(location).DbMisBasePuro_get).StaticTableStartAddress.Initialize()
						End If
					End If
				End If
			End If
		End If
		
	End Sub
	
	''' <summary>
	''' Nearest-value search. It finds the breakpoint header closest to each channel value,
	''' highlights that cell when the grid is shown, and records the indexes in LastBp1_trovato and
	''' LastBp2_trovato. It then publishes indexes and header values as ChartVar_animated_pre_* for
	''' the chart update.
	''' </summary>
	Public Sub SyncGridSelection(ByVal whichform As Integer, ByVal Bp1_Val As Double, ByVal Bp2_Val As Double)
		
		If Not App.State.ApplicationState.Calibrations(whichform).FormLoaded Then Exit Sub
		
		Dim Localized_riga1 As Double
		Dim Localized_riga2 As Double
		Dim i_obj As Integer
		Dim found_bp_row_1 As Integer
		Dim check_ok As Integer
		Dim MandatoryGridRefresh As Boolean
		
		Dim is_active As Boolean
		' is_active stays False unless the vector flag is set and the grid is visible. Indexes are
		' still recorded when it is False; only the highlighting is skipped.
		If CalibrationGrid2.CalibrationGridModule.IsVectorFlagSet(whichform) Then is_active = CalibrationGrid2.CalibrationGridModule.IsGridVisible(whichform)
		
		Dim d_form_output As String
		' The change test and the stored values use one decimal ("########0.0"). 12.34 and 12.31
		' both format to "12.3", so small moves do not trigger a new search.
		d_form_output = ".0"
		
		
		' The raw values are stored every call, even when no search follows. The 2D and 3D updates
		' in UpdateAnimatedCharts therefore always see the latest reading.
		App.State.ApplicationState.Calibrations(whichform).ChartVar_animated_pre_Bp1_Val = Bp1_Val
		App.State.ApplicationState.Calibrations(whichform).ChartVar_animated_pre_Bp2_Val = Bp2_Val
		
		' A search runs when either formatted value differs from LastDatoX_Grid or a refresh is
		' forced. A stored "" or "no" always differs from a formatted number.
		If (App.State.ApplicationState.Calibrations(whichform).LastDatoX_Grid(1) <> Format(Bp1_Val, ("########0" & d_form_output)) Or App.State.ApplicationState.Calibrations(whichform).LastDatoX_Grid(2) <> Format(Bp2_Val, ("########0" & d_form_output))) Or App.State.ApplicationState.Calibrations(whichform).MandatoryGridRefresh Then
			
			i_obj = App.State.ApplicationState.Calibrations(whichform).indice_oggetto
			
			Dim OGG As OggettoDescrittoreClassFromDatabase
			OGG = CType(App.State.ApplicationState.Calibrations(whichform).OGGETTI_ARRAY(i_obj), OggettoDescrittoreClassFromDatabase)
			' Sentinel far from any realistic value, so the first scanned header always counts as
			' closer and is taken.
			Localized_riga1 = -999999999999.0#
			Localized_riga2 = -999999999999.0#
			
			'multiple control on X val 1 on Row and control on X va
			Select Case CType(OGG, OggettoDescrittoreClass).tipo
				' One-axis case: scans header row 0 across the visible columns. The found row is
				' fixed at 1.
				Case 2, 4, 62, 64
					
					Dim m As Integer
					Dim roddy_rif As Double
					Dim BP1_Country As Integer
					Dim rowBp2 As Integer
					
					BP1_Country = CType(OGG, OggettoDescrittoreClass).Bp1Count
					rowBp2 = 0
					
					'apply data search to any row on current object
					For m = CalibrationGrid2.CalibrationGridModule.GetFirstVisibleBp1Index(whichform, i_obj) To BP1_Country
						' Uses <=, so among equally close headers the later column wins. With
						' headers 0, 10, 20 and a value of 15, column 20 is chosen.
						roddy_rif = CalibrationGrid2.CalibrationGridModule.ParseTrailingValue(App.State.ApplicationState.CalibrationEditors(whichform).Grid_Filter.GetCelltext(rowBp2, m))
						
						'search tab 1 row best for bp 2 current
						If Math.Abs(roddy_rif - Bp1_Val) <= Math.Abs(Localized_riga1 - Bp1_Val) Then
							Localized_riga1 = roddy_rif
							check_ok = m
						End If
					Next m
					
					found_bp_row_1 = 1
					
					' Same column as last time and no forced refresh: skip highlighting and jump
					' to storing the formatted values. The grid is not repainted on every poll.
					If check_ok = App.State.ApplicationState.Calibrations(whichform).LastBp1_trovato Then
						If Not App.State.ApplicationState.Calibrations(whichform).MandatoryGridRefresh Then GoTo exit_bp_search
					End If
					
					' check_ok stays 0 when no column was scanned. In that case nothing is
					' highlighted and the last indexes are kept.
					If check_ok > 0 Then
						
						If is_active Then
							Call CalibrationGrid2.CalibrationGridModule.HighlightFoundCell(whichform, i_obj)
							Call CalibrationGrid2.CalibrationGridModule.HighlightFilteredCell(whichform, found_bp_row_1, check_ok)
							Call BpGridLayout.CalibrationCommands.EnsureBp1Displayed(whichform, check_ok)
						End If
						
						App.State.ApplicationState.Calibrations(whichform).LastBp2_trovato = found_bp_row_1
						App.State.ApplicationState.Calibrations(whichform).LastBp1_trovato = check_ok
					
					End If
					
				' Two-axis case: columns are scanned on row 0 and rows on column 0. Each scan
				' stops at the first header that is farther away than the previous one, which
				' assumes ascending headers.
				Case 3, 5, 63, 65
					
					Dim m As Integer
					Dim n As Integer
					Dim roddy_rif As Double
					Dim BP2_Country As Integer
					Dim BP1_Country As Integer
					
					BP2_Country = CType(OGG, OggettoDescrittoreClass).Bp2Count
					BP1_Country = CType(OGG, OggettoDescrittoreClass).Bp1Count
					
					'apply data search to any row on current object
					For m = CalibrationGrid2.CalibrationGridModule.GetFirstVisibleBp1Index(whichform, i_obj) To BP1_Country
						roddy_rif = CalibrationGrid2.CalibrationGridModule.ParseTrailingValue(App.State.ApplicationState.CalibrationEditors(whichform).Grid_Filter.GetCelltext(0, m))
						
						If Math.Abs(roddy_rif - Bp1_Val) <= Math.Abs(Localized_riga1 - Bp1_Val) Then
							
							Localized_riga1 = roddy_rif
							check_ok = m
						Else
							' Early exit. With headers 0, 10, 20, 30 and value 12, distances run
							' 12, 2, 8, so the scan stops at 20 and keeps 10.
							Exit For
						End If
						
					Next m
					
					For n = CalibrationGrid2.CalibrationGridModule.GetFirstVisibleBp2Index(whichform, i_obj) To BP2_Country
						
						roddy_rif = CalibrationGrid2.CalibrationGridModule.ParseTrailingValue(App.State.ApplicationState.CalibrationEditors(whichform).Grid_Filter.GetCelltext(n, 0))
						
						If Math.Abs(roddy_rif - Bp2_Val) <= Math.Abs(Localized_riga2 - Bp2_Val) Then
							
							Localized_riga2 = roddy_rif
							found_bp_row_1 = n
						Else
							Exit For
						End If
					Next n
					
					If found_bp_row_1 = App.State.ApplicationState.Calibrations(whichform).LastBp2_trovato And check_ok = App.State.ApplicationState.Calibrations(whichform).LastBp1_trovato Then
						If Not App.State.ApplicationState.Calibrations(whichform).MandatoryGridRefresh Then GoTo exit_bp_search
					End If
					
					' Both indexes must be positive and within the breakpoint counts before they
					' are highlighted and stored. Otherwise the previous indexes stay in force.
					If found_bp_row_1 > 0 And check_ok > 0 And found_bp_row_1 <= BP2_Country And check_ok <= BP1_Country Then
						
						If is_active Then
							Call CalibrationGrid2.CalibrationGridModule.HighlightFoundCell(whichform, i_obj)
							Call CalibrationGrid2.CalibrationGridModule.HighlightFilteredCell(whichform, found_bp_row_1, check_ok)
							Call BpGridLayout.CalibrationCommands.EnsureBp2Displayed(whichform, found_bp_row_1)
							Call BpGridLayout.CalibrationCommands.EnsureBp1Displayed(whichform, check_ok)
						End If
						App.State.ApplicationState.Calibrations(whichform).LastBp2_trovato = found_bp_row_1
						App.State.ApplicationState.Calibrations(whichform).LastBp1_trovato = check_ok
					
					End If
			End Select
			
' Reached both after a search and by the shortcut when nothing changed. The formatted values are
' saved either way, so the next call compares against them.
exit_bp_search: 'point of no return for performance saving
			OGG = Nothing
			
			'SALVO VALORE PER MANDARE ANIMAZIONE
			App.State.ApplicationState.Calibrations(whichform).LastDatoX_Grid(1) = Format(Bp1_Val, ("########0" & d_form_output))
			App.State.ApplicationState.Calibrations(whichform).LastDatoX_Grid(2) = Format(Bp2_Val, ("########0" & d_form_output))
			' The local MandatoryGridRefresh is never assigned and keeps its default False, so
			' this line clears a forced refresh after one search.
			App.State.ApplicationState.Calibrations(whichform).MandatoryGridRefresh = MandatoryGridRefresh
		End If
		' Published on every call, including calls with no search. The chart update always reads
		' the indexes of the last successful search.
		App.State.ApplicationState.Calibrations(whichform).ChartVar_animated_pre_Bp2_BP = App.State.ApplicationState.Calibrations(whichform).LastBp2_trovato
		App.State.ApplicationState.Calibrations(whichform).ChartVar_animated_pre_Bp1_BP = App.State.ApplicationState.Calibrations(whichform).LastBp1_trovato
		' When editing at the working point is enabled, the grid's current cell follows the found
		' breakpoints. Failures are only printed for debugging and never stop the animation.
		If CalibrationGrid2.CalibrationGridModule.EditPointEnabled Then
			Dim RowBp2_Current As Integer = -1
			Dim RowBp1_current As Integer = -1
			App.State.ApplicationState.CalibrationEditors(whichform).Grid_Filter.GetCurrentCellBPsIndexes(RowBp2_Current, RowBp1_current)
			' GetCurrentCellBPsIndexes reports positions one lower than the found indexes, so
			' LastBp1_trovato 3 matches a current column of 2. The cell is moved only on a real
			' mismatch.
			If (App.State.ApplicationState.Calibrations(whichform).LastBp2_trovato - 1 <> RowBp2_Current) Or (App.State.ApplicationState.Calibrations(whichform).LastBp1_trovato - 1 <> RowBp1_current) Then
				Try
					App.State.ApplicationState.CalibrationEditors(whichform).Grid_Filter.SetCurrentCellByBPs(App.State.ApplicationState.Calibrations(whichform).LastBp2_trovato, App.State.ApplicationState.Calibrations(whichform).LastBp1_trovato)
				Catch ex As Exception
					Call GallaNor.CommonModuleAC.SuperDebugPrint(ex.Message)
				End Try
			End If
		End If
		
		' Header values for the published indexes: the Bp2 value is taken from column 0 of the
		' found row, the Bp1 value from row 0 of the found column. In the one-axis case the Bp2
		' row is 1.
		App.State.ApplicationState.Calibrations(whichform).ChartVar_animated_pre_Bp2_BP_Val = CalibrationGrid2.CalibrationGridModule.ParseTrailingValue(App.State.ApplicationState.CalibrationEditors(whichform).Grid_Filter.GetCelltext(App.State.ApplicationState.Calibrations(whichform).ChartVar_animated_pre_Bp2_BP, 0))
		App.State.ApplicationState.Calibrations(whichform).ChartVar_animated_pre_Bp1_BP_Val = CalibrationGrid2.CalibrationGridModule.ParseTrailingValue(App.State.ApplicationState.CalibrationEditors(whichform).Grid_Filter.GetCelltext(0, App.State.ApplicationState.Calibrations(whichform).ChartVar_animated_pre_Bp1_BP))
		
	End Sub
	
	''' <summary>
	''' Interval search. Each breakpoint value is placed in the column (or row) whose interval
	''' between neighbouring headers contains it, rather than at the nearest header. Results are
	''' stored in LastBp1_trovato and LastBp2_trovato, then clamped to Count-1 before being
	''' published as ChartVar_animated_pre_*_BP.
	''' </summary>
	Public Sub InterpolateGridSelection(ByVal whichform As Integer, ByVal Bp1_Val As Double, ByVal Bp2_Val As Double)
		
		If Not App.State.ApplicationState.Calibrations(whichform).FormLoaded Then Exit Sub
		
		Dim i_obj As Integer
		Dim Localized_riga1 As Double
		Dim Localized_riga2 As Double
		Dim found_bp_row_2 As Integer
		Dim found_bp_row_1 As Integer
		Dim check_ok As Integer
		Dim Bp2_Display As Integer
		Dim Bp1_Display As Integer
		Dim d_radice As Double
		Dim Trovato As Boolean
		Dim rowBp1 As Integer
		Dim rowBp2 As Integer
		Dim m As Integer
		Dim current_rowBP1 As Double
		Dim previous_rowBP1 As Double
		Dim MandatoryGridRefresh As Boolean
		
		Dim is_active As Boolean
		If CalibrationGrid2.CalibrationGridModule.IsVectorFlagSet(whichform) Then is_active = CalibrationGrid2.CalibrationGridModule.IsGridVisible(whichform)
		
		Dim d_form_output As String
		d_form_output = ".0"
		' Seeded with the previously published indexes. When no search runs these same values are
		' published again unchanged.
		Bp2_Display = App.State.ApplicationState.Calibrations(whichform).ChartVar_animated_pre_Bp2_BP
		Bp1_Display = App.State.ApplicationState.Calibrations(whichform).ChartVar_animated_pre_Bp1_BP
		App.State.ApplicationState.Calibrations(whichform).ChartVar_animated_pre_Bp1_Val = Bp1_Val
		App.State.ApplicationState.Calibrations(whichform).ChartVar_animated_pre_Bp2_Val = Bp2_Val
		
		If (App.State.ApplicationState.Calibrations(whichform).LastDatoX_Grid(1) <> Format(Bp1_Val, ("########0" & d_form_output)) Or App.State.ApplicationState.Calibrations(whichform).LastDatoX_Grid(2) <> Format(Bp2_Val, ("########0" & d_form_output))) Or App.State.ApplicationState.Calibrations(whichform).MandatoryGridRefresh Then
			
			i_obj = App.State.ApplicationState.Calibrations(whichform).indice_oggetto
			
			Dim OGG As OggettoDescrittoreClassFromDatabase
			OGG = CType(App.State.ApplicationState.Calibrations(whichform).OGGETTI_ARRAY(i_obj), OggettoDescrittoreClassFromDatabase)
			Localized_riga1 = -999999999999.0#
			Localized_riga2 = -999999999999.0#
			
			'For Row Control
			Select Case CType(OGG, OggettoDescrittoreClass).tipo
				' One-axis interval case. check_ok starts at 1, so a value that falls in no
				' interval selects the first column. found_bp_row_2 is never set in this case, so
				' headers come from row 0.
				Case 7, 67
					
					rowBp1 = CalibrationGrid2.CalibrationGridModule.GetFirstVisibleBp1Index(whichform, i_obj)
					
					Dim BP1_Country As Integer
					BP1_Country = CType(OGG, OggettoDescrittoreClass).Bp1Count
					check_ok = 1
					
					'apply data search to any row on current object
					Trovato = False
					For m = rowBp1 To BP1_Country
						
						If m = rowBp1 Then
							current_rowBP1 = -1.0E+18
							' current_rowBP1 is the lower bound (previous header, or -1E18 for the
							' first column) and previous_rowBP1 is the upper bound (this header,
							' or +1E18 for the last column). The first and last intervals are
							' open-ended.
							previous_rowBP1 = CalibrationGrid2.CalibrationGridModule.ParseTrailingValue(App.State.ApplicationState.CalibrationEditors(whichform).Grid_Filter.GetCelltext(found_bp_row_2, m))
						Else
							current_rowBP1 = CalibrationGrid2.CalibrationGridModule.ParseTrailingValue(App.State.ApplicationState.CalibrationEditors(whichform).Grid_Filter.GetCelltext(found_bp_row_2, m - 1))
							If m = BP1_Country Then
								previous_rowBP1 = 1.0E+18
							Else
								previous_rowBP1 = CalibrationGrid2.CalibrationGridModule.ParseTrailingValue(App.State.ApplicationState.CalibrationEditors(whichform).Grid_Filter.GetCelltext(found_bp_row_2, m))
							End If
						End If
						
						' Midpoint of the interval. It is kept in Localized_riga1, but only the
						' column index is used further on.
						d_radice = (current_rowBP1 + previous_rowBP1) / 2
						
						' Bounds are strict. With headers 0, 10, 20 in columns 1 to 3, a value of
						' 5 lands in (0,10) and gives column 2, and 25 lands in (10,+1E18) and
						' gives column 3. A value of exactly 10 matches no interval, so check_ok
						' keeps its earlier value.
						If Bp1_Val > current_rowBP1 And Bp1_Val < previous_rowBP1 Then
							Trovato = True
							If (App.State.ApplicationState.Calibrations(whichform).LastBp1_trovato > m) Then
								If Bp1_Val > previous_rowBP1 Then Trovato = False
							End If
							If Trovato Then
								Localized_riga1 = d_radice
								check_ok = m
							End If
						End If
					Next m
					
					'multiple control on X val 1 on Row and control on X va
					'---------------------
					found_bp_row_1 = 1
					
					' Same shortcut as in SyncGridSelection: an unchanged column without a forced
					' refresh skips highlighting.
					If check_ok = App.State.ApplicationState.Calibrations(whichform).LastBp1_trovato Then
						If Not App.State.ApplicationState.Calibrations(whichform).MandatoryGridRefresh Then GoTo exit_bp_search
					End If
					
					If check_ok > 0 Then
						
						If is_active Then
							Call CalibrationGrid2.CalibrationGridModule.HighlightFoundCell(whichform, i_obj)
							Call CalibrationGrid2.CalibrationGridModule.HighlightFilteredCell(whichform, found_bp_row_1, check_ok)
							
							' While the 2D chart is visible the grid highlights the cell but does
							' not scroll to it. Scrolling happens only when the chart is hidden.
							If Not CalibrationGrid2.CalibrationGridModule.Is2dVisible(whichform) Then
								'*** SELECT CURSOR ON GRID ***
								Call BpGridLayout.CalibrationCommands.EnsureBp1Displayed(whichform, check_ok)
							End If
						End If
						App.State.ApplicationState.Calibrations(whichform).LastBp2_trovato = found_bp_row_1
						App.State.ApplicationState.Calibrations(whichform).LastBp1_trovato = check_ok
					
					Else
						If check_ok > 0 Then
							If is_active Then
								Call CalibrationGrid2.CalibrationGridModule.HighlightFoundCell(whichform, i_obj)
								App.State.ApplicationState.Calibrations(whichform).LastBp1_trovato = check_ok
								App.State.ApplicationState.Calibrations(whichform).LastBp1_trovato = check_ok
							
							End If
						End If
						
					End If
					
				' Two-axis interval case. Columns are scanned on row 0 and rows on column 0 with
				' the same open-ended bounds. No default is preset, so an axis whose value falls
				' in no interval leaves index 0 and fails the range check.
				Case 8, 68
					
					rowBp2 = CalibrationGrid2.CalibrationGridModule.GetFirstVisibleBp2Index(whichform, i_obj)
					rowBp1 = CalibrationGrid2.CalibrationGridModule.GetFirstVisibleBp1Index(whichform, i_obj)
					
					Dim BP2_Country As Integer
					Dim BP1_Country As Integer
					BP2_Country = CType(OGG, OggettoDescrittoreClass).Bp2Count
					BP1_Country = CType(OGG, OggettoDescrittoreClass).Bp1Count
					
					'apply data search to any row on current object
					Trovato = False
					For m = rowBp1 To BP1_Country
						
						If m = rowBp1 Then
							current_rowBP1 = -1.0E+18
							previous_rowBP1 = CalibrationGrid2.CalibrationGridModule.ParseTrailingValue(App.State.ApplicationState.CalibrationEditors(whichform).Grid_Filter.GetCelltext(0, m))
						Else
							current_rowBP1 = CalibrationGrid2.CalibrationGridModule.ParseTrailingValue(App.State.ApplicationState.CalibrationEditors(whichform).Grid_Filter.GetCelltext(0, m - 1))
							If m = BP1_Country Then
								previous_rowBP1 = 1.0E+18
							Else
								previous_rowBP1 = CalibrationGrid2.CalibrationGridModule.ParseTrailingValue(App.State.ApplicationState.CalibrationEditors(whichform).Grid_Filter.GetCelltext(0, m))
							End If
						End If
						
						d_radice = (current_rowBP1 + previous_rowBP1) / 2
						
						If Bp1_Val > current_rowBP1 And Bp1_Val < previous_rowBP1 Then
							Trovato = True
							If (App.State.ApplicationState.Calibrations(whichform).LastBp1_trovato > m) Then
								If Bp1_Val > previous_rowBP1 Then Trovato = False
							End If
							If Trovato Then
								Localized_riga1 = d_radice
								check_ok = m
							End If
						End If
					Next m
					
					Trovato = False
					' The loop variable doubles as the candidate row. The matching row is copied
					' into found_bp_row_1, which here holds the Bp2 index despite its name.
					For found_bp_row_2 = rowBp2 To BP2_Country
						
						If found_bp_row_2 = rowBp2 Then
							current_rowBP1 = -1.0E+18
							previous_rowBP1 = CalibrationGrid2.CalibrationGridModule.ParseTrailingValue(App.State.ApplicationState.CalibrationEditors(whichform).Grid_Filter.GetCelltext(found_bp_row_2, 0))
						Else
							current_rowBP1 = CalibrationGrid2.CalibrationGridModule.ParseTrailingValue(App.State.ApplicationState.CalibrationEditors(whichform).Grid_Filter.GetCelltext(found_bp_row_2 - 1, 0))
							If found_bp_row_2 = BP2_Country Then
								previous_rowBP1 = 1.0E+18
							Else
								previous_rowBP1 = CalibrationGrid2.CalibrationGridModule.ParseTrailingValue(App.State.ApplicationState.CalibrationEditors(whichform).Grid_Filter.GetCelltext(found_bp_row_2, 0))
							End If
						End If
						
						d_radice = (current_rowBP1 + previous_rowBP1) / 2
						
						If Bp2_Val > current_rowBP1 And Bp2_Val < previous_rowBP1 Then
							Trovato = True
							If (App.State.ApplicationState.Calibrations(whichform).LastBp2_trovato > found_bp_row_2) Then
								If Bp2_Val > previous_rowBP1 Then Trovato = False
							End If
							If Trovato Then
								Localized_riga1 = d_radice
								found_bp_row_1 = found_bp_row_2
							End If
						End If
					Next found_bp_row_2
					
					' Skipped when both indexes equal the last ones and no refresh is forced.
					If found_bp_row_1 = App.State.ApplicationState.Calibrations(whichform).LastBp2_trovato And check_ok = App.State.ApplicationState.Calibrations(whichform).LastBp1_trovato Then
						If Not App.State.ApplicationState.Calibrations(whichform).MandatoryGridRefresh Then GoTo exit_bp_search
					End If
					
					If found_bp_row_1 > 0 And check_ok > 0 And found_bp_row_1 <= CType(OGG, OggettoDescrittoreClass).Bp2Count And check_ok <= CType(OGG, OggettoDescrittoreClass).Bp1Count Then
						
						If is_active Then
							Call CalibrationGrid2.CalibrationGridModule.HighlightFoundCell(whichform, i_obj)
							Call CalibrationGrid2.CalibrationGridModule.HighlightFilteredCell(whichform, found_bp_row_1, check_ok)
							
							If Not CalibrationGrid2.CalibrationGridModule.Is2dVisible(whichform) Then
								'*** SELECT CURSOR ON GRID ***
								Call BpGridLayout.CalibrationCommands.EnsureBp2Displayed(whichform, found_bp_row_1)
								Call BpGridLayout.CalibrationCommands.EnsureBp1Displayed(whichform, check_ok)
							End If
						End If
						App.State.ApplicationState.Calibrations(whichform).LastBp2_trovato = found_bp_row_1
						App.State.ApplicationState.Calibrations(whichform).LastBp1_trovato = check_ok
					
					Else
						' Fallback storage: positive indexes that fail the count check are stored
						' only while the grid is active, and only the found-cell highlight is
						' reset.
						If found_bp_row_1 > 0 And check_ok > 0 Then
							If is_active Then
								Call CalibrationGrid2.CalibrationGridModule.HighlightFoundCell(whichform, i_obj)
								App.State.ApplicationState.Calibrations(whichform).LastBp2_trovato = found_bp_row_1
								App.State.ApplicationState.Calibrations(whichform).LastBp1_trovato = check_ok
							End If
						End If
						
					End If
				
				End Select
				
exit_bp_search: 'point of no return for performance saving
			OGG = Nothing
			
			' The found indexes are clamped before publication. With Bp1Count 5 and
			' LastBp1_trovato 5, the published column is 4; the Last values themselves stay
			' unclamped.
			Bp2_Display = App.State.ApplicationState.Calibrations(whichform).LastBp2_trovato
			Bp1_Display = App.State.ApplicationState.Calibrations(whichform).LastBp1_trovato
			If Bp2_Display > CType(App.State.ApplicationState.Calibrations(whichform).OGGETTI_ARRAY(i_obj), OggettoDescrittoreClass).Bp2Count - 1 Then Bp2_Display = CType(App.State.ApplicationState.Calibrations(whichform).OGGETTI_ARRAY(i_obj), OggettoDescrittoreClass).Bp2Count - 1
			If Bp1_Display > CType(App.State.ApplicationState.Calibrations(whichform).OGGETTI_ARRAY(i_obj), OggettoDescrittoreClass).Bp1Count - 1 Then Bp1_Display = CType(App.State.ApplicationState.Calibrations(whichform).OGGETTI_ARRAY(i_obj), OggettoDescrittoreClass).Bp1Count - 1
			
			App.State.ApplicationState.Calibrations(whichform).LastDatoX_Grid(1) = Format(Bp1_Val, ("########0" & d_form_output))
			App.State.ApplicationState.Calibrations(whichform).LastDatoX_Grid(2) = Format(Bp2_Val, ("########0" & d_form_output))
			App.State.ApplicationState.Calibrations(whichform).MandatoryGridRefresh = MandatoryGridRefresh
		End If
		
		' The clamped or carried-over indexes are published, and the header values are read from
		' the grid cells at those positions, as in SyncGridSelection.
		App.State.ApplicationState.Calibrations(whichform).ChartVar_animated_pre_Bp2_BP = Bp2_Display
		App.State.ApplicationState.Calibrations(whichform).ChartVar_animated_pre_Bp1_BP = Bp1_Display
		App.State.ApplicationState.Calibrations(whichform).ChartVar_animated_pre_Bp2_BP_Val = CalibrationGrid2.CalibrationGridModule.ParseTrailingValue(App.State.ApplicationState.CalibrationEditors(whichform).Grid_Filter.GetCelltext(App.State.ApplicationState.Calibrations(whichform).ChartVar_animated_pre_Bp2_BP, 0))
		App.State.ApplicationState.Calibrations(whichform).ChartVar_animated_pre_Bp1_BP_Val = CalibrationGrid2.CalibrationGridModule.ParseTrailingValue(App.State.ApplicationState.CalibrationEditors(whichform).Grid_Filter.GetCelltext(0, App.State.ApplicationState.Calibrations(whichform).ChartVar_animated_pre_Bp1_BP))
		
	End Sub
	
	''' <summary>
	''' Maps StripRC to the strip channel: 1 or 2 gives 1 (left), 3 gives 2 (right), and any other
	''' value returns 0. UpdateAnimatedCharts compares this with 1 or 2 to decide which strip gets
	''' the working point.
	''' </summary>
	Public Function GetStripChannelIndex(ByVal whichform As Integer, ByVal OM As Integer) As Integer
		
		Dim ActiveTab As Integer
		Select Case CType(App.State.ApplicationState.Calibrations(whichform).OGGETTI_ARRAY(OM), OggettoDescrittoreClass).StripRC
			Case 1
				ActiveTab = StripOneIndex()
			Case 2
				ActiveTab = StripTwoIndex()
			Case 3
				ActiveTab = StripThreeIndex()
		End Select
		Return ActiveTab
	End Function
	
	''' <summary>
	''' Fixed strip channel numbers used by GetStripChannelIndex. Strip one and strip two both use
	''' channel 1, and strip three uses channel 2.
	''' </summary>
	Public Function StripOneIndex() As Integer
		Return 1
	End Function
	
	Public Function StripTwoIndex() As Integer
		Return 1
	End Function
	
	Public Function StripThreeIndex() As Integer
		Return 2
	End Function
	
End Module
End Namespace
