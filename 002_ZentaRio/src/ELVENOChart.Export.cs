#region Using directives


using System;
using System.Drawing;
using System.Collections.Generic;
using System.Windows.Forms;
using System.Data;
using System.IO;
using Microsoft.VisualBasic;

#endregion

namespace ZentaRio
{
    /// <summary>
    /// ECT ELVENO chart object.
    /// </summary>
    public partial class ELVENOChart : System.Windows.Forms.UserControl
    {
        public void SetCursorsCount(int cc)
        {
            if (cc == 1)
            {

                
                // With one cursor the second cursor and its overview twin are hidden and their
                // labels cleared, and the first cursor becomes the last used.
                CursorsCount = 1;
                this.secondaryCursor.Visible = false;
                this.OverviewCursorB.Visible = false;
                this.dtime.Text = "";
                this.SecondCursorLabel.Text = "";

                SetLastUsedCursorIndex(0);

                //Aggiorna il posizionamento dei cursori
                ApplyColumnVisibility();
                BeginChartUpdate();
                UpdateCursorDisplay(-1);


            }

            else
            {

                //Cursore 1

                var MinimumX = mainChart.ViewXY.XAxes[0].Minimum;
                var MaximumX = mainChart.ViewXY.XAxes[0].Maximum;
                CursorsCount = 2;



                // The second cursor is placed a tenth of the visible range past the first, clamped
                // so it never passes the axis maximum, e.g. range 0 to 100 and first cursor at 95
                // gives 100.
                double spostamento = (mainChart.ViewXY.XAxes[0].Maximum - mainChart.ViewXY.XAxes[0].Minimum) / 10;
                if (primaryCursor.ValueAtXAxis + spostamento > mainChart.ViewXY.XAxes[0].Maximum)
                {
                    spostamento = mainChart.ViewXY.XAxes[0].Maximum - primaryCursor.ValueAtXAxis;
                }


                //Cursore 2
                secondaryCursor.ValueAtXAxis = primaryCursor.ValueAtXAxis + spostamento;
                secondaryCursor.Visible = true;

                //Cursore 3
                OverviewCursorB.ValueAtXAxis = OverviewCursorA.ValueAtXAxis + spostamento;
                OverviewCursorB.Visible = true;



                //Potrebbero cambiare gli estremi
                mainChart.ViewXY.XAxes[0].Minimum = MinimumX;
                mainChart.ViewXY.XAxes[0].Maximum = MaximumX;



                //Aggiorna il posizionamento dei cursori
                ApplyColumnVisibility();
                BeginChartUpdate();
                UpdateCursorDisplay(-1);
            }

            // Both branches open a chart update, so it is closed once here.
            EndChartUpdate();
        }








        /// <summary>	
        /// Stampa il grafico su foglio A4.	
        /// </summary>	
        /// <remarks></remarks>
        public void PrintChart()
        {
            //Stamp on A4
            mainChart.PrintPreview("", "", true);
        }


        /// <summary>	
        /// Ritorna il colore del testo del canale presente alla posizione i-esima del grafico. 	
        /// </summary>	
        /// <param name="index">Posizione desiderata</param>	
        /// <returns>Colore del testo</returns>	
        private Color GetSeriesColor(int index)
        {
            // On a white background series text is darkened, otherwise lightened, to keep
            // contrast.
            if ((ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("WhiteBackground", bool.TrueString).settingValue == bool.TrueString))
            {
                return System.Windows.Forms.ControlPaint.Dark(this.SeriesColors[index]);
            }
            else
            {
                return System.Windows.Forms.ControlPaint.Light(this.SeriesColors[index]);
            }
        }

        /// <summary>	
        /// Ritorna il colore delle linee dei cursori 	
        /// </summary>	
        /// <returns></returns>	
        private Color GetCursorLineColor()
        {
            return this.cursorLineColor;
        }

        /// <summary>	
        /// Ritorna il colore dei caratteri del grafico.	
        /// </summary>	
        /// <returns>Colore dei caratteri</returns>	
        private Color GetForegroundColor()
        {
            // Text is black on a white background and white otherwise; the setting defaults to
            // true.
            if ((ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("WhiteBackground", bool.TrueString).settingValue == bool.TrueString))
            {
                return Color.Black;
            }
            else
            {
                return Color.White;
            }
        }


