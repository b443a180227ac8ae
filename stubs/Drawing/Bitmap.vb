' Stand-in for one member of Mono's System.Drawing: libgdiplus's RotateFlip flips a bitmap's own
' pixels, but once a Graphics has drawn on a 32-bit ARGB bitmap, what is drawn and read is a
' separate copy, which stays unflipped. Board's Bitmap is this class: RotateFlip flips a clone,
' which no Graphics draws on; everything else is the System.Drawing.Bitmap it holds.
Public Class Bitmap

    Private Picture As System.Drawing.Bitmap

    Public Sub New(ByVal width As Integer, ByVal height As Integer)
        Picture = New System.Drawing.Bitmap(width, height)
    End Sub

    Public ReadOnly Property Width() As Integer
        Get
            Return Picture.Width
        End Get
    End Property

    Public ReadOnly Property Height() As Integer
        Get
            Return Picture.Height
        End Get
    End Property

    Public Sub RotateFlip(ByVal rotateFlipType As RotateFlipType)
        Dim Flipped As System.Drawing.Bitmap = Picture.Clone()
        Flipped.RotateFlip(rotateFlipType)
        Picture.Dispose()
        Picture = Flipped
    End Sub

    Public Shared Widening Operator CType(ByVal bitmap As Bitmap) As System.Drawing.Bitmap
        Return bitmap.Picture
    End Operator

End Class
