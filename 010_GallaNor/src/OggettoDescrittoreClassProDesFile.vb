''' <summary>
''' Descriptor variant holding four row objects in riga(1) to riga(4), with slot 0 left empty, plus
''' a CalibrationHistoryClass created in the constructor. Clone starts from a shallow
''' MemberwiseClone, then gives the copy its own ByteBitClass objects, its own cloned rows and
''' history, a new Places list, and fresh copies of groupNList and both description arrays. Clone
''' needs all four rows and the history to be set. Reference fields it does not replace, such as
''' groupList, stay shared with the source, so any new reference field needs its own copy step here.
''' </summary>
Public Class OggettoDescrittoreClassProDesFile

   Inherits OggettoDescrittoreClass
   Implements ICloneable

   Sub New()
      MyBase.New()
      ReDim riga(4)
      riga(1) = New RigaClassProDesFile
      riga(2) = New RigaClassProDesFile
      riga(3) = New RigaClassProDesFile
      riga(4) = New RigaClassProDesFile
      history = New CalibrationHistoryClass
   End Sub

   Public riga() As RigaClassProDesFile

   Public history As CalibrationHistoryClass
   Public Overloads Function Clone() As Object Implements System.ICloneable.Clone
      Dim tempogg As OggettoDescrittoreClassProDesFile
      tempogg = CType(Me.MemberwiseClone, OggettoDescrittoreClassProDesFile)
      tempogg.byte_inizio = CType(Me.byte_inizio.Clone, ByteBitClass)
      tempogg.lunghezza_in_bytes = CType(Me.lunghezza_in_bytes.Clone(), ByteBitClass)
      ReDim tempogg.riga(UBound(Me.riga))
      tempogg.riga(1) = CType(Me.riga(1).Clone, RigaClassProDesFile)
      tempogg.riga(3) = CType(Me.riga(3).Clone, RigaClassProDesFile)
      tempogg.riga(2) = CType(Me.riga(2).Clone, RigaClassProDesFile)
      tempogg.riga(4) = CType(Me.riga(4).Clone, RigaClassProDesFile)
      tempogg.history = CType(Me.history.Clone, CalibrationHistoryClass)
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