        #region Subroutine risposta ad eventi

        /// <summary>	
        /// Gestore di evento, attualmente non gestito. 	
        /// </summary>	
        /// <param name="sender">Oggetto generante l'evento</param>	
        /// <param name="e">Informazioni generanti l'evento</param>	
        private void OnChartEvent(System.Object sender, System.EventArgs e)
        {
        }
        #endregion

        #region creazione file
        
        /// <summary>	
        /// Esporta le informazioni contenute nel grafico in formato 2D.	
        /// </summary>	
        /// <remarks></remarks>
        public void ExportTo2DFormat()
        {

            AlsaVo.TwoDClass ExportTo2DFormatObj = default(AlsaVo.TwoDClass);
            int NumberOfChannels = 0;
            int SamplesForChannel = 0;
            double[,] data = null;
            double[] dummy = new double[0];
            double[] timeArrayinSeconds = null;
            bool variableSampleRate = false;

            string TargetShortFileName_WithoutExtension = Path.GetFileNameWithoutExtension(this.ChartName[0]).ToUpper();

            ElneTix.PartClass p = new ElneTix.PartClass(ElneTix.CommonEnums.DataFileTypeEnum.TwoD);

            //Al massimo il tempo resta pari a quello attuale.
            this.PopulatePart(ref p, this.Duration[0]);

            if (p.Channels.Rows.Count == 0)
            {
                string[] dummy1 = null;
                ElneTix.LanguageAndUIStaticClass.Filtered_Gestione_MsgBox(this.OwnerForm, MsgBoxStyle.OkOnly, 55, dummy1);
                return;
            }


            // Only the first managed, visible, left-side channel decides whether the 2D export
            // uses a variable sample rate.
            foreach (string k in SeriesData.GetACopyOfPrivateDictionary().Keys)
            {
                if ((this.SeriesData.GetManaged(k) && this.SeriesData.GetSeriesVisible(k)))
                {
                    if (SeriesData.GetSide(k) == ElneTix.CommonEnums.SIDE.MAIN)
                    {
                        variableSampleRate = this.SeriesData.GetSamplingRateIsVariable(k);
                        break;
                    }
                }
            }

            ExportTo2DFormatObj = new AlsaVo.TwoDClass(ElneTix.LanguageAndUIStaticClass.GetSelectedLanguage(), ElneTix.LanguageAndUIStaticClass.GetLinguaSel(), ElneTix.LanguageAndUIStaticClass.GetApplicationMenu(), ElneTix.LanguageAndUIStaticClass.GetCommonMenu());


            NumberOfChannels = p.Channels.Rows.Count;
            // Every channel is assumed to have the same record count as the first row.
            SamplesForChannel = System.Convert.ToInt32(p.Channels.Rows[0]["DataRecordCount"]);
            data = new double[NumberOfChannels, SamplesForChannel];


            for (int iCol = 0; iCol < NumberOfChannels; iCol++)
            {
                double[] tempdati = new double[0];

                // A channel whose values cannot be read keeps zeros in its row of the matrix.
                if (p.CoordinatePuntiCanale[iCol].GetValues(ref tempdati))
                {
                    for (int T = 0; T < SamplesForChannel; T++)
                    {
                        data[iCol, T] = tempdati[T];
                    }
                }

            }

            dummy = new double[0];
            p.CanaleTempi[0].GetValues(ref dummy);
            timeArrayinSeconds = dummy;


            ExportTo2DFormatObj.TwoDConvertion(this.OwnerForm, TargetShortFileName_WithoutExtension, p.Channels, p.Duration, p.DataInizioParte, p.IntestazioneParte, timeArrayinSeconds, data, variableSampleRate);

        }
        
