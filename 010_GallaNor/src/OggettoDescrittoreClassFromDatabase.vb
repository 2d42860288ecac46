''' <summary>
''' Descriptor variant carrying four row objects in riga(1) to riga(4); slot 0 of the array is left
''' empty. Clone starts from a shallow MemberwiseClone, then gives the copy its own ByteBitClass
''' objects, its own cloned rows, a new Places list, and fresh copies of groupNList and both
''' description arrays. Changing those parts of the clone therefore leaves the source untouched.
''' Clone needs all four rows to be set. Reference fields it does not replace, such as groupList,
''' stay shared, so any new reference field needs its own copy step here.
''' </summary>
Public Class OggettoDescrittoreClassFromDatabase

   Inherits OggettoDescrittoreClass
   Implements ICloneable

   Sub New()
      MyBase.New()
      ReDim riga(4)
      riga(1) = New RigaClassFromDatabase
      riga(2) = New RigaClassFromDatabase
      riga(3) = New RigaClassFromDatabase
      riga(4) = New RigaClassFromDatabase

   End Sub
   Public riga() As RigaClassFromDatabase

   Public Overloads Function Clone() As Object Implements System.ICloneable.Clone
      Dim tempogg As OggettoDescrittoreClassFromDatabase
      tempogg = CType(Me.MemberwiseClone, OggettoDescrittoreClassFromDatabase)
      tempogg.byte_inizio = CType(Me.byte_inizio.Clone, ByteBitClass)
      tempogg.lunghezza_in_bytes = CType(Me.lunghezza_in_bytes.Clone(), ByteBitClass)
      ReDim tempogg.riga(UBound(Me.riga))
      tempogg.riga(1) = CType(Me.riga(1).Clone, RigaClassFromDatabase)
      tempogg.riga(3) = CType(Me.riga(3).Clone, RigaClassFromDatabase)
      tempogg.riga(2) = CType(Me.riga(2).Clone, RigaClassFromDatabase)
      tempogg.riga(4) = CType(Me.riga(4).Clone, RigaClassFromDatabase)
      tempogg.Places = New List(Of String)(Me.Places)
      ReDim tempogg.groupNList(UBound(Me.groupNList))
      Array.Copy(Me.groupNList, tempogg.groupNList, UBound(Me.groupNList) + 1)
      ReDim tempogg.DisplayIdentifierOggetto(UBound(Me.DisplayIdentifierOggetto))
      Array.Copy(Me.DisplayIdentifierOggetto, tempogg.DisplayIdentifierOggetto, UBound(Me.DisplayIdentifierOggetto) + 1)
      ReDim tempogg.DescrizioneOggetto(UBound(Me.DescrizioneOggetto))
      Array.Copy(Me.DescrizioneOggetto, tempogg.DescrizioneOggetto, UBound(Me.DescrizioneOggetto) + 1)
      Return tempogg
   End Function

End Class
