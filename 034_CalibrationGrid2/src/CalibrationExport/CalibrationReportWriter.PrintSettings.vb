Imports GallaNor
Imports VallaLin

Namespace CalibrationExport
Partial Module CalibrationReportWriter

    Public Structure PrintSettings
        Dim Label As String
        Dim Limit As Integer
        Dim TotalTime As Integer
        Dim IsEnabled As Boolean
        ' The print page set-up reads the same fields as the chosen printer, the page height and width in hundredths
        ' of an inch and the orientation.
        Public Property PrinterName As String
            Get
                Return Label
            End Get
            Set(value As String)
                Label = value
            End Set
        End Property
        Public ReadOnly Property DefaultPRTFile As String
            Get
                Return Label
            End Get
        End Property
        Public Property PaperHeight As Integer
            Get
                Return Limit
            End Get
            Set(value As Integer)
                Limit = value
            End Set
        End Property
        Public Property PaperWidth As Integer
            Get
                Return TotalTime
            End Get
            Set(value As Integer)
                TotalTime = value
            End Set
        End Property
        Public Property IsLandscape As Boolean
            Get
                Return IsEnabled
            End Get
            Set(value As Boolean)
                IsEnabled = value
            End Set
        End Property
    End Structure

    ' Calcolo quantità massima di calibrazioni su impianto AI
    Public Sub ComputeRoundedValue()
        ' basta l'ultimo punto di testa (a partire da ZERO) per conoscere quante calibrazioni possiedo in memoria
        MaxLineLength = CInt((Config.TotalTime - CalibrationGrid2.CalibrationGridModule.FirstVisibleIndex - CalibrationGrid2.CalibrationGridModule.SelectedCount) / LeftMargin)
    End Sub


    ' Popolamento lista oggetti

#Disable Warning IDE1006 ' Naming Styles
    ''' <summary>
    ''' Fills VisibleGroups with the objects of IdPlant that belong to groupId and pass filterList,
    ''' then returns its length in count. Sorting is ordinal and ignores case, and OrderBy is
    ''' stable, so equal texts keep object order.
    ''' </summary>
    Public Sub BuildSortedList(ByVal IdPlant As Integer, ByVal groupId As Integer, ByVal filterList As List(Of Integer), ByVal includeDescription As Boolean, ByVal includeIdentifier As Boolean, ByVal includeFactory As Boolean, ByVal option4 As Boolean, ByVal option5 As Boolean, ByVal option6 As Boolean, ByVal option7 As Boolean, ByVal sortAlphabetically As Boolean, ByRef count As Integer)
#Enable Warning IDE1006 ' Naming Styles
        ' VisibleGroups must already exist before the first call, because it is cleared here and
        ' never created.
        VisibleGroups.Clear()
        count = 0

        ' popolo lista master di tutti gli oggetti... verifico l'appartenenza a gruppo di impianti e alla LISTA di selezione
        Dim objectCount As Integer = App.State.ApplicationState.Calibrations(IdPlant).num_oggetti

        ' Objects are numbered from 1 to num_oggetti inclusive, so filterList must hold indexes in
        ' this same 1-based numbering.
        For objectIndex As Integer = 1 To objectCount
            If App.State.ApplicationState.Calibrations(IdPlant).GroupArrayINTContiene(CType(App.State.ApplicationState.Calibrations(IdPlant).OGGETTI_ARRAY(objectIndex), OggettoDescrittoreClass).groupNList, IdPlant, groupId) Then
                Dim include As Boolean = True ' considero l'oggetto tranne nel caso dove ho creato una LISTA per filtrare, in questo caso accetto solo gli oggetti presenti nella lista
                ' A filterList of Nothing accepts every object in the group, while an empty list
                ' accepts none.
                If filterList IsNot Nothing Then include = filterList.Contains(objectIndex)
                ' non trascuro oggetto se rientra nel mio filtro
                If include Then

                    ' memorizzo stringa identificativa oggetto
                    Dim text As String = ""
                    ' PANNELLO ACCESSO MEMORIZZAZIONI: DEVO PRENDERE TUTTI GLI OGGETTI DENTRO IL MIO PLANT ANCHE SE INIBITI E SENZA LIMIT TARI 
                    Dim descriptor As OggettoDescrittoreClassFromDatabase = App.State.ApplicationState.Calibrations(IdPlant).OGGETTI_ARRAY(objectIndex)
                    ' nome factory
                    If includeFactory Then
                        ' The separator goes only between parts already present, so there is none
                        ' at the start; with separator " - ", "F1" and "ID7" give "F1 - ID7".
                        If text <> "" Then text += _separator
                        text += CType(descriptor, OggettoDescrittoreClass).FactoryName
                    End If
                    If includeIdentifier Then
                        If text <> "" Then text += _separator
                        ' The accessor gets LanguageIndex + 1, so a LanguageIndex of 0 asks for
                        ' language 1.
                        text += CType(descriptor, OggettoDescrittoreClass).DisplayIdentifierOggetto(App.State.ApplicationState.LanguageIndex + 1)
                    End If
                    If includeDescription Then
                        If text <> "" Then text += _separator
                        text += CType(descriptor, OggettoDescrittoreClass).DescrizioneOggetto(App.State.ApplicationState.LanguageIndex + 1)
                    End If
                    descriptor = Nothing

                    ' memorizzo nella lista
                    Dim item As PrintItem
                    item.GroupId = groupId
                    item.Text = text
                    item.ObjectIndex = objectIndex
                    VisibleGroups.Add(item)
                End If
            End If
        Next

        ' ordine alfabetico
        If sortAlphabetically Then VisibleGroups = VisibleGroups.OrderBy(Function(i) i.Text, StringComparer.OrdinalIgnoreCase).ToList

        ' restituisco lunghezza lista
        count = VisibleGroups.Count
    End Sub

    Public Structure PrintItem
        Dim GroupId As Integer
        Dim Text As String
        Dim ObjectIndex As Integer
    End Structure

    ' classe per rappresentazione comando nelle combox
    Public Class ExportState
        Public Sub New()
            ' inizializzo corretta
            _label = ""
        End Sub
        Public Property ItemData() As Integer
        Private _label As String

        Public Function GetLabel() As String
            Return _label
        End Function

        Public Sub SetLabel(ByVal value As String)
            _label = value
        End Sub

        Public Overrides Function ToString() As String
            Return _label
        End Function

        ''' <summary>
        ''' Equality is by label text only, so any object whose ToString gives the same label, a
        ''' plain String included, counts as equal, and ItemData plays no part.
        ''' </summary>
        Public Overrides Function Equals(ByVal obj As Object) As Boolean
            If obj Is Nothing Then Return False
            Return obj.ToString() = _label
        End Function

    End Class

End Module
End Namespace
