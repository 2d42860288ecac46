/*
 * Holds one device's oscilloscope settings and transfers acquisition parameters to the ECU/PLC
 * through ProjectLibrary.ectserver. The trigger, the period and buffer usage, and the acquired
 * channel list each have a Send method that writes values to the device channels named by the XA_
 * fields. Each also has a Match method that reads those channels back and compares them as text,
 * so both sides must format values the same way. Trigger sending and checking share
 * ResolveTriggerData, which converts the UI value into the channel's native value through the
 * scaling tables. Failures add entries to ProjectLibrary.OscilloscopeErrorList and make the method
 * return false.
 */
using System;
using System.Collections.Generic;
using System.Data;
namespace EvteLio
{
    // OscilloscopeClass: modello dati dell'oscilloscopio ECU/PLC.
    public class OscilloscopeClass
    {
        /// <summary>
        /// Factory names of the channels to acquire, in order. Its Count is the channel count sent
        /// to the device, and its order fixes the slot order of the address list written by
        /// SendAcquiredChannelsList and compared by
        /// UIAcquiredChannelsListMatchesECUAcquiredChannelsList.
        /// </summary>
        public List<string> selectedChannelFactoryNamesList;
        public Dictionary<string, string> chartChannelsGUIDFormFactoryNameDictionary;
        /// <summary>
        /// Channel table with FactoryName, TabAdr, Channel_ScalingID, Address, NByteSingleValue and
        /// ELFVarType columns, queried when resolving a trigger. It stays null until assigned, and
        /// a null table makes the trigger lookup find no row.
        /// </summary>
        public DataTable currentEctDeviceAllChannelTable;
        public DataTable currentEctDeviceOscilloscopeTable;
        /// <summary>
        /// Scaling rows keyed by ID, with G1, O1, G2 and O2 columns and optional G3 and O3 columns,
        /// used to turn the UI trigger value into the channel's native value.
        /// </summary>
        public DataTable currentEctDeviceScalingTable;
        public ElneTix.SessionClass chartSession;

        public string DeviceBaseName; // Nome base del dispositivo
        /// <summary>
        /// Every ectserver read and write in this class passes DeviceFullName as the device key. It
        /// starts as an empty string, so it must be set before any Send or Match call.
        /// </summary>
        public string DeviceFullName; // Nome completo del dispositivo

        public string deviceDescription;

        public int deviceEFIID;

        /// <summary>
        /// Device channels that act as the oscilloscope's control registers. The methods here use
        /// only their name, and read or write it as a string through ectserver.
        /// </summary>
        public ProjectLibrary.OscilloscopeChannel XA_StartStopAddress;
        public ProjectLibrary.OscilloscopeChannel XA_TriggerChannelAddressAddress;
        public ProjectLibrary.OscilloscopeChannel XA_TriggerChannelVariableTypeAddress;
        public ProjectLibrary.OscilloscopeChannel XA_TriggerTypeAddress;
        public ProjectLibrary.OscilloscopeChannel XA_TriggerChannelReferenceValueAddress;
        public ProjectLibrary.OscilloscopeChannel XA_PediodAddress;
        public ProjectLibrary.OscilloscopeChannel XA_PediodMultplierAddress;
        public int MaximumChannelCount;
        public ProjectLibrary.OscilloscopeChannel XA_ChannelCountAddress;
        public ProjectLibrary.OscilloscopeChannel XA_ChannelAddressListAddress;
        public ProjectLibrary.OscilloscopeChannel XA_DataBufferPercentageAddress;
        public ProjectLibrary.OscilloscopeChannel XA_AfterTriggerEventDataBufferPercentageAddress;
        public ProjectLibrary.OscilloscopeChannel XA_RecordingStatusAddress;
        public ProjectLibrary.OscilloscopeChannel XA_DataAddress;
        public ProjectLibrary.OscilloscopeChannel XA_RecordIndexAddress;
        public ProjectLibrary.OscilloscopeChannel XA_RecordCountAddress;

        public ProjectLibrary.OscilloscopeChannel[] OscilloscopeChannels;

        public bool DeviceIsCorrectAndCommunicationIsWorking;

        public string FileName; // Nome del file attualmente aperto. Se il nome è vuoto non esiste ancora alcun file

        public bool HasChanged; // indica se è necessario salvare il file

