Imports LandaVik

Namespace CompressionP
'Provides storage for information pertinent to a "file"
'entry in a zip archive.
Public Class ZipEntry
Private _size As Integer
Private _compressedSize As Integer
Private _dosTime As Integer
Private _nameLength As Short
Private _crc() As Byte
Private _name As String 'almacena el nombre de archivo
''' <summary>
''' A Nothing name throws. An empty name leaves Name unset, because its setter ignores empty
''' strings.
''' </summary>
Public Sub New(ByVal newName As String)
Dim asciiName As String
If newName Is Nothing Then Throw New ArgumentNullException()
asciiName=ToAsciiName(newName)
' Stored as DOS bits, so only even seconds are kept.
ModifiedDateTime=DateTime.Now
Name=asciiName
_size=0
_compressedSize=0
' 16 bytes. SetCrc accepts only arrays of this same length.
_crc=New Byte(15) {}
End Sub
''' <summary>
''' Each character is decomposed (NFKD) and reduced to its ASCII parts, so "é" becomes "e" and "ﬁ"
''' becomes "fi".
''' </summary>
Private Function ToAsciiName(ByVal source As String) As String
Dim currentChar As Char
Dim index As Integer
Dim result As String
Dim piece As String
result=String.Empty
For index=0 To source.Length - 1
piece=source.Substring(index,1)
piece=piece.Normalize(System.Text.NormalizationForm.FormKD)
If piece.Length=1 Then
' A single character for which ASCUnicode gives 63 ('?') is written as "_".
If LandaVik.StringModule.ASCUnicode(piece)<>63 Then
result &=piece
Else
result &="_"
End If
Else
Dim asciiCount As Integer
asciiCount=0 'contador de caracteres ASCII de la cadena
For charIndex As Integer=0 To piece.Length - 1
currentChar=piece.Chars(charIndex)
If LandaVik.StringModule.ASCUnicode(currentChar)<128 Then
result &=currentChar
asciiCount +=1
End If
Next
' If a decomposed character has no ASCII part, the original character is kept, so the result is
' not always pure ASCII.
If asciiCount=0 Then 'No hay ningún caracter ASCII en la cadena
result &=source.Substring(index,1)
End If
End If
Next
Return result
End Function
'Obtiene o establece los bits de la fecha y hora en formato de archivo DOS.
Public Property DosTime() As Integer
Get
Return _dosTime
End Get
Set(ByVal value As Integer)
_dosTime=value
End Set
End Property
'Obtiene o establece los bits de la longitud del nombre del archivo. (max 65535)
Public Property NameLength() As Short
Get
Return _nameLength
End Get
Set(ByVal value As Short)
If value>65535 Then Throw New ArgumentOutOfRangeException()
_nameLength=value
End Set
End Property
'Obtiene o establece la Fecha y hora de modificación, en la hora local.
Public Property ModifiedDateTime() As DateTime
Get
' Bits 0-4 hold seconds/2, 5-10 minutes, 11-15 hours, 16-20 day, 21-24 month and 25-31 years since
' 1980. Fields that do not form a valid date, as in 0 (month 0), make this throw.
Dim seconds As Integer=2*(_dosTime And 31)
Dim minutes As Integer=(_dosTime >> 5) And 63
Dim hours As Integer=(_dosTime >> 11) And 31
Dim days As Integer=(_dosTime >> 16) And 31
Dim months As Integer=(_dosTime >> 21) And 15
Dim years As Integer=((_dosTime >> 25) And 127) + 1980
Return New DateTime(years,months,days,hours,minutes,seconds)
End Get
Set(ByVal value As DateTime)
' 2024-03-15 10:30:47 gives year 44, month 3, day 15, hour 10, minute 30 and 47>>1 = 23, which
' reads back as 46 seconds. Only years 1980 to 2107 fit the 7-bit field.
DosTime=((value.Year - 1980) And 127)<<25 Or value.Month<<21 Or _
value.Day<<16 Or value.Hour<<11 Or value.Minute<<5 Or value.Second>>1
End Set
End Property
'Obtiene o establece el Nombre del archivo.
Public Property Name() As String
Get
Return _name
End Get
Set(ByVal value As String)
If value Is Nothing OrElse value.Length>65535 Then Throw New ArgumentOutOfRangeException()
' Empty names are ignored and the previous value is kept.
If value.Length=0 Then
Return
End If
_name=value
_nameLength=CShort(value.Length)
End Set
End Property
'Obtiene o establece el Tamaño del archivo en bytes.
Public Property Size() As Integer
Get
Return _size
End Get
Set(ByVal value As Integer)
If value>Integer.MaxValue Then Throw New ArgumentOutOfRangeException()
_size=value
End Set
End Property
'Obtiene o establece el Tamaño comprimido del archivo en bytes.
Public Property CompressedSize() As Integer
Get
Return _compressedSize
End Get
Set(ByVal value As Integer)
If value>Integer.MaxValue Then Throw New ArgumentOutOfRangeException()
_compressedSize=value
End Set
End Property
'El código de verificación de redundancia cíclica del archivo sin comprimir, almacenado como array de bytes, con el byte mas significativo primero.
Public Function GetCrc() As Byte()
' Returns the stored array itself, so changes made by the caller alter the entry.
Return _crc
End Function
Public Sub SetCrc(ByVal value() As Byte)
If value.Length<>_crc.Length Then Throw New ArgumentOutOfRangeException()
' Keeps the caller's array rather than a copy.
_crc=value
End Sub
End Class
End Namespace