        #endregion

        
        /// <summary>	
        /// Ottiene il delta fra il solo primo ed ultimo tempo, e il massimo è minimo dei deltaT dei campioni  di un certo canale. 	
        /// </summary>	
        /// <param name="TimeArrayInSeconds">Array dei tempi del canale</param>	
        /// <param name="FirstIndex">Indice del primo campione visualizzato</param>	
        /// <param name="LastIndex">Indice dell'ultimo campione visualizzato</param>	
        /// <param name="count">Numero di campioni visualizzato</param>	
        /// <param name="MinimumSamplingRate">Minimo SamplingRate calcolato</param>	
        /// <param name="MaximumSamplingRate">Massimo SamplingRate calcolato</param>	
        /// <remarks></remarks>
        private void ComputeSamplingRates(double[] TimeArrayInSeconds, ref int FirstIndex, ref int LastIndex, ref int count, ref double MinimumSamplingRate, ref double MaximumSamplingRate)
        {

            double prevT = 0;
            bool fuoritolleranza = false;

            for (int T = 0; T < TimeArrayInSeconds.Length; T++)
            {

                double currT = TimeArrayInSeconds[T];

                // Only samples inside the current X axis range count; FirstIndex is set once,
                // LastIndex moves on to the last sample in range.
                if (currT >= this.mainChart.ViewXY.XAxes[0].Minimum & currT <= this.mainChart.ViewXY.XAxes[0].Maximum)
                {
                    if (FirstIndex < 0)
                    {
                        FirstIndex = T;
                    }

                    LastIndex = T;
                    count = count + 1;

                    //Non si considerano i primi due campioni, poiché il delta iniziale non viene considerato per determinare il massimo e #il minimo è grande a piacere #quindi, salvo assurdità (tipo tempi pari a zero) ho un comportamento corretto in ogni caso #NON CAMBIARE L'ORDINE WhIF e il count (più sopra), DOVE C'è count = count + 1 + 1, o simili
                    if ((count > 1))
                    {

                        //Evita i casi in cui ho due campioni troppo vicini, che potrebbero generare una frequenza troppo elevata. #[Evito quindi il campionamento a 100MHz sulle mdf]
                        if (((currT - prevT)) >= ElneTix.TimeAndFrequencyStaticClass.GetTolleranzaTempi())
                        {
                            //#Salto in avanti di step e aggiorno
                            double ds = (1d / (currT - prevT));

                            if ((MinimumSamplingRate > ds))
                            {
                                MinimumSamplingRate = ds;
                            }
                            if ((MaximumSamplingRate < ds))
                            {
                                MaximumSamplingRate = ds;
                            }



                        }
                        else
                        {
                            fuoritolleranza = true;
                        }
                    }

                    prevT = currT;
                }
            }


            // With any step under tolerance, both rates become the average over the whole channel,
            // not just the visible range, e.g. 1001 samples from 0 to 10 s give 0.01 s and 100 per
            // second.
            if (fuoritolleranza == true)
            {
                //# Se si ha almeno un punto fuori tolleranza, probabilmente la strumentazione in questa stiamo visualizzando i ##dati non ha una risoluzione adeguata, quindi non ha senso usare le differenze di tempo ##Ripiego sulla stima della frequenza globale del canale (cosa che accade di solito su archivio mdf per cui se faccio #zoom su eventuali flussi a 100MHz potrei farmi "Fregare")

                double DeltaPrestabilito = (TimeArrayInSeconds[TimeArrayInSeconds.Length - 1] - TimeArrayInSeconds[0]) / (TimeArrayInSeconds.Length - 1);
                double freqApprossimata = 1 / DeltaPrestabilito;

                MinimumSamplingRate = freqApprossimata;
                MaximumSamplingRate = freqApprossimata;
            }



        }