        // Constructor — creates an Osciloscope object
        public OscilloscopeClass()
        {
            // Collections and strings start empty rather than null, so callers can read Count or
            // compare names before a device is loaded. chartSession and the three tables stay null
            // until assigned.
            selectedChannelFactoryNamesList = new List<string>();
            chartChannelsGUIDFormFactoryNameDictionary = new Dictionary<string, string>();
            DeviceBaseName = "";
            DeviceFullName = "";
            deviceDescription = "";
            FileName = "";
            FileName = "";
            HasChanged = false;
            DeviceIsCorrectAndCommunicationIsWorking = false;

            MaximumChannelCount = 0;

            // Array.Resize on the null field creates a zero-length array, so OscilloscopeChannels
            // is empty rather than null.
            Array.Resize(ref OscilloscopeChannels, 0);
            chartChannelsGUIDFormFactoryNameDictionary = new Dictionary<string, string>();
        }

        // FUNCTION : ClearSession
        // preconditions  : Non ci sono precondizioni
        // postconditions : Sono stati liberati tutti gli oggetti della sessione SessionClass relativa all'oscilloscopio.
        // Richiama Clean() su ogni parte di chartSession.parti e poi svuota la lista.
        public void ClearSession()
        {
            // The two null checks let ClearSession run safely before any session exists. Clean is
            // called on every part before the list is emptied.
            if (chartSession != null && chartSession.parti != null)
            {
                foreach(ElneTix.PartClass part in chartSession.parti)
                {
                    part.Clean();
                }
                chartSession.parti.Clear();
            }

        }

