' Describes one data object: its type, address and byte size, sign and float flags, Bp1/Bp2 counts
' and axis sharing, display texts, chart settings, and the step sizes used when its values are
' edited. The constructor sets the defaults the rest of the code relies on, including -1 markers
' and starting array sizes. The increment fields only become meaningful after
' CalcolaParametriBasePerModifiche runs with the object's scaling. That method derives the
' engineering range and the smallest representable step, then sets the base and shift increments
' either from the stored db_ values or from the range.
Option Strict On
Option Explicit On

Imports System.IO.Ports
Imports ECTSCLibrary
Imports LandaVik.StringModule


Public Class OggettoDescrittoreClass

   Public Compare_Stabile As Boolean
   Public Compare_Uguale As Boolean
   Public Compare_indice_oggetto_finestra_confronto As Integer

   Sub New()
      Primo_Bp1_Visibile = 1
      Primo_Bp2_Visibile = 1

      tipo = 0
      SubType = 0

      Representation_for_256_type = 0

      Compare_Stabile = False
      Compare_Uguale = False
      ' Starts at -1, which lies outside any zero-based index.
      Compare_indice_oggetto_finestra_confronto = -1

      Places = New List(Of String)
      ' groupList and groupNList start with one element each, and the two text arrays start with
      ' ten (indices 0 to 9), so UBound-based copies in the subclasses' Clone always find an
      ' array.
      ReDim groupList(0)
      Address = 0
      ASAP3UsesELFAddress = False

      Bp1Count = 1
      Bp2Count = 1

      byte_inizio = New ByteBitClass
      lunghezza_in_bytes = New ByteBitClass

      ReDim DescrizioneOggetto(9)
      ReDim DisplayIdentifierOggetto(9)

      BytesSingolaVar = 1
      FloatValue = False

      ReDim groupNList(0)

      ThreeD_type = False
      Equispaziato = False
      FactoryName = ""
      ASAPName = ""

      ArrayConAssiCondivisi = False
      AsseCondiviso = False
      ' An index of -1 with an empty factory name is the unshared starting state for each axis.
      Bp1SharedAxes_Index = -1
      Bp1SharedAxes_FactoryName = ""

      Bp2SharedAxes_Index = -1
      Bp2SharedAxes_FactoryName = ""

      DaRiordinare = False
      DaRiassegnareInBpNascosti = False

      db_PercentChange = False
      db_IncrementoIngBase = 0.0
      db_IncrementoIngShift = 0.0
      db_IncrementoPercBase = 0.0
      db_IncrementoPercShift = 0.0

      PercentChange = False
      IncrementoIngBase = 0.0
      IncrementoIngShift = 0.0
      ' The percent increments default to 0.5 and 5.0, and CalcolaParametriBasePerModifiche
      ' overwrites them only when IncrementiDefiniti is True.
      IncrementoPercBase = 0.5
      IncrementoPercShift = 5.0

      IncrementiDefiniti = False
      IncrementoPercMinimo = 0.1

      ChartElevation = 38
      ChartRotation = -28
      GridIsVisible = True

      TwoDChartIsVisible = False
      StripRC = 0
      ThreeDChartIsVisible = False

      Exportable = False

      Notes = ""

      Primo_Bp1_Visibile = 1
      Primo_Bp2_Visibile = 1

      Var_ReferenceChannelStatTabOFactoryName = ""
      Var_ReferenceChannel_DisplayIdentifier = ""
      Bp1_ReferenceChannel_DisplayIdentifier = ""
      Bp2_ReferenceChannel_DisplayIdentifier = ""


   End Sub

   ''' <summary>
   ''' TROW through ZROWASSE2 number the rows 1 to 4, matching the riga slots the subclasses fill;
   ''' LIMROW has the same value as YROWVALORI.
   ''' </summary>
   Public Const TROW As Integer = 1
   Public Const YROWVALORI As Integer = 2
   Public Const XROWASSE1 As Integer = 3
   Public Const ZROWASSE2 As Integer = 4
   Public Const LIMROW As Integer = 2

   Public Bp1Count As Integer
   Public Bp2Count As Integer

   Public Bp1Monotonicity As Integer
   Public Bp2Monotonicity As Integer

   Public Primo_Bp1_Visibile As Integer
   Public Primo_Bp2_Visibile As Integer

   ''' <summary>
   ''' Width of the editable engineering range after clamping, set by
   ''' CalcolaParametriBasePerModifiche and used to size the computed increments.
   ''' </summary>
   Private vMaxMin As Double

   Public ValoreIngMin As Double
   Public ValoreIngMax As Double

   Public IncrementoIngMinimo As Double
   Public IncrementoPercMinimo As Double

   Public db_IncrementoIngBase As Double
   Public db_IncrementoIngShift As Double
   Public db_PercentChange As Boolean
   Public db_IncrementoPercBase As Double
   Public db_IncrementoPercShift As Double

   Public IncrementoIngBase As Double
   Public IncrementoIngShift As Double
   Public PercentChange As Boolean
   Public IncrementoPercBase As Double
   Public IncrementoPercShift As Double
   Public IncrementiDefiniti As Boolean

   Public Sub CalcolaParametriBasePerModifiche(ByVal scaling As ScaleConverter, ByVal MinEdit As Double, ByVal MaxEdit As Double, ByVal Format As String)
      Dim tmpvalue As Double
      Dim tmpvalue2 As Double
      Dim TmpBin As ULong
      Dim TmpBin2 As ULong

      MinMaxIngCalcolato(scaling, Me.BytesSingolaVar, Me.lunghezza_in_bytes.QBit, Me.Signed, Me.FloatValue, tmpvalue, tmpvalue2, TmpBin, TmpBin2)

      Dim tmpminvalue As Double
      Dim tmpmaxvalue As Double

      ' The two limits may come back in either order, so they are sorted before being compared
      ' with the edit bounds.
      If tmpvalue < tmpvalue2 Then
         tmpminvalue = tmpvalue
         tmpmaxvalue = tmpvalue2
      Else
         tmpminvalue = tmpvalue2
         tmpmaxvalue = tmpvalue
      End If

      If tmpminvalue < MinEdit Then
         tmpminvalue = MinEdit
         ' A limit pulled in to the edit bound is converted to raw and back, so it lands on a
         ' value the variable can actually hold.
         tmpminvalue = scaling.BintoingDouble_X(scaling.Ingtobin_X(tmpminvalue, Me.BytesSingolaVar, Me.Signed, False), Me.BytesSingolaVar, Me.Signed)

      End If

      If tmpmaxvalue > MaxEdit Then
         tmpmaxvalue = MaxEdit
         tmpmaxvalue = scaling.BintoingDouble_X(scaling.Ingtobin_X(tmpmaxvalue, Me.BytesSingolaVar, Me.Signed, False), Me.BytesSingolaVar, Me.Signed)
      End If

      vMaxMin = Math.Abs(tmpmaxvalue - tmpminvalue)
      ' These take the limits as returned, before sorting and clamping. They are formatted with
      ' Format and read back with Val, which keeps the display precision; Val only treats a period
      ' as the decimal separator.
      Me.ValoreIngMin = Val(FORMATTA_VALORE(tmpvalue, Format))
      Me.ValoreIngMax = Val(FORMATTA_VALORE(tmpvalue2, Format))
      Dim temp0 As Double = scaling.BintoingDouble_X(0, Me.BytesSingolaVar, Me.Signed)
      Dim temp1 As Double = scaling.BintoingDouble_X(1, Me.BytesSingolaVar, Me.Signed)
      ' One raw count expressed in engineering units: the distance between the values of raw 0 and
      ' raw 1.
      Me.IncrementoIngMinimo = Math.Abs(temp1 - temp0)

      Me.IncrementoIngBase = IncrementoIngMinimo
      Me.IncrementoIngShift = IncrementoIngMinimo

      If Me.IncrementiDefiniti Then
         Me.PercentChange = Me.db_PercentChange
      End If

      If Me.IncrementiDefiniti Then
         Me.IncrementoIngBase = Me.db_IncrementoIngBase
      Else
         ' The base step is a 255th of the range, rounded to a whole number of raw steps. For
         ' example, range 100 and step 0.5 give 0.392, the ratio 0.784 rounds to 1, and the step
         ' is 0.5. CType to Integer rounds halves to even, and a ratio too large for Integer lands
         ' in the Catch and becomes 0.
         Me.IncrementoIngBase = vMaxMin / 255.0
         If Me.IncrementoIngMinimo <> 0 Then
            Try
               Me.IncrementoIngBase = CType(Me.IncrementoIngBase / Me.IncrementoIngMinimo, Integer) * Me.IncrementoIngMinimo
            Catch
               Me.IncrementoIngBase = 0.0
            End Try
         End If
      End If

      ' Whether computed or stored, the increment is raised to at least one raw step, so a 0 from
      ' the Catch or from db_ becomes IncrementoIngMinimo.
      If Me.IncrementoIngBase < IncrementoIngMinimo Then Me.IncrementoIngBase = IncrementoIngMinimo

      If Me.IncrementiDefiniti Then
         Me.IncrementoIngShift = Me.db_IncrementoIngShift
      Else
         ' The shift step is a hundredth of the range, snapped the same way: range 100 and step
         ' 0.5 give 1.0, the ratio is 2, and the step stays 1.0.
         Me.IncrementoIngShift = (vMaxMin / 100.0)
         If Me.IncrementoIngMinimo <> 0 Then
            Try
               Me.IncrementoIngShift = CType(Me.IncrementoIngShift / Me.IncrementoIngMinimo, Integer) * Me.IncrementoIngMinimo
            Catch
               Me.IncrementoIngShift = 0.0
            End Try
         End If
      End If

      If Me.IncrementoIngShift < IncrementoIngMinimo Then Me.IncrementoIngShift = IncrementoIngMinimo

      ' Without stored increments, the percent steps keep whatever values they already hold.
      If Me.IncrementiDefiniti Then
         Me.IncrementoPercBase = Me.db_IncrementoPercBase
         Me.IncrementoPercShift = Me.db_IncrementoPercShift
      End If

   End Sub

   Public Bp1SharedAxes_FactoryName As String
   Public Bp1SharedAxes_Index As Integer
   Public Bp2SharedAxes_FactoryName As String
   Public Bp2SharedAxes_Index As Integer

   Public tipo As Integer

   Public SubType As UShort

   Public Representation_for_256_type As Integer

   Public tipondim As Byte
   Public tipoBP As Byte
   Public DaRiordinare As Boolean
   Public DaRiassegnareInBpNascosti As Boolean
   Public AsseCondiviso As Boolean
   Public ArrayConAssiCondivisi As Boolean

   Public ThreeD_type As Boolean
   Public Equispaziato As Boolean
   Public BpVirtuali As Boolean
   Public RangeCorrectionModeForEquiSpacedBP As Integer

   Public DisplayIdentifierOggetto() As String
   Public DescrizioneOggetto() As String

   Public Exportable As Boolean
   Public Notes As String

   Public Unita As String
   Public FactoryName As String
   Public ASAPName As String
   Public Address As ULong
   Public ASAP3UsesELFAddress As Boolean
   Public byte_inizio As ByteBitClass
   Public lunghezza_in_bytes As ByteBitClass
   Public BytesSingolaVar As Byte
   Public FloatValue As Boolean
   Public Signed As Boolean
   Public GiaLetto As Boolean

   Public Places As List(Of String)

   Public ChartElevation As Single
   Public ChartRotation As Single
   Public GridIsVisible As Boolean
   Public TwoDChartIsVisible As Boolean
   Public StripRC As Integer
   Public OneCurve As Boolean
   Public ThreeDChartIsVisible As Boolean

   Public groupNList() As Integer
   Public groupList() As String

   Public Var_ReferenceChannelStatTabOFactoryName As String
   Public Var_ReferenceChannel_DisplayIdentifier As String
   Public Bp1_ReferenceChannel_DisplayIdentifier As String
   Public Bp2_ReferenceChannel_DisplayIdentifier As String

End Class