        /// <summary>	
        /// Fa interpolazione dei valori dei canali, basandosi sull'array di tempi del timeArray corrente, rapportando fra di loro un canale  per volta usando le routine di interpolazione opportune (parte statica di ECT Ac).	
        /// </summary>	
        /// <param name="a"></param>	
        /// <remarks></remarks>
        private void PopulatePart(ref ElneTix.PartClass a, double newstoptimeinseconds)
        {

            // With a date axis, X values are turned back to seconds before the channels are read
            // and restored afterwards, so the sampling and tick arithmetic works in seconds.
            bool dateaxis = ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("DateAxis", false).settingValue == bool.TrueString;
            if ((dateaxis == true))
            {
                OffsetTimeFromDateToSecondsForAllParts();
            }

            PopulatePartChannels(ref a, newstoptimeinseconds);

            // The same flag is read again, so the restore runs exactly when the offset above ran.
            if ((dateaxis == true))
            {
                OffsetTimeFromSecondsToDateForAllParts();
            }
        }


        /// <summary>	
        /// Fa interpolazione dei valori dei canali, basandosi sull'array di tempi del timeArray corrente, rapportando fra di loro un canale  per volta usando le routine di interpolazione opportune (parte statica di ECT Ac).	
        /// </summary>	
        /// <param name="a"></param>	
        /// <remarks></remarks>
        private void PopulatePartChannels(ref ElneTix.PartClass a, double newstoptimeinseconds)
        {
            ExportSeriesData = new SeriesDataClass();
            ExportSeriesData.Clear();

            int NumberOfValidNonTimeChannels = -1;
            string firstgoodchannelGUID = "";


            //Catalogo la lista dei canali managed e visibili su left side
            Dictionary<string, SimpleSeriesDataClass> GUIDPrivateDictionary = this.SeriesData.GetACopyOfPrivateDictionary();
            foreach (string GUID in GUIDPrivateDictionary.Keys)
            {
                if ((this.SeriesData.GetManaged(GUID) && this.SeriesData.GetSeriesVisible(GUID)))
                {
                    if (SeriesData.GetSide(GUID) == ElneTix.CommonEnums.SIDE.MAIN)
                    {
                        if (firstgoodchannelGUID == "")
                        {
                            firstgoodchannelGUID = GUID;
                        }

                        // The count starts at -1, so it ends as the highest index, not the number
                        // of channels; the arrays below are sized with one more.
                        NumberOfValidNonTimeChannels = NumberOfValidNonTimeChannels + 1;

                        SimpleSeriesDataClass simpleseriesdata = this.SeriesData.GetItem(GUID);
                        this.ExportSeriesData.Add(simpleseriesdata, GUID);
                    }
                }
            }


            //Se non ho nulla, esco
            if (NumberOfValidNonTimeChannels == -1)
            {
                return;
            }

            int FirstIndex = -1;
            int LastIndex = -1;
            int rows = 0;
            // Start at the opposite extremes so the first accepted delta sets both rates; if no
            // delta is accepted and the tolerance flag stays clear, they stay at these values.
            double MinimumSamplingRate = double.MaxValue;
            double MaximumSamplingRate = double.MinValue;



            // Every exported channel reuses the time base of the first managed, visible, left-side
            // channel; the other channels are sampled at these times.
            double[] _rawtimearrayinsec = this.GetChartXValuesFromGUID(this.mainChart, firstgoodchannelGUID);
            ComputeSamplingRates(_rawtimearrayinsec, ref FirstIndex, ref LastIndex, ref rows, ref MinimumSamplingRate, ref MaximumSamplingRate);

            if (FirstIndex < 0)
            {
                return;
            }

            // At least one time sample of the first channel lies inside the visible X range here,
            // so both indices are set.
            double tempfulltime = (_rawtimearrayinsec[LastIndex] - _rawtimearrayinsec[FirstIndex]);

            // Average rate is samples minus one over the visible span, e.g. 11 samples over 2 s
            // give 5 per second. A single visible sample gives zero over zero.
            double passo2 = ((rows - 1) / tempfulltime);

            a.Duration = tempfulltime;


            //Correzioni per tempo tutto a zero
            if ((newstoptimeinseconds == 0))
            {
                MinimumSamplingRate = 1;
                MaximumSamplingRate = 1;
                passo2 = 1;
                a.Duration = 0;
            }




            //Creazione dell'array ridimensionato
            double[] _temparraysource = new double[LastIndex - FirstIndex + 1];
            for (int i = FirstIndex; i <= LastIndex; i++)
            {
                _temparraysource[i - FirstIndex] = _rawtimearrayinsec[i];
            }


            //--------------------------------------
            //Risizing dell'array delle tracce dst
            //--------------------------------------



            int currentCount = -1;

            Array.Resize(ref a.CanaleTempi, NumberOfValidNonTimeChannels + 1);
            Array.Resize(ref a.CoordinatePuntiCanale, NumberOfValidNonTimeChannels + 1);


            // This loop must apply the same filter in the same key order as the one above, so
            // currentCount stays in step with the array sizes.
            foreach (string GUID in GUIDPrivateDictionary.Keys)
            {
                if ((this.SeriesData.GetManaged(GUID) && this.SeriesData.GetSeriesVisible(GUID)))
                {

                    if (SeriesData.GetSide(GUID) == ElneTix.CommonEnums.SIDE.MAIN)
                    {


                        currentCount = currentCount + 1;

                        a.CanaleTempi[currentCount] = new ElneTix.MemoryBasedChannel(rows);
                        a.CanaleTempi[currentCount].SetValues(_temparraysource);

                        a.CoordinatePuntiCanale[currentCount] = new ElneTix.MemoryBasedChannel(rows);
                        double[] _tempdati = new double[0];
                        // The buffer is sized by the channel and then filled by offset from
                        // FirstIndex, so it must hold LastIndex - FirstIndex + 1 values.
                        a.CoordinatePuntiCanale[currentCount].ResizeArray(ref _tempdati);

                        for (int i = FirstIndex; i <= LastIndex; i++)
                        {
                            double currRawData;
                            TrySolveYValue(GUID, _rawtimearrayinsec[i], out currRawData);
                            // Times where the channel has no value are written as NaN, keeping
                            // every channel the same length as the time array.
                            if (ElneTix.MDFUtility.HasValue(currRawData))
                            {
                                _tempdati[i - FirstIndex] = currRawData;
                            }
                            else
                            {
                                _tempdati[i - FirstIndex] = double.NaN;
                            }
                        }

                        a.CoordinatePuntiCanale[currentCount].SetValues(_tempdati);
                        a.CoordinatePuntiCanale[currentCount].SetEnabled(true);

                        DataRow dr = a.Channels.NewRow();
                        dr["GUID"] = GUID;
                        dr["Name"] = this.ExportSeriesData.GetChannelFactoryName(GUID);
                        dr["DisplayName"] = this.ExportSeriesData.GetChannelDisplayName(GUID);
                        dr["DeviceName"] = this.ExportSeriesData.GetDeviceName(GUID);
                        dr["IDSymbolBase64"] = ProjectLibrary.ToBase64(this.ExportSeriesData.GetIDSymbol(GUID));
                        dr["Unit"] = this.ExportSeriesData.GetUnit(GUID);
                        dr["Format"] = this.ExportSeriesData.GetFormat(GUID);
                        dr["G1"] = this.ExportSeriesData.GetG1(GUID);
                        dr["O1"] = this.ExportSeriesData.GetO1(GUID);
                        dr["G2"] = this.ExportSeriesData.GetG2(GUID);
                        dr["O2"] = this.ExportSeriesData.GetO2(GUID);
                        dr["G3"] = this.ExportSeriesData.GetG3(GUID);
                        dr["O3"] = this.ExportSeriesData.GetO3(GUID);
                        dr["Signed"] = this.ExportSeriesData.GetSigned(GUID);
                        dr["Size"] = this.ExportSeriesData.GetSize(GUID);
                        dr["Minimum"] = this.ExportSeriesData.GetMinimum(GUID);
                        dr["Maximum"] = this.ExportSeriesData.GetMaximum(GUID);
                        dr["EFIID"] = this.ExportSeriesData.GetEFIID(GUID);

                        // Every exported channel is marked numeric and variable-rate, whatever the
                        // source channel was.
                        dr["IsNumeric"] = true;
                        dr["IsFloat"] = this.ExportSeriesData.GetIsFloat(GUID);

                        dr["DataRecordCount"] = rows;

                        dr["VariableSamplingRate"] = true;
                        dr["AverageSamplingRate"] = passo2;
                        dr["MinimumSamplingRate"] = MinimumSamplingRate;
                        dr["MaximumSamplingRate"] = MaximumSamplingRate;

                        dr["Managed"] = true;
                        dr["LinePenWidth"] = this.ExportSeriesData.GetThickness(GUID);
                        dr["LineType"] = this.ExportSeriesData.GetLineType(GUID);
                        dr["Formula"] = this.ExportSeriesData.GetFormula(GUID);
                        dr["Segment"] = this.ExportSeriesData.GetSegment(GUID);

                        a.Channels.Rows.Add(dr);

                    }



                }
            }

            // Dates are set only for a positive duration. Seconds become ticks by multiplying by
            // 10,000,000, e.g. 1.5 s is 15,000,000 ticks past the part start.
            if ((newstoptimeinseconds > 0))
            {
                a.DataInizioParte = new DateTime((long)(_temparraysource[0] * 10000000 + this.PartStartDate[0].Ticks));
                a.UTCTimeOffsetInMinutes = this.MainPart.UTCTimeOffsetInMinutes;

                // The end date adds the visible span to the first visible sample.
                a.DataFineParte = new DateTime((long)(_temparraysource[0] * 10000000 + this.PartStartDate[0].Ticks + tempfulltime * 10000000));
            }

            a.AverageSamplingRate = passo2;
            a.IntestazioneParte = ((SessionHeader[0]));
        }