        // FUNCTION : ResolveTriggerData
        // Calcola dai parametri UI del trigger il valore di riferimento nativo, il canale che lo riceve,
        // l'indirizzo del canale di trigger e il codice del suo tipo di variabile.
        private bool ResolveTriggerData(string triggerChannelName, byte triggerType, string triggerChannelStringValue, out float referenceValue, out bool isFloat, out string referenceChannelName, out uint triggerChannelAddress, out byte variableType)
        {
            // Returns true only when the value parses, exactly one channel row and exactly one
            // scaling row match, and the reference-value channel's attributes can be read. Every
            // other path returns false. Out values set before the failing step keep what they were
            // given, for example the address and variableType.
            long address = 0L;
            bool isSigned = false;

            int byteCount = 0;

            int elfVarType = 0;

            referenceValue = 0f;

            isFloat = false;
            referenceChannelName = "";

            // leggo gli attributi del canale di trigger
            ProjectLibrary.ectserver.ReadChannelAttributes(DeviceFullName, triggerChannelName, ref address, ref byteCount, ref isSigned, ref isFloat);

            // The attributes of the trigger channel come back through the ref arguments.
            // elfVarType encodes float as 3, signed integer as 2 and anything else as 1, and it is
            // later matched against the ELFVarType column.
            if (isFloat == true)
            {
                elfVarType = 3;
            }
            else
            {
                if (isSigned == true)
                {
                    elfVarType = 2;
                }
                else
                {
                    elfVarType = 1;
                }
            }

            // The address is narrowed to 32 bits. This is the form that SendTrigger writes and
            // that the Match method compares as decimal text.
            triggerChannelAddress = (uint)address;

            // Byte counts other than 1, 2 or 4 keep code 0. A 4-byte channel is tested for float
            // before sign, so a float always gets 6.
            variableType = 0;

            switch (byteCount)
            {
                case 1:
                    {
                        if (isSigned == true)
                        {
                            variableType = 3; // Signed integer 8 bit
                        }
                        else
                        {
                            variableType = 0; // Unsigned integer 8 bit
                        }
                        break;
                    }
                case 2:
                    {
                        if (isSigned == true)
                        {
                            variableType = 4;// Signed integer 16 bit
                        }
                        else
                        {
                            variableType = 1; // Unsigned integer 16 bit
                        }
                        break;
                    }
                case 4:
                    {
                        if (isFloat == true)
                        {
                            variableType = 6; // Decimal float 32 bit
                        }
                        else
                        {
                            if (isSigned == true)
                            {
                                variableType = 5; // Signed integer 32 bit
                            }
                            else
                            {
                                variableType = 2;   // Unsigned integer 32 bit
                            }
                        }

                        break;
                    }
            }

            // Commas become dots so that either decimal separator parses under the invariant
            // culture. For example, "12,5" becomes "12.5" and parses to 12.5, while "1,000.5"
            // becomes "1.000.5" and fails to parse.
            triggerChannelStringValue = triggerChannelStringValue.Replace(",", ".");

            // controllo se la stringa trigger è un numero floatante

            double dblTriggerChannelValue = 0d;

            // Any parse failure, including an empty string, records InvalidTriggerChannelValue and
            // returns false.
            try
            {
                dblTriggerChannelValue = Convert.ToDouble(triggerChannelStringValue, System.Globalization.CultureInfo.InvariantCulture);
            }
            catch
            {
                ProjectLibrary.OscilloscopeErrorList.Add(ProjectLibrary.OscilloscopeError.InvalidTriggerChannelValue);
                return default;

            }

            string channelFilter = "";

            // The device type and row lookups go through ProjectLibrary.MyOscilloscope, not
            // through this instance. ELF-oriented devices match on FactoryName, with single quotes
            // doubled for the filter syntax. Other devices match TabAdr against the name with
            // every '*' removed, so "*12" gives the filter "TabAdr = 12".
            if (ProjectLibrary.ectserver.DeviceIsElfOriented(ProjectLibrary.MyOscilloscope.DeviceFullName) == true)
            {
                channelFilter = "FactoryName = '" + triggerChannelName.Replace("'", "''") + "'";
            }
            else
            {
                channelFilter = "TabAdr = " + triggerChannelName.Replace("*", "");
            }

            // Starting with an empty array means a null channel table leads to the no-row branch
            // instead of a null dereference.
            DataRow[] channelRows = new DataRow[] { };

            if (ProjectLibrary.MyOscilloscope.currentEctDeviceAllChannelTable != null)
            {
                channelRows = ProjectLibrary.MyOscilloscope.currentEctDeviceAllChannelTable.Select(channelFilter);
            }

            // Zero or several matching rows return false without adding anything to the error
            // list.
            if (channelRows.Length == 1)
            {
                // The scaling row is found through the channel row's Channel_ScalingID.
                DataRow[] scalingRows = ProjectLibrary.MyOscilloscope.currentEctDeviceScalingTable.Select("ID = '" + Convert.ToString(channelRows[0]["Channel_ScalingID"]) + "'");

                if (scalingRows.Length == 1)
                {
                    double gain1 = Convert.ToDouble(scalingRows[0]["G1"], System.Globalization.CultureInfo.InvariantCulture);
                    double offset1 = Convert.ToDouble(scalingRows[0]["O1"], System.Globalization.CultureInfo.InvariantCulture);

                    double gain2 = Convert.ToDouble(scalingRows[0]["G2"], System.Globalization.CultureInfo.InvariantCulture);
                    double offset2 = Convert.ToDouble(scalingRows[0]["O2"], System.Globalization.CultureInfo.InvariantCulture);

                    // G3 and O3 are optional columns. When they are absent, they default to gain 1
                    // and offset 0 and so leave the value unchanged.
                    double gain3 = 1d;

                    if (ProjectLibrary.MyOscilloscope.currentEctDeviceScalingTable.Columns.Contains("G3") == true)
                    {
                        gain3 = Convert.ToDouble(scalingRows[0]["G3"], System.Globalization.CultureInfo.InvariantCulture);
                    }

                    double offset3 = 0d;

                    if (ProjectLibrary.MyOscilloscope.currentEctDeviceScalingTable.Columns.Contains("O3") == true)
                    {
                        offset3 = Convert.ToDouble(scalingRows[0]["O3"], System.Globalization.CultureInfo.InvariantCulture);
                    }

                    // The three gain and offset pairs are passed with fixed trailing arguments.
                    // The UI value goes through IngToIng_Scaled_to_Orig_X_Double, and the result,
                    // narrowed to float, is the value later written to or compared with the
                    // device.
                    GallaNor.ScaleConverter converter = new GallaNor.ScaleConverter(gain1, offset1, gain2, offset2, gain3, offset3, 1, 0, 0, 0, 0);

                    bool conversionFlag = false;
                    referenceValue = (float)converter.IngToIng_Scaled_to_Orig_X_Double(dblTriggerChannelValue, ref conversionFlag);
                }
                else
                {
                    ProjectLibrary.OscilloscopeErrorList.Add(ProjectLibrary.OscilloscopeError.UnableToFindTriggerChannelScaling);
                    return default;
                }
            }
            else
            {
                return default;
            }

            long refAddress = (long)0;
            int refByteCount = (int)0;
            bool refIsSigned = false;
            bool refIsFloat = false;

            // The reference value normally goes to XA_TriggerChannelReferenceValueAddress. If that
            // channel differs from the trigger channel in float flag, sign or byte count, another
            // channel at the same address is searched for. It must have at least byteCount bytes
            // and the same elfVarType, and the smallest NByteSingleValue is taken first. For
            // example, a 2-byte signed trigger against a 4-byte unsigned reference picks a signed
            // channel of 2 or more bytes at that address.
            if (ProjectLibrary.ectserver.ReadChannelAttributes(DeviceFullName, XA_TriggerChannelReferenceValueAddress.name, ref refAddress, ref refByteCount, ref refIsSigned, ref refIsFloat))
            {
                referenceChannelName = XA_TriggerChannelReferenceValueAddress.name;

                if (isFloat != refIsFloat || isSigned != refIsSigned || byteCount != refByteCount)
                {
                    DataRow[] candidateRows = ProjectLibrary.MyOscilloscope.currentEctDeviceAllChannelTable.Select("Address = '0x" + refAddress.ToString("X").PadLeft(8, '0') + "' AND NByteSingleValue >= " + byteCount.ToString() + " AND ELFVarType = " + elfVarType.ToString(), "NByteSingleValue");

                    // If no candidate exists and the trigger type is 0, the mismatched reference
                    // channel is kept and true is returned. For any other trigger type, the method
                    // records UnableToFindSuitableTriggerChannelReferenceValue and fails.
                    if (candidateRows.Length >= 1)
                    {
                        referenceChannelName = (string)candidateRows[0]["FactoryName"];
                    }
                    else if (triggerType > 0)
                    {

                        ProjectLibrary.OscilloscopeErrorList.Add(ProjectLibrary.OscilloscopeError.UnableToFindSuitableTriggerChannelReferenceValue);
                        return default;
                    }
                }

                return true;
            }

            // Reached only when the reference channel's attributes cannot be read.
            return default;
        }

