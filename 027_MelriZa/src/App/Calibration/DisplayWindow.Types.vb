' Overlays a grid of dot markers on an image and shows the result as a control's background; it
' also declares small value structures and delegate types. RenderGrid clones the source image and
' keeps it in the private _imageBox. BuildCells then fills the shared _cells array with marker
' positions, and DrawCells paints them. BuildCells must run before DrawCells, because DrawCells
' only walks whatever _cells already holds.
Imports VallaLin

Namespace App.Calibration
Friend Partial Class DisplayWindow


#Region "Structs/Delegates"

    Public Structure FileUsage
        Dim Text As String 'Nome
        Dim Id As Integer 'Indice +C010_RESERVED_SYSTEM_CELLS
    End Structure

    Public Delegate Sub ControlValueHandler(contro As CtrlWinClass, value As Double)
    Public Delegate Sub ControlTextHandler(contro As CtrlWinClass, testo As String)

    Public Delegate Sub BarCallbackHandler(b As DevComponents.DotNetBar.Bar)

    Public Structure ControlSlot
        Dim Label As String
        Dim Index As Integer 'ACTEParameter Index (TransparentComments)
    End Structure
    Private Structure Bounds
        Dim Left As Integer 'xPosition
        Dim Top As Integer 'yPosition
        Dim Right As Integer 'width
        Dim Bottom As Integer 'height
    End Structure
    Private Structure LayoutBox
        Dim X As Single 'xPosition
        Dim Y As Single 'yPosition
        Dim Width As Single 'width
        Dim Height As Single 'height
    End Structure
#End Region

#Region "GraphicEditor"

    ''' <summary>
    ''' Marker spacing is the window's rescaled grid step times the image-to-control scale. The
    ''' count per axis is CInt of size over spacing, which rounds. Example: image 1600 wide, control
    ''' 800, grid step 20 gives a spacing of 40 and 1600 / 40 = 40 columns.
    ''' </summary>
    Private Sub BuildCells(ByVal contr As Control, ByVal tileScaleWidth As Double, ByVal tileScaleHeight As Double)


        Dim minigridCtrlWidth As Double
        Dim minigridCtrlHeight As Double

        minigridCtrlWidth = AppState.DisplayState.FormStates(WindowIndex).WINEDITOR_GRID_Rescaled_X * tileScaleWidth
        minigridCtrlHeight = AppState.DisplayState.FormStates(WindowIndex).WINEDITOR_GRID_Rescaled_Y * tileScaleHeight

        Dim lsMiniGridXQty As Integer
        Dim lsMiniGridYQty As Integer
        lsMiniGridXQty = CInt(contr.Width / minigridCtrlWidth)
        lsMiniGridYQty = CInt(contr.Height / minigridCtrlHeight)
        Dim miniGridCntr As Integer = 0
        ' _cells is rebuilt on every call. If either count is zero, ReDim(-1) leaves an empty
        ' array.
        ReDim _cells((lsMiniGridXQty * lsMiniGridYQty) - 1)
        Dim miniContX As Integer
        Dim miniContY As Integer
        For miniContX = 0 To lsMiniGridXQty - 1
            For miniContY = 0 To lsMiniGridYQty - 1
                ' Filling is column-major, so the cell at column x and row y sits at index x *
                ' lsMiniGridYQty + y.
                _cells(miniGridCntr) = New AppState.DisplayState.DotMarker With {
                    .Left = CInt(miniContX * minigridCtrlWidth),
                    .Top = CInt(miniContY * minigridCtrlHeight),
                    .MarkerPen = Pens.Black,
                    .MarkerBrush = Brushes.Black
                }
                miniGridCntr = miniGridCntr + 1
            Next miniContY
        Next miniContX
    End Sub
    ''' <summary>
    ''' With a PictureBox, markers are drawn on a new Bitmap copy, which then replaces its Image.
    ''' Without one, they are drawn straight onto the control's window handle, which is not kept in
    ''' any image.
    ''' </summary>
    Public Sub DrawCells(imageBox As PictureBox, ctrl As Control)
        'Draw mini-grid (Window Editor)
        Dim miniGridImage As Bitmap = Nothing
        Dim miniGridGr As Graphics
        If imageBox IsNot Nothing Then
            miniGridImage = New Bitmap(imageBox.Image)
            miniGridGr = Graphics.FromImage(miniGridImage)
        Else
            miniGridGr = Graphics.FromHwnd(ctrl.Handle)
        End If

        Dim miniGridCntr As Integer
        ' For an empty _cells, UBound is -1 and nothing is drawn.
        For miniGridCntr = 0 To UBound(_cells)
            _cells(miniGridCntr).DrawMarker(miniGridGr)
        Next miniGridCntr
        miniGridGr.Dispose()
        If imageBox IsNot Nothing Then
            imageBox.Image = miniGridImage
        End If
    End Sub






    Public Function RenderGrid(ByVal ctrl As Control, ByVal srcImage As Image) As Boolean
        'this function copies the src image to the background of the control
        '---------------
        'variables
        Dim cpImage As Image

        ' Works on a clone so the caller's image is never drawn on.
        cpImage = CType(srcImage.Clone, Image)

        Dim imageWidthInCms As Integer = cpImage.Width
        Dim imageHeigthInCms As Integer = cpImage.Height

        If imageWidthInCms = 0 Or imageHeigthInCms = 0 Then
            cpImage.Dispose()
            Return False
        End If

        Dim ctrlWidthInCms As Integer = ctrl.Width
        Dim ctrlHeigthInCms As Integer = ctrl.Height

        If ctrlWidthInCms = 0 Or ctrlHeigthInCms = 0 Then
            cpImage.Dispose()
            Return False
        End If

        ' Releases the previous call's PictureBox and image before replacing them.
        If _imageBox IsNot Nothing Then
            If _imageBox.Image IsNot Nothing Then
                _imageBox.Image.Dispose()
            End If
            _imageBox.Dispose()
        End If

        _imageBox = New PictureBox With {
            .Width = cpImage.Width,
            .Height = cpImage.Height,
            .Image = cpImage
        }
        _imageBox.Refresh()

        Dim tileScaleWidth As Double
        Dim tileScaleHeight As Double
        ' The ratio converts grid steps, given in control pixels, into image pixels for
        ' BuildCells.
        tileScaleWidth = cpImage.Width / ctrl.Width
        tileScaleHeight = cpImage.Height / ctrl.Height

        BuildCells(_imageBox, tileScaleWidth, tileScaleHeight)
        DrawCells(_imageBox, ctrl)
        ' DrawCells has swapped in a fresh bitmap, so the clone is no longer referenced and is
        ' freed here.
        If _imageBox.Image IsNot cpImage Then
            cpImage.Dispose()
        End If

        Dim oldBackground As Image = ctrl.BackgroundImage
        ' The background gets its own clone so _imageBox keeps its image for the next call.
        ctrl.BackgroundImage = CType(_imageBox.Image.Clone, Image)
        ' srcImage is left alone because the caller still owns it.
        If oldBackground IsNot Nothing AndAlso oldBackground IsNot srcImage Then
            oldBackground.Dispose()
        End If


        Return True

    End Function


#End Region

End Class
End Namespace