        #region File export
        /// <summary>	
        /// Esporta le informazioni contenute nel grafico in un file EBL.	
        /// </summary>	



        public void ExportToEBLfile()
        {
           string[] dummy = null;

           string AppLevelLastLogFileTypeSaved  = ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("LastOpenedLogFileType", "EBL").settingValue;

           // After an MDF, MF4 or DAT log was last opened a notice is shown first, but the export
           // goes on.
           if (AppLevelLastLogFileTypeSaved == ElneTix.CommonEnums.DataFileTypeEnum.MDF.ToString() || AppLevelLastLogFileTypeSaved == ElneTix.CommonEnums.DataFileTypeEnum.MF4.ToString() || AppLevelLastLogFileTypeSaved == ElneTix.CommonEnums.DataFileTypeEnum.DAT.ToString())
           {
                ElneTix.LanguageAndUIStaticClass.Filtered_Gestione_MsgBox(OwnerForm, MsgBoxStyle.OkOnly, 40, dummy);
           }
 
            switch (this.ShowSaveEblDialog())
            {
                case MsgBoxResult.Ok:
                   ElneTix.LanguageAndUIStaticClass.Filtered_Gestione_MsgBox(this.OwnerForm, MsgBoxStyle.OkOnly, 1, dummy);
                    break;
                case MsgBoxResult.No:
                   ElneTix.LanguageAndUIStaticClass.Filtered_Gestione_MsgBox(this.OwnerForm, MsgBoxStyle.OkOnly, 10, dummy);
                    break;
            }
        }