        // FUNCTION : SendTrigger
        // preconditions  : Il parametro "TriggerChannelName" contiene il nome del canale che dovrà svolgere la funzione di riferimento del trigger. Il nome del canale deve essere
        // in formato fattorio.
        // Il parametro "TriggerType" contiene il tipo di trigger: 0) none, 1) rising, 2) falling, 3) both.
        // Il parametro "TriggerChannelStringValue" contiene il valore che dovrà scatenare l'acquisizione dalla partenza della acquisizione.
        // postconditions : Sono stati trasferiti con successo i parametri del trigger nell'ECU/PLC.
        public bool SendTrigger(string TriggerChannelName, byte TriggerType, string TriggerChannelStringValue)
        {
            // Nothing is written unless resolution succeeds, so a failed lookup leaves the device
            // untouched. The reference value is written first, then the trigger channel address,
            // the variable type code and the trigger type, all as decimal strings.
            if (ResolveTriggerData(TriggerChannelName, TriggerType, TriggerChannelStringValue, out var referenceValue, out bool isFloat, out var referenceChannelName, out var triggerChannelAddress, out byte variableType))
            {
                if(isFloat == true)
                {
                    ProjectLibrary.ectserver.WriteChannelValue(DeviceFullName, referenceChannelName, LandaVik.StringModule.NUM_to_STRINGA_decimali_significativi(referenceValue, 10, "."));
                }
                else
                {
                    // Integer reference values use the same formatting call and arguments as the
                    // integer comparison in UITriggerDataMatchECUTriggerData, so a value sent here
                    // reads back as equal there.
                    ProjectLibrary.ectserver.WriteChannelValue(DeviceFullName, referenceChannelName, LandaVik.StringModule.NUM_to_STRINGA_decimali_significativi(referenceValue, 0, "."));
                }

                ProjectLibrary.ectserver.WriteChannelValue(DeviceFullName, XA_TriggerChannelAddressAddress.name, triggerChannelAddress.ToString("0"));
                ProjectLibrary.ectserver.WriteChannelValue(DeviceFullName, XA_TriggerChannelVariableTypeAddress.name, variableType.ToString("0"));
                ProjectLibrary.ectserver.WriteChannelValue(DeviceFullName, XA_TriggerTypeAddress.name, TriggerType.ToString("0"));
                return true;
            }

            return default;
        }

