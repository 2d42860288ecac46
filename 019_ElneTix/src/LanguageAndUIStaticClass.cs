/*
 * Keeps process-wide language state: the selected language number, its column code "L" plus that
 * number, and the application and common menu datasets. Translation lookups, message and input
 * boxes, form localisation and the session/part picker all read that state. IndividuaLingua sets
 * the language code. InizializzaDizionario then loads the menus and builds the context-menu
 * dictionary for that code, so that order gives translated results. LogLoader handles log files:
 * it asks for a file when none is given, dispatches on the extension to a per-format loader, and
 * returns the filled session list to the caller only when loading succeeds.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Data;
using System.Windows.Forms;
using LandaVik;
using GallaNor;
using Microsoft.VisualBasic;
using TorriRix;
using IxneLor;

namespace ElneTix
{
    /// <summary>
    /// All fields are static and shared by every caller. The lookup helpers read ApplicationMenu
    /// and LinguaSel as they stand at call time.
    /// </summary>
    public static class LanguageAndUIStaticClass
    {
        /// <summary>
        /// Null until InizializzaDizionario runs.
        /// </summary>
        public static DataSet ApplicationMenu = null;
        public static DataSet CommonMenu = null;
        /// <summary>
        /// -1 means not chosen yet; IndividuaLingua and GetSelectedLanguage then read the language
        /// from the registry.
        /// </summary>
        public static int Selected_Language = -1;
        /// <summary>
        /// Name of the language column in the menu tables, e.g. "L2". It stays "" until
        /// IndividuaLingua runs.
        /// </summary>
        public static String LinguaSel = "";
        /// <summary>
        /// Used as the title of every message and input box shown here.
        /// </summary>
        public static String AppTitle = "";
        /// <summary>
        /// Built once by InizializzaDizionario. Changing the language later does not rebuild it.
        /// </summary>
        public static Dictionary<string, string> contextMenuTableAsDictionary = new Dictionary<string, string>();

        /// <summary>
        /// Individua la lingua selezionata e il relativo codice colonna
        /// </summary>
        /// <param name="numero_lingua_data"></param>
        public static void IndividuaLingua(int numero_lingua_data)
        {
            if (numero_lingua_data == -1)// non e giusto passare -1 (dal v8.5.3 il registro parte da -1: nel caso leggo il file per assicurarmi un valore)
            {
                try
                {
                    // Reads "Default Language" from the client registry settings, defaulting to 0.
                    // Any exception, such as a stored value that cannot be unboxed to int, selects
                    // language 0.
                    Selected_Language = (int)RegistryUtilityModule.GetECTClientSettingRegistryValue(false, "Default Language", 0);
                }
                catch
                {
                    Selected_Language = 0;
                }
            }
            else
            {
                Selected_Language = numero_lingua_data;
            }

            // Example: Selected_Language 2 gives LinguaSel "L2".
            LinguaSel = "L" + Convert.ToString(Selected_Language).Trim();
        }

        /// <summary>
        /// Migration of options.F89: carica il dataset delle lingue (del programma chiamante)
        /// </summary>
        /// <param name="MENU_SDB"></param>
        public static void InizializzaDizionario(string MENU_SDB)
        {
            ApplicationMenu = new DataSet();
            // CaricaFileMenu fills the dataset passed by ref with the tables named by MENU_SDB.
            EvneZa.CaricaFileMenu(MENU_SDB, ref ApplicationMenu);

            CommonMenu = new DataSet();
            EvneZa.CaricaFileMenu("ECTCommon", ref CommonMenu);

            // Uses LinguaSel as it is now, so IndividuaLingua has to run first for the dictionary
            // to use the chosen language.
            contextMenuTableAsDictionary = EvneZa.MenuTableCurrentLanguageAsDictionary(CommonMenu, "ContextMenu", LinguaSel);
        }
        /// <summary>
        /// Raised around each modal dialog shown here. The old value is saved and restored
        /// afterwards, so a nested dialog does not clear the flag set by an outer one.
        /// </summary>
        private static bool isapplicationwrapper = false;

        /// <summary>
        /// Visualizza una finestra di messaggio utilizzando le risorse di menu(lingua) della verifica corrente.
        /// </summary>
        /// <returns></returns>
        public static MsgBoxResult Filtered_Gestione_MsgBox(Form owner, MsgBoxStyle tipo, Int16 ID, String[] Arg)
        {
            bool appisappw = isapplicationwrapper;
            isapplicationwrapper = true;
            string title = AppTitle;    // riferimento alla lingua globale agli oggetti del programma
            // Both menu datasets and the current language column go along, so the text for message
            // ID can be looked up; the button the user pressed is returned.
            MsgBoxResult result = FormAndControlModule.Gestione_MsgBox(owner, title, ApplicationMenu, CommonMenu, LinguaSel, tipo, ID, Arg);
            isapplicationwrapper = appisappw;
            return result;
        }

        /// <remarks>
        /// Parolamode è il vecchio "prowin". In parolamode la stringa è già formattata, ed il programma stà richiedendo una password
        /// </remarks>
        public static string Filtered_Gestione_InputBox(Form owner, Int16 ID, String[] Arg3, String defo, string goodkey, ref bool cancelinout, bool Parolamode)
        {
            bool appisappw = isapplicationwrapper;
            isapplicationwrapper = true;
            string title = AppTitle;    // riferimento alla lingua globale agli oggetti del programma
            int skipbuttonclicked = 0;
            // skipbuttonclicked is not passed back to the caller. cancelinout goes by ref, so the
            // caller learns whether the box was cancelled. The returned text is trimmed.
            string result = Dialogs.Gestione_InputBox(owner, title, ApplicationMenu, CommonMenu, LinguaSel,
                                    ID, Arg3, defo, goodkey, ref cancelinout, Parolamode, false, ref skipbuttonclicked).Trim();
            isapplicationwrapper = appisappw;
            return result;
        }


        /// <summary>
        /// Only ApplicationMenu is used to translate the form's controls, not CommonMenu.
        /// </summary>
        public static void MacroCaricaLinguaForm(Control listaForm, string FormName, bool DoNotStretch, float screenBasedMultiplier)
        {
            FormAndControlModule.Carico_lingua_form(ApplicationMenu, LinguaSel, listaForm, FormName, DoNotStretch, screenBasedMultiplier);
        }

        /// <summary>
        /// Reads the language from the registry only while it is still -1, then caches it. Unlike
        /// IndividuaLingua it leaves LinguaSel unchanged, so the two can disagree until
        /// IndividuaLingua runs.
        /// </summary>
        public static int GetSelectedLanguage()
        {
            if (Selected_Language == -1)
            {
                try
                {
                    Selected_Language = (int)RegistryUtilityModule.GetECTClientSettingRegistryValue(false, "Default Language", 0);
                }
                catch
                {
                    Selected_Language = 0;
                }
            }
            return Selected_Language;
        }
        
        public static string GetLinguaSel()
        {
            return LinguaSel;
        }

        public static DataSet GetApplicationMenu()
        {
            return ApplicationMenu;
        }

        public static DataSet GetCommonMenu()
        {
            return CommonMenu;
        }

        /// <summary>
        /// Searches ApplicationMenu only, with no fallback ID. The found flag is discarded, so
        /// callers get just the text.
        /// </summary>
        public static string VoceDiDatabaseMenu(String TABELLA, String VOCE, string[] arg)
        {
            bool trovato = false;
            return CommonModuleAC.GetMenuItem(ApplicationMenu, TABELLA, LinguaSel, VOCE, "", arg, ref trovato);
        }

        /// <summary>
        /// Returns "" when the table is absent or when neither ID nor IDDefault matches a row.
        /// Otherwise it takes the first matching row's value in the lingua column, formats it with
        /// arg through DatoCondito, and collapses doubled single quotes. trovato becomes true only
        /// when a row was found. Example: ID "OPEN_TITLE" with lingua "L1" selects rows with ID =
        /// 'OPEN_TITLE' and reads column "L1".
        /// </summary>
        public static string GetMenuItem(DataSet MenuDb, string tableName, string lingua, string ID, string IDDefault, string[] arg, ref bool trovato)
        {
            trovato = false;
            // The DataTableCollection indexer returns null for a table name it does not hold.
            if (MenuDb.Tables[tableName] == null)
            {
                return "";
            }

            DataRow[] rows = MenuDb.Tables[tableName].Select("ID = '" + ID + "'");
            if (rows.Length == 0)
            {
                // An empty IDDefault means there is no fallback row.
                if (IDDefault != "")
                {
                    DataRow[] rowsDef = MenuDb.Tables[tableName].Select("ID = '" + IDDefault + "'");
                    if (rowsDef.Length == 0)
                    {
                        return "";
                    }
                    else
                    {
                        trovato = true;
                        return DatoCondito(LandaVik.StringModule.StringaNonNull(rowsDef[0][lingua]), arg).Replace("''", "'");
                    }
                }
                return "";
            }
            trovato = true;
            return DatoCondito(LandaVik.StringModule.StringaNonNull(rows[0][lingua]), arg).Replace("''", "'");
        }

        /// <param name="DATO">Parametro letto dal file di lingua</param>
        /// <param name="Arg">Parametro aggiunto dal prg</param>
        /// <returns></returns>
        public static String DatoCondito(string DATO, String[] Arg)
        {
            Stringclass sclass = new Stringclass();
            String orgmsg = DATO;
            // Sprintf fills the placeholders in the stored text with Arg, and any "%s" still left
            // is removed.
            String finalmsg1 = sclass.Sprintf(orgmsg, Arg, null, null, null);
            finalmsg1 = finalmsg1.Replace("%s", "");
            // If the text changed, the formatted version is kept. Otherwise a non-empty first
            // argument is appended on its own line. For example, if Sprintf returns "Saved"
            // unchanged for Arg {"x"}, the result is "Saved", a newline, then "x".
            if (finalmsg1 != orgmsg)
            {
                DATO = finalmsg1;
            }
            else
            {
                if (Arg != null)
                {
                    if (Arg.Length > 0)
                    {
                        if (Arg[0] != "")
                        {
                            DATO += Environment.NewLine + Arg[0];
                        }
                    }
                }
            }

            // Every occurrence of the first company name is replaced by the second before the text
            // is returned.
            if (DATO.Contains("ELVENO Technology S.r.l."))
            {
                DATO = DATO.Replace("ELVENO Technology S.r.l.", "GARNENO Control Systems Inc");
            }
            return DATO;
        }


        /// <summary>
        /// shortcut di "vocedidatabasemenu" per tradurre le stringhe
        /// </summary>
        public static String Tr(String id)
        {
            // Looks up id in the Interface table with no arguments.
            return VoceDiDatabaseMenu("Interface", id, null);
        }

        public static String Tooltip_tr(String id)
        {
            // Same lookup against the ToolTip table.
            return VoceDiDatabaseMenu("ToolTip", id, null);
        }


        public static string TranslationBaseOnInterfaceTable(string id)
        {
            return VoceDiDatabaseMenu("Interface", id, null);
        }
        /// <summary>
        /// Same as the one-argument overload, but arg fills the placeholders.
        /// </summary>
        public static string TranslationBaseOnInterfaceTable(string id, string[] arg)
        {
            return VoceDiDatabaseMenu("Interface", id, arg);
        }



                #region "Functions from usesapp_AC"
        /// <summary>
        /// Looks up the file dialog title in the CmdOpenFile table, falling back to IDDefault when
        /// ID is missing.
        /// </summary>
        public static String Determina_titolo_filedialog(String ID, String IDDefault)
        {
            bool trovato = false;
            return CommonModuleAC.GetMenuItem(ApplicationMenu, "CmdOpenFile", LinguaSel, ID, IDDefault, null, ref trovato);
        }
        /// <summary>
        /// Returns false with the indexes untouched when the list is empty. A single session with a
        /// single part is chosen without any UI. Otherwise every part of every session is shown in
        /// a modal list. On a choice, the chosen row's session and part indexes are written back
        /// and true is returned; a cancelled list returns false.
        /// </summary>
        public static bool SelectSessionAndPartUI(Control owner, List<SessionClass> Sessioni_Apertura, ref int SessionIndex, ref int PartIndex)
        {
            bool ret = false;
            if (Sessioni_Apertura.Count == 0)
            {
                return false;
            }
            if ((Sessioni_Apertura.Count == 1) && (Sessioni_Apertura[0].parti.Count == 1))
            {
                SessionIndex = 0;
                PartIndex = 0;
                return true;
            }
            // Scale factor for the owner's screen, passed on so the list form is sized to it.
            float screenBasedMultiplier = ScreenInfo.GetScreenBasedMultiplier(owner);

            FrmListaStringhePlain Lform = new FrmListaStringhePlain();
            FormAndControlModule.Carico_lingua_form(ApplicationMenu, LinguaSel, Lform, "frmListaStringhePlain", false, screenBasedMultiplier);
            // The list is configured for single selection, no search box, no preselected record
            // and no row filter.
            Lform.SearchVisible = false;
            Lform.My_MultiSelectFlag = false;
            Lform.My_RecordsCount = 0;
            Lform.My_Record = null;
            Lform.My_List = new DataTable();
            Lform.My_Rowfilter = "";
            // The Session column is filled but is not among the displayed columns set below. It
            // travels with each row so that the chosen record maps back to its session.
            Lform.My_List.Columns.Add(CommonModuleAC.AggiungiCampo("Session", (int)LandaVik.dbELVENODbTypeNumber.Int32, null));
            Lform.My_List.Columns.Add(CommonModuleAC.AggiungiCampo("Part", (int)LandaVik.dbELVENODbTypeNumber.Int32, null));
            Lform.My_List.Columns.Add(CommonModuleAC.AggiungiCampo("StartTime", (int)LandaVik.dbELVENODbTypeNumber.String, null));
            Lform.My_List.Columns.Add(CommonModuleAC.AggiungiCampo("EndTime", (int)LandaVik.dbELVENODbTypeNumber.String, null));
            Lform.My_List.Columns.Add(CommonModuleAC.AggiungiCampo("ChannelCount", (int)LandaVik.dbELVENODbTypeNumber.Int32, null));
            Lform.Text = VoceDiDatabaseMenu("Interface", "PartSelector_Title", null);

            //fill the list with the referring values
            // The parts of every session are listed, each row keeping its session index.
            for (int sessionindex = 0; sessionindex < Sessioni_Apertura.Count; sessionindex++)
            {
            SessionClass ss = Sessioni_Apertura[sessionindex];
            for (int j = 0; j < ss.parti.Count; j++)
            {
                PartClass partit = ss.parti[j];
                DataRow dr = Lform.My_List.NewRow();
                dr["Session"] = sessionindex;
                dr["Part"] = j;
                // DataRow lookup by name falls back to a case-insensitive match, so "Starttime"
                // resolves to the StartTime column. With a ':' time separator, 14 June 2010
                // 12:18:23 is shown as "14:06:2010 12:18:23".
                dr["Starttime"] = partit.DataInizioParte.ToString("dd:MM:yyyy") + " " + partit.DataInizioParte.ToString("HH:mm:ss");
                dr["Endtime"] = partit.DataFineParte.ToString("dd:MM:yyyy") + " " + partit.DataFineParte.ToString("HH:mm:ss");
                // The channel count is the number of rows in the part's Channels table.
                dr["ChannelCount"] = partit.Channels.Rows.Count;
                Lform.My_List.Rows.Add(dr);
            }
            }

            // Pairs of column name and translated header caption for the four displayed columns.
            Lform.My_ColumnNamesToShowInTheVariableList = new string[4, 2];
            Lform.My_ColumnNamesToShowInTheVariableList[0, 0] = "Part";
            Lform.My_ColumnNamesToShowInTheVariableList[0, 1] = VoceDiDatabaseMenu("Interface", "PartSelector_Part", null);
            Lform.My_ColumnNamesToShowInTheVariableList[1, 0] = "StartTime";
            Lform.My_ColumnNamesToShowInTheVariableList[1, 1] = VoceDiDatabaseMenu("Interface", "PartSelector_StartTime", null);
            Lform.My_ColumnNamesToShowInTheVariableList[2, 0] = "EndTime";
            Lform.My_ColumnNamesToShowInTheVariableList[2, 1] = VoceDiDatabaseMenu("Interface", "PartSelector_EndTime", null);
            Lform.My_ColumnNamesToShowInTheVariableList[3, 0] = "ChannelCount";
            Lform.My_ColumnNamesToShowInTheVariableList[3, 1] = VoceDiDatabaseMenu("Interface", "PartSelector_ChannelCount", null);

            // Runs after the table and column map are set, so the form loads the completed data.
            Lform.CaricaValori();
            bool appisappw = isapplicationwrapper;
            isapplicationwrapper = true;
            Lform.ShowDialog(owner);
            isapplicationwrapper = appisappw;
            // A null My_Record means nothing was chosen. Otherwise the first selected record
            // supplies the indexes.
            if (Lform.My_Record != null)
            {
                SessionIndex = Convert.ToInt32(Lform.My_Record[0]["Session"]);
                PartIndex = Convert.ToInt32(Lform.My_Record[0]["Part"]);
                ret = true;
            }
            else
            {
                ret = false;
            }

            // Disposed only after the chosen record has been read.
            Lform.Dispose();
            return ret;
        }
        #endregion
    }


    public class LogLoader //20-12-2022 aggiunto nuovo "super" sessionloader, da heritare
    {
        /// <summary>
        /// Remembers the last opened log type under "LastOpenedLogFileType".
        /// </summary>
        private LandaVik.ECTGPSettings generalPrograSettings = null;

        /// <summary>
        /// Working session list. Each per-format loader replaces it with the sessions it reads.
        /// </summary>
        private List<SessionClass> Sessioni_Apertura = new List<SessionClass>();
        #region "Opening file v8.4.4"
        public LogLoader(LandaVik.ECTGPSettings ApplicationLevelSettingsObj_in) //10-11-2022 aggiunto argomento
        {
            generalPrograSettings = ApplicationLevelSettingsObj_in;
        }


        /// <summary>
        /// Flow: the caller's list becomes the working list and goes through ClearSessions. A file
        /// dialog is shown if the name is empty or the file does not exist. The file is then loaded
        /// by extension. errorCode and errorString come back from the loader; a cancelled dialog
        /// returns false with code 0.
        /// </summary>
        public bool LoadGenericDataFileWithOrWithoutFileName(Form ownerform, System.Windows.Forms.ProgressBar ProgressBarX1, bool interactionflag, bool readData, List<int> selectedChannelTableIndexes,
                                                            ref string filename, ref List<SessionClass> Sessioni_Apertura_inout, out int errorCode, out string errorString)
        {
            errorCode = 0;
            errorString = "";
            Sessioni_Apertura = Sessioni_Apertura_inout;
            EliminaSessioniEPartiCollegate();
            if ((filename == "") || (!System.IO.File.Exists(filename))) //ask filename
            {
                // Reset first, so a cancelled dialog leaves the caller's filename empty.
                filename = "";
                OpenFileDialog openFileDialog = new OpenFileDialog();

                string lastused = generalPrograSettings.GetGeneralSetting("LastOpenedLogFileType", "EBL").settingValue;
                string[] multiFilter = null;
                // usetdms is set true, so the filter array grows from 6 to 7 slots and TDMS is
                // always listed.
                bool usetdms = true;
                Array.Resize(ref multiFilter, 6);
                if (usetdms)
                {
                    Array.Resize(ref multiFilter, 7);
                }

                // The last used type is placed first, so the dialog's default first filter matches
                // it. Example: "CSV" gives the order CSV, EBL, ETL, MDF, MF4, DAT, TDMS.
                switch (lastused)
                {
                    case "MDF":
                        multiFilter[0] = "MDF";
                        multiFilter[1] = "MF4";
                        multiFilter[2] = "DAT";
                        multiFilter[3] = "EBL";
                        multiFilter[4] = "ETL";
                        multiFilter[5] = "CSV";
                        if (usetdms)
                        {
                            multiFilter[6] = "TDMS";
                        }
                        break;
                    case "MF4":
                        multiFilter[0] = "MF4";
                        multiFilter[1] = "MDF";
                        multiFilter[2] = "DAT";
                        multiFilter[3] = "EBL";
                        multiFilter[4] = "ETL";
                        multiFilter[5] = "CSV";
                        if (usetdms)
                        {
                            multiFilter[6] = "TDMS";
                        }
                        break;
                    case "DAT":
                        multiFilter[0] = "DAT";
                        multiFilter[1] = "MDF";
                        multiFilter[2] = "MF4";
                        multiFilter[3] = "EBL";
                        multiFilter[4] = "ETL";
                        multiFilter[5] = "CSV";
                        if (usetdms)
                        {
                            multiFilter[6] = "TDMS";
                        }
                        break;
                    case "EBL":
                        multiFilter[0] = "EBL";
                        multiFilter[1] = "ETL";
                        multiFilter[2] = "MDF";
                        multiFilter[3] = "MF4";
                        multiFilter[4] = "DAT";
                        multiFilter[5] = "CSV";
                        if (usetdms)
                        {
                            multiFilter[6] = "TDMS";
                        }
                        break;
                    case "ETL":
                        multiFilter[0] = "ETL";
                        multiFilter[1] = "EBL";
                        multiFilter[2] = "MDF";
                        multiFilter[3] = "MF4";
                        multiFilter[4] = "DAT";
                        multiFilter[5] = "CSV";
                        if (usetdms)
                        {
                            multiFilter[6] = "TDMS";
                        }
                        break;
                    case "CSV":
                        multiFilter[0] = "CSV";
                        multiFilter[1] = "EBL";
                        multiFilter[2] = "ETL";
                        multiFilter[3] = "MDF";
                        multiFilter[4] = "MF4";
                        multiFilter[5] = "DAT";
                        if (usetdms)
                        {
                            multiFilter[6] = "TDMS";
                        }
                        break;
                    case "TDMS":
                        if (usetdms)
                        {
                            multiFilter[0] = "TDMS";
                            multiFilter[1] = "MDF";
                            multiFilter[2] = "MF4";
                            multiFilter[3] = "DAT";
                            multiFilter[4] = "EBL";
                            multiFilter[5] = "ETL";
                            multiFilter[6] = "CSV";
                        }
                        else
                        {
                            multiFilter[0] = "MDF";
                            multiFilter[1] = "MF4";
                            multiFilter[2] = "DAT";
                            multiFilter[3] = "EBL";
                            multiFilter[4] = "ETL";
                            multiFilter[5] = "CSV";
                        }
                        break;
                    // Any unrecognised stored type falls back to the MDF-first order.
                    default:
                        multiFilter[0] = "MDF";
                        multiFilter[1] = "MF4";
                        multiFilter[2] = "DAT";
                        multiFilter[3] = "EBL";
                        multiFilter[4] = "ETL";
                        multiFilter[5] = "CSV";
                        if (usetdms)
                        {
                            multiFilter[6] = "TDMS";
                        }
                        break;
                }


                // multipleTypesFilter is "", so the filter is always built from multiFilter.
                string multipleTypesFilter = "";
                if (multipleTypesFilter == "")
                {
                    string filternew = "";
                    for (int ii = 0; ii < multiFilter.Length; ii++)
                    {
                        if (ii > 0)
                        {
                            filternew = filternew + "|";
                        }
                        // Each type yields a pair such as "CSV File CSV (*.CSV)|*.CSV", with pairs
                        // joined by '|'.
                        filternew = filternew + multiFilter[ii] + " File " + multiFilter[ii] + " (*." + multiFilter[ii] + ")|*." + multiFilter[ii];
                    }
                    // The closing "All Types" entry lists every pattern, each followed by ';',
                    // e.g. "*.MDF;*.MF4;...;*.TDMS;".
                    filternew = filternew + "|All Types|";
                    foreach (string ext in multiFilter)
                    {
                        filternew = filternew + "*." + ext + ";";
                    }
                    openFileDialog.Filter = filternew;
                }
                else
                {
                    openFileDialog.Filter = multipleTypesFilter;
                }

                openFileDialog.RestoreDirectory = true;
                openFileDialog.Title = LanguageAndUIStaticClass.Tr("OPEN_TITLE");
                openFileDialog.DefaultExt = generalPrograSettings.GetGeneralSetting("LastOpenedLogFileType", "EBL").settingValue;
                // Starts in the directory saved under "LogDirectory" by the last successful pick.
                openFileDialog.InitialDirectory = Convert.ToString(RegistryUtilityModule.GetECTClientSettingRegistryValue(false, "LogDirectory", ""));

                if (openFileDialog.ShowDialog(ownerform) == DialogResult.OK)
                {
                    filename = openFileDialog.FileName;
                    // Stores the extension uppercased and without its dot, e.g. "run.mf4" gives
                    // "MF4", and saves the directory for the next dialog.
                    generalPrograSettings.SetGeneralSetting("LastOpenedLogFileType", new LandaVik.AppLevelECTSetting(System.IO.Path.GetExtension(filename).ToUpper().Replace(".", "")));
                    RegistryUtilityModule.SetECTClientSettingRegistryValue("LogDirectory", System.IO.Path.GetDirectoryName(filename));
                }
                else
                {
                    return false;
                }
            }
            bool retvalue =StartFileLocalLoading(ownerform, ProgressBarX1, interactionflag, filename, readData, selectedChannelTableIndexes, out errorCode, out errorString);
            if (retvalue)
            {
                // The caller's list is replaced only on success. On failure the caller keeps its
                // original list object, which went through ClearSessions at the start.
                Sessioni_Apertura_inout = Sessioni_Apertura;
            }
            return retvalue;
        }

        /// <summary>
        /// The extension match is case-insensitive because of ToUpper. Any other extension loads
        /// nothing and returns false with errorCode 0. MF4, MDF and DAT all go to the MDF loader,
        /// and TDMS is read with a segment limit of 1.
        /// </summary>
        private bool StartFileLocalLoading(Form ownerform, System.Windows.Forms.ProgressBar ProgressBarX1, bool interactionflag, string nomefile, bool readData, List<int> selectedChannelTableIndexes, out int errorCode, out string errorString)
        {
            bool caricato = false;
            errorCode = 0;
            errorString = "";
            if (ProgressBarX1 != null)
            {
                ProgressBarX1.Maximum = 100;
            }
            switch (LandaVik.FileModule.GetFileExtWithoutDot(nomefile).ToUpper())
            {
                case "CSV":
                    caricato = HandleOpenCSVFile(ownerform, ProgressBarX1, interactionflag, nomefile);
                    break;
                case "TDMS":
                    int maxSegmentCount = 1;
                    caricato = HandleOpenTDMSFile(ownerform, interactionflag, nomefile, maxSegmentCount, out errorCode, out errorString);
                    break;
                case "MF4":
                case "MDF":
                case "DAT":
                    caricato = HandleOpenMDFFile(ownerform, interactionflag, nomefile, readData, selectedChannelTableIndexes);
                    break;
                case "EBL":
                    caricato = LeggiFileEBL(ownerform, nomefile, out errorCode);
                    break;
                case "ETL":
                    caricato = HandleOpenETLFile(ownerform, ProgressBarX1, nomefile, ref errorCode);
                    break;
            }
            return caricato;
        }

        /// <summary>
        /// Each Handle method forwards its arguments unchanged to the matching loader.
        /// </summary>
        private bool HandleOpenETLFile(Form ownerform, System.Windows.Forms.ProgressBar ProgressBarX1, string nomefile, ref int errorcode)
        {
            return OpenETLFile(ownerform, ProgressBarX1, nomefile, ref errorcode);
        }

        private bool HandleOpenCSVFile(Form ownerform, System.Windows.Forms.ProgressBar ProgressBarX1, bool interactionflag, string nomefile)
        {
            return OpenCSVFile(ownerform, ProgressBarX1, interactionflag, nomefile);
        }

        private bool HandleOpenTDMSFile(Form ownerform, bool interactionflag, string nomefile, int maxSegmentCount, out int errorCode, out string errorString)
        {
            return RicercaSessioniTDMS(ownerform, interactionflag, nomefile, maxSegmentCount, out errorCode, out errorString);
        }
        private bool HandleOpenMDFFile(Form ownerform, bool interactionflag, string nomefile, bool readData, List<int> selectedChannelTableIndexes)
        {
            return RicercaSessioniMDF(ownerform, interactionflag, nomefile, readData, selectedChannelTableIndexes);
        }



        /// <summary>
        /// richiamato da openfile
        /// </summary>
        private bool OpenCSVFile(Form ownerform, System.Windows.Forms.ProgressBar ProgressBarX1, bool interactionflag, string nomefile)
        {
            bool caricato = false;
            EliminaSessioniEPartiCollegate();
            Sessioni_Apertura = new List<SessionClass>();
            SessionClass parte2 = new SessionClass();
            parte2.IntestazioneSessione = "";
            if (parte2.SessionLevelLoadCSVPart(ownerform, ProgressBarX1, nomefile))
            {
                parte2.FileName = nomefile;//20-12-2022
                Sessioni_Apertura.Add(parte2);
                caricato = true;
            }
            else
            {
                EliminaSessioniEPartiCollegate();
            }
            return caricato;
        }

        /// <summary>
        /// Scans the text file line by line. Lines before a "First Acquisition Time :" line are
        /// gathered as the header. At that line the start time is parsed and a session is read from
        /// that line's byte position to the end of the stream. Returns true whenever the file could
        /// be opened, even if no session was found; an open failure gives error code 21.
        /// </summary>
        private bool OpenETLFile(Form ownerform, System.Windows.Forms.ProgressBar ProgressBarX1, string nomefile, ref int errorcode)
        {

            bool caricato = false;
            long streamBytePosStart = 0;
            long streamBytePosEnd = 0;
            DateTime CurrtentEndSessionTime = new DateTime();
            string currentHeader = "";
            int sessionCounter = 0;
            EliminaSessioniEPartiCollegate();
            Sessioni_Apertura = new List<SessionClass>();

            // The encoding is detected from the file before the reader is created, so header text
            // and the date line decode correctly.
            System.Text.Encoding encod = TorriRix.TextFileEncodingDetector.DetectTextFileEncoding(nomefile); //30-12-2022 une nuova clase estraendo metodo da vecchio codice

            System.IO.StreamReader objReader;
            try
            {
                objReader = new System.IO.StreamReader(nomefile, encod, false, 8192);

            }
            catch
            {
                objReader = null;
            }

            if (objReader != null)
            {
                try
                {
                objReader.SetPosition(0);
                while (objReader.GetPosition() < objReader.BaseStream.Length)
                {
                    long readStartPos = 0;
                    // superReadLine fills readStartPos with a position that becomes the session's
                    // start offset when this line is the start-time line.
                    string currentline = objReader.superReadLine(ref readStartPos);
                    if (!caricato)
                    {
                        if (currentline.StartsWith("First Acquisition Time :")) //note "previous" variables keep being re-assigned
                        {
                            ///Analisi stringa per determinare la data nel formato corretto per ILmedo.NET
                            string dataInizio = currentline.Substring("First Acquisition Time :".Length).Trim();
                            // Example: "Jun 14, 2010 12.18.23" becomes "Jun 14 2010 12:18:23"
                            // after commas turn into spaces, double spaces collapse and dots
                            // become colons.
                            dataInizio = dataInizio.Replace(',', ' ');
                            dataInizio = dataInizio.Replace("  ", " ");
                            dataInizio = dataInizio.Replace(".", ":");
                            DateTime dtconvertedfirst;
                            // Every installed culture is tried first. If none parses the text, the
                            // month and day are swapped by position and parsed with the invariant
                            // culture, e.g. "Jun 14 2010 12:18:23" becomes "14 Jun 2010 12:18:23".
                            // If that also fails, the exception is swallowed and the time stays
                            // DateTime.MinValue.
                            if (!TryConvertStandardDateTimeFormat(dataInizio, out dtconvertedfirst)) //se le prime due conversioni non funzionano
                            {
                                try
                                {
                                    //giu 14 2010 12-18-23 PM
                                    dataInizio = dataInizio.Substring(4, 2) + " " + dataInizio.Substring(0, 3) + " " + dataInizio.Substring(7);
                                    dtconvertedfirst = DateTime.ParseExact(dataInizio, "dd MMM yyyy HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture);
                                }
                                catch (Exception)
                                {
                                }
                            }

                            caricato = true;
                            streamBytePosStart = readStartPos;
                            streamBytePosEnd = objReader.BaseStream.Length;
                            SessionClass newsession = new SessionClass();
                            // The start and end times go by ref, so the session loader can update
                            // them. The header gathered so far goes with the session.
                            newsession.LoadAllETLParts(ownerform, ProgressBarX1, objReader, streamBytePosStart, streamBytePosEnd, currentHeader, ref dtconvertedfirst, ref CurrtentEndSessionTime, false);
                            newsession.FileName = nomefile;//20-12-2022
                            Sessioni_Apertura.Add(newsession);
                            sessionCounter++;
                            caricato = false;
                            // The header and offsets are reset, so another start-time line begins
                            // a fresh session.
                            currentHeader = "";
                            streamBytePosStart = 0;
                            streamBytePosEnd = 0;
                        }
                        else
                        {
                            // Each header line is prefixed with a newline, so lines "A" and "B"
                            // give a newline, "A", a newline, "B".
                            currentHeader = currentHeader + Environment.NewLine + currentline;
                        }
                    }
                }
                }
                finally
                {
                    // The reader is closed in finally even if a session load throws.
                    objReader.Close();
                }
                return true;
            }
            else
            {
                errorcode = 21;//locked file
                return false;
            }
        }


        /// <summary>
        /// Same single-session pattern as the CSV loader, with the error code and text coming from
        /// the TDMS part loader.
        /// </summary>
        public bool RicercaSessioniTDMS(Form ownerform, bool interactionflag, string NOMEFILETDMS, int maxSegmentCount, out int errorCode, out string errorString)
        {
            bool caricato = false;

            EliminaSessioniEPartiCollegate();
            Sessioni_Apertura = new List<SessionClass>();
            SessionClass parte2 = new SessionClass();
            parte2.IntestazioneSessione = "";
            if (parte2.SessionLevelLoadTDMSPart(ownerform, interactionflag, NOMEFILETDMS, maxSegmentCount, out errorCode, out errorString))
            {
                parte2.FileName = NOMEFILETDMS;//20-12-2022
                Sessioni_Apertura.Add(parte2);
                caricato = true;
            }
            else
            {
                EliminaSessioniEPartiCollegate();
            }
            return caricato;
        }

        /// <summary>
        /// Same single-session pattern. readData and the selected channel table indexes are passed
        /// to the MDF part loader.
        /// </summary>
        public bool RicercaSessioniMDF(Form ownerform, bool interactionflag, string NOMEFILEMDF, bool readData, List<int> selectedChannelTableIndexes)
        {

            bool caricato = false;
            EliminaSessioniEPartiCollegate();
            Sessioni_Apertura = new List<SessionClass>();
            SessionClass parte2 = new SessionClass();
            parte2.IntestazioneSessione = "";
            if (parte2.SessionLevelLoadMDFPart(ownerform, interactionflag, NOMEFILEMDF, readData, selectedChannelTableIndexes))
            {
                parte2.FileName = NOMEFILEMDF;//20-12-2022
                Sessioni_Apertura.Add(parte2);
                caricato = true;
            }
            else
            {
                EliminaSessioniEPartiCollegate();
            }
            return caricato;
        }



        //richiamato da apreFilemdf,aprefiletdms,apriflietl,apriflecsv
        public void EliminaSessioniEPartiCollegate()
        {
            SessionAndPartStaticClass.ClearSessions(Sessioni_Apertura);
        }

        public bool LeggiFileEBL(Form ownerform, String nomefileOriginale, out int errorCode)
        {
            bool ret = true;
            errorCode = 0;
            // The file read is the one in the same directory with the same base name and an ".EBL"
            // extension. When it does not exist, nothing is read and true is returned with the
            // list untouched.
            string nomefileEBL = System.IO.Path.GetDirectoryName(nomefileOriginale) + "\\" + System.IO.Path.GetFileNameWithoutExtension(nomefileOriginale) + ".EBL";
            if (System.IO.File.Exists(nomefileEBL))
            {
                //controllo apertura file EBL (formato binario)

                System.IO.BinaryReader fileReader = new System.IO.BinaryReader(new System.IO.FileStream(nomefileEBL, System.IO.FileMode.Open, System.IO.FileAccess.Read));
                try
                {
                // The first Int32 is a format version. Only 1, 2 and 3 are accepted; any other
                // value gives error code 11.
                int oldversionnumber = fileReader.ReadInt32();
                int NumeroSessioni_letti = 0;

                if (oldversionnumber == 1 || oldversionnumber == 2 || oldversionnumber == 3)
                {
                    //Leggo il numero di sessioni da caricare
                    NumeroSessioni_letti = fileReader.ReadInt32();
                    Sessioni_Apertura = new List<SessionClass>();
                    //Leggo le singole sessioni
                    for (int nn = 1; nn <= NumeroSessioni_letti; nn++)
                    {
                        //Leggo la singola parte
                        SessionClass SingolaSessione = new SessionClass();
                        if (SingolaSessione.ReadEBLFromFile(ownerform, fileReader, oldversionnumber, System.Text.Encoding.GetEncoding(65001)))
                        {
                            SingolaSessione.FileName = nomefileOriginale;//29-12-2022
                            Sessioni_Apertura.Add(SingolaSessione);
                        }
                        else
                        {
                            // Reading stops at the first session that fails. Sessions already
                            // added stay in the list, and false is returned.
                            ret = false;
                            break;
                        }
                    }
                    fileReader.Close();
                }
                else
                {
                    fileReader.Close();
                    errorCode = 11;//version unknown
                    ret = false;
                }
                }
                finally
                {
                    // The finally block closes the reader even if a read throws part way.
                    fileReader.Close();
                }
            }
            return ret;
        }


        #endregion




        #region "UTILITIES"
        /// <summary>
        /// Tries DateTime.TryParse with each culture in GetCultures order and returns on the first
        /// success. If none succeeds it returns false with parsedTime at DateTime.MinValue.
        /// </summary>
        private bool TryConvertStandardDateTimeFormat(string dateText, out DateTime parsedTime)
        {
            dateText = dateText.Replace("  ", " ");
            parsedTime = DateTime.MinValue;
            foreach (System.Globalization.CultureInfo cInfo in System.Globalization.CultureInfo.GetCultures(System.Globalization.CultureTypes.AllCultures))
            {
                if (cInfo.ThreeLetterISOLanguageName == "fra")
                {
                    try
                    {
                        string[] tokens = dateText.Split(' ');
                        string[] tokens2 = tokens[0].Split('/');
                        // For French cultures, when the date token splits on '/' into three parts,
                        // "avr" and "juil" prefixes are expanded and the month is moved to the
                        // middle. Example: "avr./9/2014 10:00:00" becomes "9/avril/2014 10:00:00".
                        if (tokens2.Length == 3) //"juin/9/24/2014
                        {
                            if (!LandaVik.StringModule.IsInt(tokens2[0]))
                            {
                                if (tokens2[0].ToLower().StartsWith("avr"))
                                {
                                    tokens2[0] = "avril";
                                }
                                else if (tokens2[0].ToLower().StartsWith("juil"))
                                {
                                    tokens2[0] = "juillet";
                                }
                                dateText = tokens2[1] + "/" + tokens2[0] + "/" + tokens2[2] + " " + tokens[1];
                            }
                            else
                            {
                                if (tokens2[1].ToLower().StartsWith("avr"))
                                {
                                    tokens2[1] = "avril";
                                }
                                else if (tokens2[1].ToLower().StartsWith("juil"))
                                {
                                    tokens2[1] = "juillet";
                                }
                                dateText = tokens2[0] + "/" + tokens2[1] + "/" + tokens2[2] + " " + tokens[1];
                            }
                        }
                    }
                    catch
                    {
                    }
                }

                if (DateTime.TryParse(dateText, cInfo, System.Globalization.DateTimeStyles.None, out parsedTime))
                {
                    return true;
                }
            }

            return false;
        }
        #endregion
    }
}