        private MsgBoxResult ShowSaveEblDialog()
        {
            string initialdirectoryBasedOnCharName = System.IO.Path.GetDirectoryName(ChartName[0]);
            // With no folder in the chart name, the last EBL folder used is offered.
            if (initialdirectoryBasedOnCharName == "")
            {
                initialdirectoryBasedOnCharName = ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("EBLDirectory", "").settingValue;
            }

            string sFileName = "";
            if (GallaNor.DialogModule.SalvaFile(this.OwnerForm, ref sFileName, ElneTix.LanguageAndUIStaticClass.Determina_titolo_filedialog("EXPORT_EBL_TITLE", ""), sFileName, "EBL", "EBL (*.EBL)|*.EBL", initialdirectoryBasedOnCharName, true))
            {
                ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("EBLDirectory", new LandaVik.AppLevelECTSetting(LandaVik.FileModule.GetPath(sFileName)));

                ElneTix.PartClass p = new ElneTix.PartClass(ElneTix.CommonEnums.DataFileTypeEnum.EBL);
                this.PopulatePart(ref p, this.Duration[0]);

                // An empty time array means no channel met the export filter, so nothing is
                // written.
                if (p.CanaleTempi.Length == 0)
                {
                    string[] dummy1 = null;
                    ElneTix.LanguageAndUIStaticClass.Filtered_Gestione_MsgBox(this.OwnerForm, MsgBoxStyle.OkOnly, 55, dummy1);
                    return MsgBoxResult.Cancel;
                }

                ElneTix.SessionClass currSession = new ElneTix.SessionClass();
                currSession.parti.Add(p);
                currSession.IntestazioneSessione = p.IntestazioneParte;
                currSession.prBlockTextContent = "";

                // The session header is never left null before writing.
                if (currSession.IntestazioneSessione == null)
                {
                    currSession.IntestazioneSessione = "";
                }

                currSession.dataInizioSessione = p.DataInizioParte;
                currSession.dataFineSessione = p.DataFineParte;



                List<ElneTix.SessionClass> SessionEBLlist = new List<ElneTix.SessionClass>();
                SessionEBLlist.Add(currSession);


                return this.WriteEblFile(sFileName, SessionEBLlist);
            }
            return MsgBoxResult.Cancel;
        }
        
        
        public string ExportToMDFFile(string targetfile, bool silent)
        {

            // An empty target shows the save dialog; a given target skips the dialog and the
            // prompts.
            if (targetfile == "")
            {
                string[] dummy = null;

                string AppLevelLastLogFileTypeSaved = ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("LastOpenedLogFileType", "EBL").settingValue;
                if (AppLevelLastLogFileTypeSaved == ElneTix.CommonEnums.DataFileTypeEnum.MDF.ToString() || AppLevelLastLogFileTypeSaved == ElneTix.CommonEnums.DataFileTypeEnum.MF4.ToString() || AppLevelLastLogFileTypeSaved == ElneTix.CommonEnums.DataFileTypeEnum.DAT.ToString())
                {
                    ElneTix.LanguageAndUIStaticClass.Filtered_Gestione_MsgBox(OwnerForm, MsgBoxStyle.OkOnly, 40, dummy);
                }

                //Genera nome file di partenza
                string FileNameWithoutExtension = LandaVik.FileModule.GetFileNameWithoutExtension_WithEmptyStringCheck(ChartName[0].ToUpper());

                string DirectoryPath = LandaVik.FileModule.GetPath(ChartName[0]);
                if (DirectoryPath == "")
                {
                    DirectoryPath = ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("MDFDirectory", "").settingValue;

                }



                //Ottiene il tipo del file esportato su MDF
                string fileTypeToInfer = ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("LastSavedMDFLogFileExt", "MDF").settingValue;
                string otherType = fileTypeToInfer;
                string defaultExtensionInDialogsContent = fileTypeToInfer;


                // The last saved extension comes first in the dialog filter and the other one
                // second; any unknown extension is paired with DAT.
                switch (fileTypeToInfer)
                {
                    case "MDF":
                        otherType = "DAT";
                        defaultExtensionInDialogsContent = fileTypeToInfer + " (*." + fileTypeToInfer + ")|*." + fileTypeToInfer + "|" + otherType + " (*." + otherType + ")|*." + otherType;
                        break;
                    case "DAT":
                        otherType = "MDF";
                        defaultExtensionInDialogsContent = fileTypeToInfer + " (*." + fileTypeToInfer + ")|*." + fileTypeToInfer + "|" + otherType + " (*." + otherType + ")|*." + otherType;
                        break;
                    default:
                        otherType = "DAT";
                        defaultExtensionInDialogsContent = fileTypeToInfer + " (*." + fileTypeToInfer + ")|*." + fileTypeToInfer + "|" + otherType + " (*." + otherType + ")|*." + otherType;
                        break;

                }





                if (!GallaNor.DialogModule.SalvaFile(OwnerForm, ref targetfile, ElneTix.LanguageAndUIStaticClass.Determina_titolo_filedialog("EXPORT_MDF_TITLE", ""), FileNameWithoutExtension, fileTypeToInfer, defaultExtensionInDialogsContent, DirectoryPath, true))
                {
                    // An empty return means the export was cancelled.
                    return ""; //Operazione di export annullata
                }

                ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("MDFDirectory", new LandaVik.AppLevelECTSetting(LandaVik.FileModule.GetPath(targetfile)));
            }



            ElneTix.PartClass a = new ElneTix.PartClass(ElneTix.CommonEnums.DataFileTypeEnum.MDF);
            this.PopulatePart(ref a, Duration[0]);
            ElneTix.MDFUtility.GeneraMDF2(OwnerForm, this.GetBandList(), targetfile, a, silent);


            //Correzione per future esportazioni
            ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("LastSavedMDFLogFileExt", new LandaVik.AppLevelECTSetting(Path.GetExtension(targetfile).Replace(".", "")));



            return targetfile;
        }