        // FUNCTION : UITriggerDataMatchECUTriggerData
        // preconditions  : Il parametro "TriggerChannelName" contiene il nome del canale che dovrà svolgere la funzione di riferimento del trigger. Il nome del canale deve essere
        // in formato fattorio.
        // Il parametro "TriggerType" contiene il tipo di trigger: 0) none, 1) rising, 2) falling, 3) both.
        // Il parametro "TriggerChannelStringValue" contiene il valore che dovrà scatenare l'acquisizione dalla partenza della acquisizione.
        // TRUE se il trigger sulla ECU coincide con i parametri della UI
        public bool UITriggerDataMatchECUTriggerData(string TriggerChannelName, byte TriggerType, string TriggerChannelStringValue)
        {
            // Recomputes the expected values with ResolveTriggerData and compares them with what
            // the device returns, stopping at the first difference. A failed resolution counts as
            // a mismatch. Float reference values are compared within a tolerance, and every other
            // field as exact text.
            bool function_UITriggerDataMatchECUTriggerData = true;

            if (ResolveTriggerData(TriggerChannelName, TriggerType, TriggerChannelStringValue, out var referenceValue, out bool isFloat, out string referenceChannelName, out var triggerChannelAddress, out byte variableType))
            {

                if(isFloat == true)
                {
                    string ecuValue = "";
                    // Reads the channel chosen by ResolveTriggerData, which may be the substitute
                    // channel rather than XA_TriggerChannelReferenceValueAddress.
                    ProjectLibrary.ectserver.ReadChannelValue(DeviceFullName, referenceChannelName, ref ecuValue);

                    bool parseError = false;

                    // Relative tolerance of 1/10000 of the reference magnitude, floored at 1e-8. For
                    // example, a reference of 250 or -250 gives 0.025. A reference of 0 gives a
                    // tolerance below the floor, so the floor applies.
                    double tolerance = Math.Abs(referenceValue) / 10000f;

                    if(tolerance < 1e-08)
                    {
                        tolerance = 1e-08;
                    }

                    // The device string is converted with ValVirgoleDouble and compared with the
                    // reference through UguaglianzaTollerante using the tolerance computed above.
                    if (GallaNor.MathModule.UguaglianzaTollerante(referenceValue, LandaVik.StringModule.ValVirgoleDouble(ecuValue, ref parseError), tolerance) == false)
                    {
                        function_UITriggerDataMatchECUTriggerData = false;
                        return function_UITriggerDataMatchECUTriggerData;
                    }
                }
                else
                {
                    string ecuValue = "";
                    ProjectLibrary.ectserver.ReadChannelValue(DeviceFullName, referenceChannelName, ref ecuValue);


                    // Integer values are compared as text, so any difference in wording counts as
                    // a mismatch even when both strings denote the same number.
                    if (LandaVik.StringModule.NUM_to_STRINGA_decimali_significativi(referenceValue, 0, ".") != ecuValue)
                    {
                        function_UITriggerDataMatchECUTriggerData = false;
                        return function_UITriggerDataMatchECUTriggerData;
                    }
                }

                string ecuTriggerAddress = "";

                ProjectLibrary.ectserver.ReadChannelValue(DeviceFullName, XA_TriggerChannelAddressAddress.name, ref ecuTriggerAddress);

                // The address is compared in plain decimal form, the same way SendTrigger writes
                // it. For example, 0x1000 must read back as "4096".
                if ((triggerChannelAddress.ToString("0") != ecuTriggerAddress))
                {
                    function_UITriggerDataMatchECUTriggerData = false;
                    return function_UITriggerDataMatchECUTriggerData;
                }

                string ecuVariableType = "";

                ProjectLibrary.ectserver.ReadChannelValue(DeviceFullName, XA_TriggerChannelVariableTypeAddress.name, ref ecuVariableType);

                if ((variableType.ToString("0") != ecuVariableType))
                {
                    function_UITriggerDataMatchECUTriggerData = false;
                    return function_UITriggerDataMatchECUTriggerData;
                }

                string ecuTriggerType = "";

                ProjectLibrary.ectserver.ReadChannelValue(DeviceFullName, XA_TriggerTypeAddress.name, ref ecuTriggerType);

                // The trigger type is compared as the decimal text of the byte. For example, a
                // rising trigger of 1 must read back as "1".
                if ((TriggerType.ToString("0") != ecuTriggerType))
                {
                    function_UITriggerDataMatchECUTriggerData = false;
                    return function_UITriggerDataMatchECUTriggerData;
                }
            }
            else
            {
                function_UITriggerDataMatchECUTriggerData = false;
                return function_UITriggerDataMatchECUTriggerData;
            }

            return function_UITriggerDataMatchECUTriggerData;

        }

        // FUNCTION : SendPeriodAndDataBufferUsage
        // Invia alla ECU/PLC il moltiplicatore del periodo base e le percentuali di buffer da utilizzare prima e dopo l'evento trigger.
        public void SendPeriodAndDataBufferUsage(int BasePeriodMultiplier, int DataPercentage, int DataPercentageAfterTrigger)
        {
            // Writes the multiplier, the buffer percentage and the after-trigger percentage as
            // decimal strings, in that order. The values go to the device as given, with no range
            // checks.
            ProjectLibrary.ectserver.WriteChannelValue(DeviceFullName, XA_PediodMultplierAddress.name, BasePeriodMultiplier.ToString("0"));
            ProjectLibrary.ectserver.WriteChannelValue(DeviceFullName, XA_DataBufferPercentageAddress.name, DataPercentage.ToString("0"));
            ProjectLibrary.ectserver.WriteChannelValue(DeviceFullName, XA_AfterTriggerEventDataBufferPercentageAddress.name, DataPercentageAfterTrigger.ToString("0"));
        }

