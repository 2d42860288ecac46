Option Strict On
Option Explicit On

Namespace MelriZa
''' <summary>
''' Hue dialog with a trackbar and a number box kept in step. The preview is always recoloured from
''' the untouched copy mBmp. DialogResult stays Cancel unless OK is pressed.
''' </summary>
Public Class GetColorHue

    ' Local Variables to hold our internal data.

    ' A private reference to the original image
    Private mBmp As System.Drawing.Bitmap

    ' A private reference the the modified image
    Private mOutBmp As System.Drawing.Bitmap
    '** Hue Value

    Private mHue As Single


    '** Constructor

    ' This creates a form with the specified image as the original.
    '
    ' Parameters:   IN_bm           - The original image to be used on our form
    '               IN_basehue         - The hue to color the image against
    Sub New(ByVal IN_bm As Drawing.Bitmap, ByVal IN_basehue As Single)

        ' Default our dialogue result to cancel in case we use the 
        ' X to close the form.
        Me.DialogResult = Windows.Forms.DialogResult.Cancel

        ' Set our internal image to our image
        mBmp = CType(IN_bm.Clone, System.Drawing.Bitmap)
        mOutBmp = CType(IN_bm.Clone, System.Drawing.Bitmap)

        ' Clamping keeps the value inside the 0-360 range of both controls. An out-of-range
        ' TrackBar.Value throws.
        If IN_basehue < 0 Then IN_basehue = 0
        If IN_basehue > 360 Then IN_basehue = 360

        mHue = IN_basehue ' Setup hue 0-360

        ' Required for Windows Form Designer support
        InitializeComponent()

        ' Set our components to the current values if (need be).
        TrackBar1.Value = CInt(mHue)
        hueValue.Value = CInt(mHue)

        ' Generate the output bitmap
        mOutBmp = CType(mBmp.Clone, System.Drawing.Bitmap)

        ' ChangeHue starts from mBmp each time, so successive hue changes do not compound.
        mOutBmp = GallaNor.CommonModuleAC.ChangeHue(mHue, mBmp)

        ' Show the image on the picturebox
        Preview.Image = mOutBmp

    End Sub

    ''' <summary>
    ''' After Cancel this still holds the last previewed hue, so callers should check DialogResult.
    ''' </summary>
    Public ReadOnly Property Hue() As Single
        Get
            Return mHue
        End Get
    End Property

    ' The trackbar has been updated (user or otherwise) and so we 
    ' need to apply the new value.
    Private Sub TrackBar1_Scroll(ByVal sender As Object, ByVal e As System.EventArgs) Handles TrackBar1.Scroll

        ' Store the hue in our internal variable.
        mHue = TrackBar1.Value

        ' Generate the output bitmap
        Dim oldBmp As System.Drawing.Bitmap = mOutBmp

        mOutBmp = GallaNor.CommonModuleAC.ChangeHue(mHue, mBmp)

        ' mHue comes from the trackbar here and is always a whole number.
        If mHue <> hueValue.Value Then
            hueValue.Value = CInt(mHue)
        End If

        ' Show the image on the picturebox
        Preview.Image = mOutBmp
        If oldBmp IsNot Nothing Then oldBmp.Dispose()

    End Sub

    Private Sub GetColorHue_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load


    End Sub



    ' **** Button Handlers ****

    Private Sub MYOkButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MYOkButton.Click
        DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub MYCancelButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MYCancelButton.Click
        DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub


    Private Sub hueValue_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles hueValue.ValueChanged
        mHue = hueValue.Value

        ' Make sure the trackbar shows the same value as the input box
        If TrackBar1.Value <> CInt(mHue) Then
            TrackBar1.Value = CInt(mHue)

            ' Generate the output bitmap
            Dim oldBmp As System.Drawing.Bitmap = mOutBmp

            mOutBmp = GallaNor.CommonModuleAC.ChangeHue(mHue, mBmp)

            ' Show the image on the picturebox
            Preview.Image = mOutBmp
            If oldBmp IsNot Nothing Then oldBmp.Dispose()


        End If
    End Sub

End Class
End Namespace