        /// <summary>	
        /// Ottiene le bande disponibili all'attuale visualizzazione, intese come array di strutture.	
        /// </summary>	
        /// <returns></returns>	
        /// <remarks></remarks>
        private List<ElneTix.BandClass> GetBandList()
        {

            List<ElneTix.BandClass> discreteList = new List<ElneTix.BandClass>();
            discreteList.Clear();


            for (int i = 0; i < mainChart.ViewXY.Bands.Count; i++)
            {
                // Each band tag is cast to SIDE, so every band must carry one; only left-side
                // bands are exported.
                if ((ElneTix.CommonEnums.SIDE)mainChart.ViewXY.Bands[i].Tag == ElneTix.CommonEnums.SIDE.MAIN)
                {
                    ElneTix.BandClass item = new ElneTix.BandClass(mainChart.ViewXY.Bands[i].ValueBegin, mainChart.ViewXY.Bands[i].ValueEnd, i);
                    discreteList.Add(item);
                }
            }
            return discreteList;
        }


        /// <summary>	
        /// Salvataggio di tutte le parti contenente il percorso di archiviazione e il numero di parti via array direttamente su file eblx.	
        /// </summary>	
        /// <param name="file_name">Nome di file di salvataggio</param>	
        /// <param name="currSession"></param>	
        /// <remarks></remarks>
        private MsgBoxResult WriteEblFile(string file_name, List<ElneTix.SessionClass> currSession)
        {
            // Create the output file.
            BinaryWriter bw = null;

            try
            {
                bw = new BinaryWriter(new FileStream(file_name, FileMode.Create, FileAccess.ReadWrite));

                // The file starts with a format version of 2 and the session count, then each
                // session in turn.
                Int32 version = 2;
                bw.Write(version);
                bw.Write((Int32)currSession.Count);

                for (int i = 0; i < currSession.Count; i++)
                {
                    currSession[i].WriteToEBLFile(OwnerForm, bw);
                }

                bw.Close();


                return MsgBoxResult.Ok;
            }
            catch
            {
                if (bw != null)
                {
                    bw.Close();
                }
                return MsgBoxResult.No;
            }

        }
        

        /// <summary>	
        /// Esporta le informazioni contenute nel grafico in un file CSV.	
        /// </summary>	


        public bool ExportToCSVFile(bool Xaxisisdate, string targetfile, bool silent)
        {
            bool export_sucessful = false;
            string[] dummy = null;

            // Only Ok counts as success; any other result leaves the flag false, and messages
            // appear only when not silent.
            switch (this.ExportCsv(Xaxisisdate, targetfile, silent))
            {
                case MsgBoxResult.Ok:

                    if (!silent)
                    {
                        ElneTix.LanguageAndUIStaticClass.Filtered_Gestione_MsgBox(this.OwnerForm, MsgBoxStyle.OkOnly, 1, dummy);
                    }

                    export_sucessful = true;
                    break;
                case MsgBoxResult.No:

                    if (!silent)
                    {
                        ElneTix.LanguageAndUIStaticClass.Filtered_Gestione_MsgBox(this.OwnerForm, MsgBoxStyle.OkOnly, 10, dummy);
                    }
                    export_sucessful = false;
                    break;
            }
            return export_sucessful;
        }
        #endregion
    }
}