        // FUNCTION : UIPeriodAndDataBufferUsageDataMatchECUPeriodAndDataBufferUsageData
        // Verifica che il periodo di campionamento e le percentuali di buffer passate (BasePeriodMultiplier, DataPercentage, DataPercentageAfterTrigger) coincidano con quelle lette dalla ECU/PLC.
        // TRUE se i dati della ECU/PLC corrispondono a quelli UI
        public bool UIPeriodAndDataBufferUsageDataMatchECUPeriodAndDataBufferUsageData(int BasePeriodMultiplier, int DataPercentage, int DataPercentageAfterTrigger)
        {
            // Reads the same three channels back and stops at the first one whose text differs
            // from the integer's ToString("0"). For example, 5 matches "5" but not "05".
            bool function_UIPeriodAndDataBufferUsageDataMatchECUPeriodAndDataBufferUsageData = true;
            string ecuPeriodMultiplier = "";
            ProjectLibrary.ectserver.ReadChannelValue(DeviceFullName, XA_PediodMultplierAddress.name, ref ecuPeriodMultiplier);

            if ((BasePeriodMultiplier.ToString("0") != ecuPeriodMultiplier))
            {
                function_UIPeriodAndDataBufferUsageDataMatchECUPeriodAndDataBufferUsageData = false;
                return function_UIPeriodAndDataBufferUsageDataMatchECUPeriodAndDataBufferUsageData;
            }

            string ecuDataPercentage = "";
            ProjectLibrary.ectserver.ReadChannelValue(DeviceFullName, XA_DataBufferPercentageAddress.name, ref ecuDataPercentage);

            if ((DataPercentage.ToString("0") != ecuDataPercentage))
            {
                function_UIPeriodAndDataBufferUsageDataMatchECUPeriodAndDataBufferUsageData = false;
                return function_UIPeriodAndDataBufferUsageDataMatchECUPeriodAndDataBufferUsageData;
            }

            string ecuDataPercentageAfterTrigger = "";
            ProjectLibrary.ectserver.ReadChannelValue(DeviceFullName, XA_AfterTriggerEventDataBufferPercentageAddress.name, ref ecuDataPercentageAfterTrigger);

            if ((DataPercentageAfterTrigger.ToString("0") != ecuDataPercentageAfterTrigger))
            {
                function_UIPeriodAndDataBufferUsageDataMatchECUPeriodAndDataBufferUsageData = false;
                return function_UIPeriodAndDataBufferUsageDataMatchECUPeriodAndDataBufferUsageData;
            }

            return function_UIPeriodAndDataBufferUsageDataMatchECUPeriodAndDataBufferUsageData;
        }

        // FUNCTION : SendAcquiredChannelsList
        // Invia alla ECU o alla PLC i canali attualmente selezionati per abilitarli per l'acquisizione dell'oscilloscopio elettronico.
        // preconditions  : La lista "selectedChannelFactoryNamesList" contiene i nomi fattori dei canali da acquisire.
        public bool SendAcquiredChannelsList()
        {
            // The count is written before the address list is built. If building the list fails,
            // the count has already been written but the address list is not.
            bool function_SendAcquiredChannelsList = true;

            // invio il numero di canali acquisiti
            ProjectLibrary.ectserver.WriteChannelValue(DeviceFullName, XA_ChannelCountAddress.name, selectedChannelFactoryNamesList.Count.ToString("0"));

            // Invio lista degli indirizzi
            string address = XA_ChannelAddressListAddress.name;


            long listAddress = 0L;
            int addressSize = 0;
            bool listIsSigned = false;
            bool listIsFloat = false;

            // The list channel's attributes give its start address and, through the byte-count
            // argument, the size of one list element. A failure adds UnableToFindAddressChannel
            // only if it is not already in the list.
            if (ProjectLibrary.ectserver.ReadChannelAttributes(DeviceFullName, address, ref listAddress, ref addressSize, ref listIsSigned, ref listIsFloat) == false)
            {
                if (ProjectLibrary.OscilloscopeErrorList.Contains(ProjectLibrary.OscilloscopeError.UnableToFindAddressChannel) == false)
                {
                    ProjectLibrary.OscilloscopeErrorList.Add(ProjectLibrary.OscilloscopeError.UnableToFindAddressChannel);
                }

                function_SendAcquiredChannelsList = false;
            }
            else
            {
                // One slot of the list element's byte size per channel. Each channel address is
                // converted by BitConverter to 2, 4 or 8 bytes to match the slot size.
                int bufferSize = addressSize * (selectedChannelFactoryNamesList.Count);
                byte[] buffer = new byte[] { };
                Array.Resize(ref buffer, bufferSize);
                for (int iy = 0, loopTo = (selectedChannelFactoryNamesList.Count - 1); iy <= loopTo; iy++)
                {
                    string channelFactoryName = selectedChannelFactoryNamesList[iy];

                    long channelAddress = (long)0;
                    bool channelIsSigned = false;
                    bool channelIsFloat = false;
                    int channelByteCount = (int)0;
                    // The first channel whose attributes cannot be read stops the loop and blocks
                    // the memory write, so a partial list is never sent.
                    if (ProjectLibrary.ectserver.ReadChannelAttributes(DeviceFullName, channelFactoryName, ref channelAddress, ref channelByteCount, ref channelIsSigned, ref channelIsFloat) == false)
                    {
                        if (ProjectLibrary.OscilloscopeErrorList.Contains(ProjectLibrary.OscilloscopeError.UnableToFindAddressChannel) == false)
                        {
                            ProjectLibrary.OscilloscopeErrorList.Add(ProjectLibrary.OscilloscopeError.UnableToFindAddressChannel);
                        }

                        function_SendAcquiredChannelsList = false;

                        break;
                    }

                    // Any slot size other than 2 or 8 is encoded as 4 bytes. The cast keeps only
                    // the low-order bytes of the address.
                    byte[] addressBytes = addressSize == 2 ? BitConverter.GetBytes((ushort)channelAddress) : (addressSize == 8 ? BitConverter.GetBytes((ulong)channelAddress) : BitConverter.GetBytes((uint)channelAddress));

                    // BitConverter produces bytes in the host's byte order. They are reversed when
                    // GetLSBMSB returns false for the device, which is the same rule the Match
                    // method uses when decoding.
                    if (ProjectLibrary.ectserver.GetLSBMSB(ProjectLibrary.MyOscilloscope.DeviceFullName) == false)
                    {
                        Array.Reverse(addressBytes);
                    }
                    // Each slot starts at iy times addressSize. For example, with 3 channels and
                    // 4-byte slots the buffer is 12 bytes, and channel 1's address goes to offsets
                    // 4 through 7.
                    addressBytes.CopyTo(buffer, iy * addressSize);

                }

                if (function_SendAcquiredChannelsList == true)
                {
                    // Written in a single call that covers every slot, and only when every channel
                    // was resolved.
                    ProjectLibrary.ectserver.WriteMemoryArea(DeviceFullName, (ulong)listAddress, bufferSize, buffer, 4, 20);
                }
            }

            return function_SendAcquiredChannelsList;

        }

