/*
 * Keeps two slots of opened sessions and a part: one for the main side and one for the compare
 * side. LoadSessionsAndParts picks the list for the requested side and empties it with
 * ClearSessions. It then lets a LogLoader fill the list passed by ref, and reports failures
 * through errorCode and a message box. SelectSessionAndPart turns the loaded list into a session
 * index and a part index, either by asking the user or by range-checking the indexes given.
 */
using System.Collections.Generic;
using LandaVik;
using System.Windows.Forms;
using Microsoft.VisualBasic;

namespace ElneTix
{
    public static class SessionAndPartStaticClass
    {


#region Data


        /// <summary>
        /// Used by LoadSessionsAndParts only when side equals CommonEnums.SIDE.MAIN.
        /// </summary>
        public static List<SessionClass> Sessioni_Apertura_Main;
        public static PartClass Parte_Main;

        /// <summary>
        /// Used for every side value other than MAIN.
        /// </summary>
        public static List<SessionClass> Sessioni_Apertura_Compare;
        public static PartClass Parte_Compare;

#endregion

#region Methods

        /// <summary>
        /// Calls Clean on every part before clearing that session's part list, then empties the
        /// outer list. The list object itself is kept, so anyone holding it sees it empty. A null
        /// list does nothing, and sessions whose parti is null are skipped.
        /// </summary>
        public static void ClearSessions(List<SessionClass>  LocalSessioni)
        {
            if (LocalSessioni != null)
            {
                foreach (SessionClass lSessione in LocalSessioni)
                {
                    if (lSessione.parti != null)
                    {
                        foreach (PartClass lParte in lSessione.parti)
                        {
                            lParte.Clean();
                        }
                        lSessione.parti.Clear();
                    }
                }
                LocalSessioni.Clear();
            }

        }

        public static bool LoadSessionsAndParts(Form ownerform, ProgressBar progressBarX1, bool interactionFlag, int side, bool readData,          /* if readData = false, we just need structure, not data */
                                            List<int> selectedChannelTableIndexes,         /* indexes of selected channels. Needed for MDF4 data read */
                                            ref string filename,          /* could be ref because could change if user browse a new file */
                                            ref List<SessionClass> Sessioni_Apertura,
                                            out int errorCode, out string errorString)
        {
            errorCode = 0;
            errorString = "";


            if (side == (int)CommonEnums.SIDE.MAIN)
            {
                Sessioni_Apertura = Sessioni_Apertura_Main;
            }
            else
            {
                Sessioni_Apertura = Sessioni_Apertura_Compare;
            }

            // Runs before the load, so parts from the previous load are cleaned and the list
            // handed to the loader starts empty.
            ClearSessions(Sessioni_Apertura);

            LogLoader loadf = new LogLoader(SettingsStaticClass.ApplicationLevelSettingsObj);

            bool lEsito = loadf.LoadGenericDataFileWithOrWithoutFileName(ownerform, progressBarX1, interactionFlag, readData, selectedChannelTableIndexes, ref filename, ref Sessioni_Apertura, out errorCode, out errorString);

            if (!lEsito)
            {
                loadf.EliminaSessioniEPartiCollegate();

                // After a failure, a positive code shows message 3, and only when interactionFlag
                // allows dialogs. Zero or negative codes show nothing.
                if (errorCode > 0)    // if = 0 the Load has been cancelled by user 
                {
                    string[] aentry = { };
                    if (interactionFlag)
                    {
                        LanguageAndUIStaticClass.Filtered_Gestione_MsgBox(ownerform, MsgBoxStyle.OkOnly, 3, aentry);
                    }
                }

                return false;
            }

            return true;

        }



        /// <summary>
        /// Interactive mode resets both indexes to 0 before the dialog; they then hold the user's
        /// pick. Otherwise the caller's indexes are only validated.
        /// </summary>
        public static bool SelectSessionAndPart(Form ownerform, bool interactionFlag, 
                                                 List<SessionClass> Sessioni_Apertura,
                                                 /* input / output values */ ref int SessionIndex_inout, ref int PartIndex_inout)
        {
            PartClass lParte = new PartClass(CommonEnums.DataFileTypeEnum.none);

            if (interactionFlag)       // interactive
            {
                SessionIndex_inout = 0;
                PartIndex_inout = 0;
                if (!LanguageAndUIStaticClass.SelectSessionAndPartUI(ownerform, Sessioni_Apertura, ref SessionIndex_inout, ref PartIndex_inout))
                {
                    string[] aentry = { "" };

                    if (interactionFlag)
                    {
                        LanguageAndUIStaticClass.Filtered_Gestione_MsgBox(ownerform, MsgBoxStyle.OkOnly, 3, aentry);
                    }
                    return false;
                }

                return true;
            }

            /* not interactive, we're in the middle of a procedure. Check that session index and part index are in range */
            if (Sessioni_Apertura.Count > SessionIndex_inout)
            {
                // Only upper bounds are compared. With 2 sessions whose second has 3 parts, (1, 2)
                // returns true, while (1, 3) and (2, 0) return false.
                if (Sessioni_Apertura[SessionIndex_inout].parti.Count > PartIndex_inout) return true;
            }

            return false;

        }

#endregion
    }


}