        // FUNCTION : UIAcquiredChannelsListMatchesECUAcquiredChannelsList
        // Controlla se la lista dei canali acquisiti attualmente dalla UI coincide con quella presente nella ECU/PLC
        // preconditions  : La lista "selectedChannelFactoryNamesList" contiene i nomi fattori dei canali da acquisire.
        public bool UIAcquiredChannelsListMatchesECUAcquiredChannelsList()
        {
            // Checks the device's channel count against the UI count as text. Then it compares
            // each UI channel's address with the slot at the same index in the list read from the
            // device. The same channels in a different order therefore count as a mismatch.
            bool function_UIAcquiredChannelsListMatchesECUAcquiredChannelsList = true;
            string ecuChannelCount = "";

            ProjectLibrary.ectserver.ReadChannelValue(DeviceFullName, XA_ChannelCountAddress.name, ref ecuChannelCount);

            int uiChannelCount = selectedChannelFactoryNamesList.Count;

            if ((uiChannelCount.ToString("0") != ecuChannelCount))
            {
                function_UIAcquiredChannelsListMatchesECUAcquiredChannelsList = false;
                return function_UIAcquiredChannelsListMatchesECUAcquiredChannelsList;
            }

            List<string> uiAddresses = new List<string>();

            for (int iy = 0, loopTo = selectedChannelFactoryNamesList.Count - 1; iy <= loopTo; iy++)
            {
                string channelFactoryName = selectedChannelFactoryNamesList[iy];

                long channelAddress = (long)0;
                bool channelIsSigned = false;
                bool channelIsFloat = false;
                int channelByteCount = (int)0;
                if (ProjectLibrary.ectserver.ReadChannelAttributes(DeviceFullName, channelFactoryName, ref channelAddress, ref channelByteCount, ref channelIsSigned, ref channelIsFloat) == false)
                {

                    // This error, unlike the address-list errors below, is added only once no
                    // matter how many checks fail.
                    if (ProjectLibrary.OscilloscopeErrorList.Contains(ProjectLibrary.OscilloscopeError.UnableToObtainTheDataRelatingToTheChannelsEnabledForTheOscilloscopeFunction) == false)
                    {
                        ProjectLibrary.OscilloscopeErrorList.Add(ProjectLibrary.OscilloscopeError.UnableToObtainTheDataRelatingToTheChannelsEnabledForTheOscilloscopeFunction);
                    }

                    function_UIAcquiredChannelsListMatchesECUAcquiredChannelsList = false;
                    return function_UIAcquiredChannelsListMatchesECUAcquiredChannelsList;
                }

                // Addresses are kept as decimal text so that they can be compared directly with
                // the text rebuilt from the device's bytes below.
                uiAddresses.Add(channelAddress.ToString("0"));

            }



            string address = XA_ChannelAddressListAddress.name;

            long listAddress = (long)0;
            int addressSize = (int)0;
            bool listIsSigned = false;
            bool listIsFloat = false;

            if (ProjectLibrary.ectserver.ReadChannelAttributes(DeviceFullName, address, ref listAddress, ref addressSize, ref listIsSigned, ref listIsFloat) == false)
            {

                if (ProjectLibrary.OscilloscopeErrorList.Contains(ProjectLibrary.OscilloscopeError.UnableToFindAddressChannel) == false)
                {
                    ProjectLibrary.OscilloscopeErrorList.Add(ProjectLibrary.OscilloscopeError.UnableToFindAddressChannel);
                }

                function_UIAcquiredChannelsListMatchesECUAcquiredChannelsList = false;
                return function_UIAcquiredChannelsListMatchesECUAcquiredChannelsList;
            }


            // Only as many slots as the UI has channels are read. The count check above has
            // already required the device's count to match.
            int bufferSize = addressSize * (selectedChannelFactoryNamesList.Count);
            byte[] buffer = new byte[] { };
            Array.Resize(ref buffer, bufferSize);

            if (ProjectLibrary.ectserver.ReadMemoryArea(DeviceFullName, (ulong)listAddress, (uint)bufferSize, ref buffer) == false)
            {
                if (ProjectLibrary.OscilloscopeErrorList.Contains(ProjectLibrary.OscilloscopeError.UnableToFindAddressChannel) == false)
                {
                    ProjectLibrary.OscilloscopeErrorList.Add(ProjectLibrary.OscilloscopeError.UnableToFindAddressChannel);
                }
                function_UIAcquiredChannelsListMatchesECUAcquiredChannelsList = false;
                return function_UIAcquiredChannelsListMatchesECUAcquiredChannelsList;
            }

            List<string> ecuAddresses = new List<string>();

            for (int index = 0; index < selectedChannelFactoryNamesList.Count; index++)
            {
                byte[] addressBytes = new byte[] { };
                Array.Resize(ref addressBytes, addressSize);
                Array.Copy(buffer, index * addressSize, addressBytes, 0, addressSize);

                // Same byte-order rule as in SendAcquiredChannelsList, so a list written there
                // decodes here to the same numbers.
                if (ProjectLibrary.ectserver.GetLSBMSB(ProjectLibrary.MyOscilloscope.DeviceFullName) == false)
                {
                    Array.Reverse(addressBytes);
                }

                long ecuAddress = (long)0;
                // 2- and 4-byte slots are read as unsigned integers, so they match the unsigned
                // value from the attributes. Sizes other than 2, 4 or 8 give 0.
                if (addressSize == 2)
                {
                    ecuAddress = BitConverter.ToUInt16(addressBytes, 0);
                }
                else if (addressSize == 4)
                {
                    ecuAddress = BitConverter.ToUInt32(addressBytes, 0);
                }
                else if (addressSize == 8)
                {
                    // 8-byte slots are read as signed, which matches the long value from the
                    // attributes.
                    ecuAddress = BitConverter.ToInt64(addressBytes, 0);
                }
                ecuAddresses.Add(ecuAddress.ToString("0"));
            }

            for (int index = 0; index < selectedChannelFactoryNamesList.Count; index++)
            {

                // Stops at the first index where the decimal texts differ. For example, UI "4096"
                // against device "4097" at index 0 returns false.
                if ((uiAddresses[index] != ecuAddresses[index]))
                {
                    function_UIAcquiredChannelsListMatchesECUAcquiredChannelsList = false;
                    return function_UIAcquiredChannelsListMatchesECUAcquiredChannelsList;
                }
            }

            return function_UIAcquiredChannelsListMatchesECUAcquiredChannelsList;
        }

        // FUNCTION : SendStartCommand
        // Azzera lo stato di registrazione e invia alla ECU/PLC il comando di avvio dell'acquisizione.
        public void SendStartCommand()
        {
            // The recording status is cleared to 0 before the start/stop channel receives 1. This
            // way the status channel no longer holds an earlier recording's value when the start
            // command arrives.
            ProjectLibrary.ectserver.WriteChannelValue(DeviceFullName, XA_RecordingStatusAddress.name, "0");
            ProjectLibrary.ectserver.WriteChannelValue(DeviceFullName, XA_StartStopAddress.name, "1");
        }

        // FUNCTION : SendResetCommand
        // Invia alla ECU/PLC il comando di reset dell'acquisizione.
        public void SendResetCommand()
        {
            // Writes 2 to the same start/stop channel that SendStartCommand sets to 1. The
            // recording status channel is left as it is.
            ProjectLibrary.ectserver.WriteChannelValue(DeviceFullName, XA_StartStopAddress.name, "2");
        }
    }

}
