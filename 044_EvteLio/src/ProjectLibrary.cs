/*
 * Holds the process-wide static state of an oscilloscope front end and the steps that fill it: the
 * remoting objects, one connection object to the communication server, the description of the
 * selected device in MyOscilloscope, and a list of errors. InitECTLibraries runs first and creates
 * the shared objects that SelectDevice relies on. SelectDevice then opens or reuses the server
 * connection, reads the device's table set, and fills MyOscilloscope in order: channel table,
 * scaling table, control-variable addresses from the TabOscilloscope table, then the enabled
 * channels. Most failing steps append an OscilloscopeError and return No, and ShowErrors later
 * turns the collected list into message boxes. Base64, XML-to-DataTable, about-box and hex helpers
 * complete the class.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Reflection;
using System.Security.Cryptography;
using System.Text;
using System.Windows.Forms;
using ElneTix;
using ECTDbClassLibrary;
using GallaNor;
using LandaVik;
using IxneLor;
using ECTServer;
using RemotableChartValueGetSetInterface;
using RemotableChartValueGetSetStartStop;
using RemoteDeviceManagementInterface;
using RemoteDeviceManagementStartStop;
using Remotable32AgentInterface;
using Remotable32AgentStartStop;
using Microsoft.VisualBasic;
using MsgBoxResult = Microsoft.VisualBasic.MsgBoxResult;
using MsgBoxStyle = Microsoft.VisualBasic.MsgBoxStyle;

namespace EvteLio;

public static class ProjectLibrary
{
	/// <summary>
	/// One device variable as resolved by ectserver.ReadChannelAttributes: the lookup name, a
	/// localized label, its address, its size and its signed and float flags. The same shape serves
	/// both the control variables (the XA_ fields of MyOscilloscope) and the channels enabled for
	/// recording.
	/// </summary>
	public struct OscilloscopeChannel
	{
		public string name;

		public string displayName;

		public long adress;

		public int size;

		public bool floattype;

		public bool signedtype;
	}

	/// <summary>
	/// Passed unchanged to MyRead_DEVICE_MACRO in SelectDevice; no method shown here assigns it.
	/// </summary>
	public static LorneNex.AlterDeviceEnum MyAlterParameter;

	/// <summary>
	/// Numbered from 0 (eVariableType_uint8) to 6 (eVariableType_float32);
	/// eVariableType_NumberOfEnum, value 7, is the count of real types rather than a type.
	/// </summary>
	public enum VariableType_e
	{
		eVariableType_uint8,
		eVariableType_uint16,
		eVariableType_uint32,
		eVariableType_int8,
		eVariableType_int16,
		eVariableType_int32,
		eVariableType_float32,
		eVariableType_NumberOfEnum
	}

	/// <summary>
	/// Values are none = 0, risinig_edge = 1, falling_edge = 2.
	/// </summary>
	public enum OscilloscopeTrigger_e
	{
		none,
		risinig_edge,
		falling_edge
	}

	/// <summary>
	/// ShowErrors maps every member except none to a message number; none has no case and so
	/// produces no message.
	/// </summary>
	public enum OscilloscopeError
	{
		none,
		UnableToConnectToCommunicationServer,
		UnableToCommunicateWithTheDevice,
		TheOscilloscopeDatatableIsMissing,
		ThereAreNoChannelsEnabledForTheOscilloscopeFunction,
		TheOscilloscopeDatatableHasInvalidFormat,
		UnableToObtainTheDataRelatingToTheChannelsEnabledForTheOscilloscopeFunction,
		InvalidTriggerChannelValue,
		UnableToFindTriggerChannelScaling,
		UnableToFindAddressChannel,
		UnableToFindSuitableTriggerChannelReferenceValue
	}

	/// <summary>
	/// Filled by ApriComunicazione and SelectDevice, read by ShowErrors, which shows one message
	/// per entry.
	/// </summary>
	public static List<OscilloscopeError> OscilloscopeErrorList = new List<OscilloscopeError>();

	public static DataTable ActiveConfigurationChannelTable = null;

	public static bool extern_pending_massimizzami = true;

	public static bool deviceIsSet = false;

	public static bool oscilloscopeConfigurationIsLoaded = false;

	public static OscilloscopeClass MyOscilloscope;

	/// <summary>
	/// Null until ApriComunicazione creates it; ChiudiComunicazione sets it back to null so that
	/// the next open builds and connects a new instance.
	/// </summary>
	public static ECT ectserver = null;

	public static string AssemblyName = "";

	public static string MyVersion = "";

	/// <summary>
	/// The extern_pending_* and extern_Pending_* fields come in pairs of a received or alignment
	/// flag and a value, such as extern_Pending_Top_alignment with extern_Pending_Top_value; no
	/// method in this class reads or writes them.
	/// </summary>
	public static int extern_pending_notify_flag = 0;

	public static bool extern_pending_windowstate_received = false;

	public static int extern_pending_windowstate_val = 0;

	public static bool extern_pending_quit = false;

	public static bool extern_pending_lang = false;

	public static int extern_pending_lang_val = 0;

	public static bool extern_pending_Ceiling_received = false;

	public static int extern_Pending_Ceiling_value = 0;

	public static bool extern_Pending_Top_alignment = false;

	public static int extern_Pending_Top_value = 0;

	public static bool extern_Pending_Left_alignment = false;

	public static int extern_Pending_Left_value = 0;

	public static bool extern_Pending_Height_alignment = false;

	public static int extern_Pending_Height_value = 0;

	public static bool extern_Pending_Width_alignment = false;

	public static int extern_Pending_Width_value = 0;

	public static bool extern_Pending_reload_DEVICE = false;

	public static bool DialogIsActive = false;

	/// <summary>
	/// This field and the remoting fields that follow are filled by reference inside
	/// InitECTLibraries and are then handed to MyRead_DEVICE_MACRO by SelectDevice.
	/// </summary>
	public static RemoteDeviceManagementStartStopClass MyRemoteDatabaseManagementStartStopObj;

	public static IRemoteDeviceManagementInterface MyRemoteDeviceManagementInterfaceObj;

	public static Remotable32AgentStartStopClass MyRemotable32AgentStartStopObj;

	public static IRemotable32AgentInterface MyRemotable32AgentInterfaceObj;

	public static JalvaNo ECTSharedDataClassObj = null;

	public static EvneZa ECTUtilityObjAC = null;

	public static RemotableChartValueGetSetStartStopClass HookACObj;

	public static IRemotableChartValueGetSetInterface MyRemotableInterfaceAC;

	public static ECTSharedChartingTooolChannelValueClass ECTSharedDataClassACObj;

	public static string MENU_SDB = "EvteLio";

	/// <summary>
	/// The shared data object must exist before SelectDevice runs, since SelectDevice resolves
	/// every device through it. The result reports only the database server search; the later steps
	/// run whatever it returns. GetAppTitle also sets MyVersion and AssemblyName as a side effect.
	/// The settings object is keyed by the executing assembly's name, not by asm.
	/// </summary>
	public static bool InitECTLibraries(Assembly asm)
	{
		ECTSharedDataClassObj = new JalvaNo();
		CommonModuleAC.Register_WM_ECTDN_x();
		bool result = ECTDatabaseServerCode.SearchForDatabaseServerAndSetALocalOneIfMissing(true, false, ref MyRemoteDatabaseManagementStartStopObj, ref MyRemoteDeviceManagementInterfaceObj);
		ECT32AgentLibrary.Inizializzazione32AgentRemoting(ref MyRemotable32AgentStartStopObj, ref MyRemotable32AgentInterfaceObj);
		ECTSharedDataClassACObj = new ECTSharedChartingTooolChannelValueClass();
		LanguageAndUIStaticClass.AppTitle = GetAppTitle(asm);
		SettingsStaticClass.ApplicationLevelSettingsObj = new ECTGPSettings(Environment.SpecialFolder.ApplicationData, Assembly.GetExecutingAssembly().GetName().Name);
		return result;
	}

	/// <summary>
	/// Returns an empty title unless exactly one AssemblyTitleAttribute is present, for example
	/// when there are none or two. MyVersion and AssemblyName are set from asm in every case.
	/// </summary>
	public static string GetAppTitle(Assembly asm)
	{
		string result = "";
		object[] customAttributes = asm.GetCustomAttributes(typeof(AssemblyTitleAttribute), inherit: false);
		if (customAttributes.Length == 1)
		{
			result = ((AssemblyTitleAttribute)customAttributes[0]).Title;
		}
		MyVersion = asm.GetName().Version.ToString();
		AssemblyName = asm.GetName().Name;
		return result;
	}

	/// <summary>
	/// Has three paths. With no instance, it creates one with the oscilloscope option enabled and
	/// connects. With an instance, it checks the link with a forced parameter read. If that check
	/// fails, it replaces the instance and connects again. Only a final failure adds
	/// UnableToConnectToCommunicationServer, and the bool result tells SelectDevice whether to go
	/// on.
	/// </summary>
	public static bool ApriComunicazione()
	{
		bool flag;
		if (ectserver == null)
		{
			ectserver = new ECT(debugfile: false, OnlyExistingXML: false, OscilloscopeEnabled: true);
			flag = ectserver.ConnectECServer(EctIP(), "");
		}
		else
		{
			flag = ectserver.IsConnectedToECServer(forcereadparameter: true);
			if (!flag)
			{
				ectserver = new ECT(debugfile: false);
				flag = ectserver.ConnectECServer(EctIP(), "");
			}
		}
		if (!flag)
		{
			OscilloscopeErrorList.Add(OscilloscopeError.UnableToConnectToCommunicationServer);
		}
		return flag;
	}

	/// <summary>
	/// Runs after ApriComunicazione has created ectserver; clearing the field makes the next
	/// ApriComunicazione construct and connect a fresh instance.
	/// </summary>
	public static void ChiudiComunicazione()
	{
		ectserver.DisconnectECServer();
		ectserver = null;
	}

	public static string EctIP()
	{
		string defaultValue = "127.0.0.1";
		return Convert.ToString(RegistryUtilityModule.GetECTClientSettingRegistryValue(ValueIsReadOnly: false, "IP", defaultValue));
	}

	/// <summary>
	/// Returns Yes only when every stage succeeds. MyOscilloscope is replaced at the start, so a
	/// failed selection leaves a new, partly filled object, and only the success path sets
	/// DeviceIsCorrectAndCommunicationIsWorking to true. The stages run in a set order because each
	/// one reads tables that the stage before it copied into MyOscilloscope.
	/// </summary>
	public static MsgBoxResult SelectDevice(Form ownerform, string pureDeviceName)
	{
		MyOscilloscope = new OscilloscopeClass();
		if (!ApriComunicazione())
		{
			ShowErrors(ownerform);
			return MsgBoxResult.No;
		}
		int device_MainIndex_FromDeviceIDInAnyForm = ECTSharedDataClassObj.GetDevice_MainIndex_FromDeviceIDInAnyForm(pureDeviceName);
		// An unknown device returns No without adding an error, so ShowErrors has nothing to show
		// for it.
		if (device_MainIndex_FromDeviceIDInAnyForm < 0)
		{
			return MsgBoxResult.No;
		}
		string device_SPECIFICDEVICE_OR_MAINDEVICE_OR_DEFAULTFORM_FullPath_InFullForm_FromDeviceIDInAnyForm = ECTSharedDataClassObj.GetDevice_SPECIFICDEVICE_OR_MAINDEVICE_OR_DEFAULTFORM_FullPath_InFullForm_FromDeviceIDInAnyForm(pureDeviceName);
		bool analysis = false;
		bool download = false;
		bool restore = false;
		bool online = false;
		string xMLRestoreString = "";
		bool windowspopup_errormessage_disable = false;
		bool errorOccurredJustStop = false;
		DataSet outDEVICE_All_Table_IndexSet = null;
		// Fills outDEVICE_All_Table_IndexSet and the by-reference flags from the
		// multi-device-suffix-free path. When it returns false, the method falls through to the
		// final No, again with no error entry.
		if (ECTSharedDataClassObj.MyRead_DEVICE_MACRO(MyRemoteDeviceManagementInterfaceObj, MyRemotable32AgentInterfaceObj, MyAlterParameter, ref outDEVICE_All_Table_IndexSet, ECTDeviceFunctions.CleanMultiDeviceSuffix(device_SPECIFICDEVICE_OR_MAINDEVICE_OR_DEFAULTFORM_FullPath_InFullForm_FromDeviceIDInAnyForm), ref analysis, ref download, ref restore, ref xMLRestoreString, recordDeviceNameInWindowsRegistryAsDefaultDeviceName: true, ref errorOccurredJustStop, ref online, windowspopup_errormessage_disable, true))
		{
			string device_DeviceKeyWITHMultipleID_FromDeviceIDInAnyForm = ECTSharedDataClassObj.GetDevice_DeviceKeyWITHMultipleID_FromDeviceIDInAnyForm(pureDeviceName);
			string fileNameWithoutExtension = Path.GetFileNameWithoutExtension(ECTSharedDataClassObj.GetDevice_SPECIFICDEVICE_OR_MAINDEVICE_OR_DEFAULTFORM_FullPath_InFullForm_FromDeviceIDInAnyForm(pureDeviceName));
			string device_Description = ECTSharedDataClassObj.GetDevice_Description(device_MainIndex_FromDeviceIDInAnyForm);
			int device_ToEcu_App_ELVENO_Id = ECTSharedDataClassObj.GetDevice_ToEcu_App_ELVENO_Id(device_MainIndex_FromDeviceIDInAnyForm);
			long staticTableAddress = 0L;
			// The read serves as a check that the device answers; staticTableAddress is not used
			// again in this method.
			if (!ectserver.ReadStaticTableAddress(fileNameWithoutExtension, ref staticTableAddress))
			{
				OscilloscopeErrorList.Add(OscilloscopeError.UnableToCommunicateWithTheDevice);
				outDEVICE_All_Table_IndexSet = null;
				return MsgBoxResult.No;
			}
			MyOscilloscope.DeviceBaseName = device_DeviceKeyWITHMultipleID_FromDeviceIDInAnyForm;
			MyOscilloscope.DeviceFullName = fileNameWithoutExtension;
			MyOscilloscope.deviceDescription = device_Description;
			MyOscilloscope.deviceEFIID = device_ToEcu_App_ELVENO_Id;
			// Copy gives MyOscilloscope its own table, separate from the data set that is dropped
			// before returning.
			MyOscilloscope.currentEctDeviceAllChannelTable = outDEVICE_All_Table_IndexSet.Tables["Channels"].Copy();
			string outxml_scaling = "";
			ectserver.GetGainAndOffsetScalingListXML(MyOscilloscope.DeviceFullName, ref outxml_scaling);
			StringReader textReader = new StringReader(outxml_scaling);
			// An empty scaling XML leaves the scaling table null. Otherwise the Scalings table is
			// rebuilt through DefaultView.ToTable into a standalone table.
			if (outxml_scaling != "")
			{
				DataSet dataSet = new DataSet();
				dataSet.ReadXml(textReader);
				DataTable dt = dataSet.Tables["Scalings"];
				MyOscilloscope.currentEctDeviceScalingTable = dt.DefaultView.ToTable();
			}
			else
			{
				MyOscilloscope.currentEctDeviceScalingTable = null;
			}
			// This check must come before ReadOscilloscopeTableAddresses, because that method
			// selects rows from currentEctDeviceOscilloscopeTable.
			if (!outDEVICE_All_Table_IndexSet.Tables.Contains("TabOscilloscope"))
			{
				OscilloscopeErrorList.Add(OscilloscopeError.TheOscilloscopeDatatableIsMissing);
				outDEVICE_All_Table_IndexSet = null;
				return MsgBoxResult.No;
			}
			MyOscilloscope.currentEctDeviceOscilloscopeTable = outDEVICE_All_Table_IndexSet.Tables["TabOscilloscope"].Copy();
			if (!ReadOscilloscopeTableAddresses())
			{
				OscilloscopeErrorList.Add(OscilloscopeError.TheOscilloscopeDatatableHasInvalidFormat);
				outDEVICE_All_Table_IndexSet = null;
				return MsgBoxResult.No;
			}
			// The filter runs on the data set's own Channels table, which holds the same rows as
			// the copy kept in MyOscilloscope.
			if (outDEVICE_All_Table_IndexSet.Tables["Channels"].Select("Oscilloscope = true").Length == 0)
			{
				OscilloscopeErrorList.Add(OscilloscopeError.ThereAreNoChannelsEnabledForTheOscilloscopeFunction);
				outDEVICE_All_Table_IndexSet = null;
				return MsgBoxResult.No;
			}
			if (!ReadOscilloscopeChannels())
			{
				OscilloscopeErrorList.Add(OscilloscopeError.UnableToObtainTheDataRelatingToTheChannelsEnabledForTheOscilloscopeFunction);
				outDEVICE_All_Table_IndexSet = null;
				return MsgBoxResult.No;
			}
			MyOscilloscope.DeviceIsCorrectAndCommunicationIsWorking = true;
			// The device names are stored in the registry and in the application settings only
			// after all checks have passed, so a failed selection changes neither.
			ECTSharedDataClassObj.MemorizzaDeviceBaseInRegistro_WITHMultiDeviceId(device_DeviceKeyWITHMultipleID_FromDeviceIDInAnyForm);
			ECTSharedDataClassObj.MemorizzaDeviceCompletoInRegistro_WITHMultiDeviceId(fileNameWithoutExtension);
			SettingsStaticClass.ApplicationLevelSettingsObj.SetSetting("OscilloscopeConfiguration", "DeviceBaseName", new AppLevelECTSetting(device_DeviceKeyWITHMultipleID_FromDeviceIDInAnyForm));
			SettingsStaticClass.ApplicationLevelSettingsObj.SetSetting("OscilloscopeConfiguration", "DeviceFullName", new AppLevelECTSetting(fileNameWithoutExtension));
			outDEVICE_All_Table_IndexSet = null;
			return MsgBoxResult.Yes;
		}
		outDEVICE_All_Table_IndexSet = null;
		return MsgBoxResult.No;
	}

	/// <summary>
	/// Resolves fifteen control variables and one plain number, MaximumChannelCount, in a fixed
	/// order and stops at the first failure. Fields resolved before the failure keep their values,
	/// and the failed one has its name cleared by the helper.
	/// </summary>
	private static bool ReadOscilloscopeTableAddresses()
	{
		if (!ReadOscilloscopeTableChannel("XA_StartStopAddress", ref MyOscilloscope.XA_StartStopAddress))
		{
			return false;
		}
		if (!ReadOscilloscopeTableChannel("XA_TriggerChannelAddressAddress", ref MyOscilloscope.XA_TriggerChannelAddressAddress))
		{
			return false;
		}
		if (!ReadOscilloscopeTableChannel("XA_TriggerChannelVariableTypeAddress", ref MyOscilloscope.XA_TriggerChannelVariableTypeAddress))
		{
			return false;
		}
		if (!ReadOscilloscopeTableChannel("XA_TriggerTypeAddress", ref MyOscilloscope.XA_TriggerTypeAddress))
		{
			return false;
		}
		if (!ReadOscilloscopeTableChannel("XA_TriggerChannelReferenceValueAddress", ref MyOscilloscope.XA_TriggerChannelReferenceValueAddress))
		{
			return false;
		}
		if (!ReadOscilloscopeTableChannel("XA_PediodAddress", ref MyOscilloscope.XA_PediodAddress))
		{
			return false;
		}
		if (!ReadOscilloscopeTableChannel("XA_PediodMultplierAddress", ref MyOscilloscope.XA_PediodMultplierAddress))
		{
			return false;
		}
		if (!ReadOscilloscopeTableValue("MaximumChannelCount", ref MyOscilloscope.MaximumChannelCount))
		{
			return false;
		}
		if (!ReadOscilloscopeTableChannel("XA_ChannelCountAddress", ref MyOscilloscope.XA_ChannelCountAddress))
		{
			return false;
		}
		if (!ReadOscilloscopeTableChannel("XA_ChannelAddressListAddress", ref MyOscilloscope.XA_ChannelAddressListAddress))
		{
			return false;
		}
		if (!ReadOscilloscopeTableChannel("XA_DataBufferPercentageAddress", ref MyOscilloscope.XA_DataBufferPercentageAddress))
		{
			return false;
		}
		if (!ReadOscilloscopeTableChannel("XA_AfterTriggerEventDataBufferPercentageAddress", ref MyOscilloscope.XA_AfterTriggerEventDataBufferPercentageAddress))
		{
			return false;
		}
		if (!ReadOscilloscopeTableChannel("XA_RecordingStatusAddress", ref MyOscilloscope.XA_RecordingStatusAddress))
		{
			return false;
		}
		if (!ReadOscilloscopeTableChannel("XA_DataAddress", ref MyOscilloscope.XA_DataAddress))
		{
			return false;
		}
		if (!ReadOscilloscopeTableChannel("XA_RecordIndexAddress", ref MyOscilloscope.XA_RecordIndexAddress))
		{
			return false;
		}
		if (!ReadOscilloscopeTableChannel("XA_RecordCountAddress", ref MyOscilloscope.XA_RecordCountAddress))
		{
			return false;
		}
		return true;
	}

	/// <summary>
	/// Sizes OscilloscopeChannels to the number of rows with Oscilloscope = true, then fills it in
	/// row order. An empty selection gives a zero-length array and false. On the first channel
	/// whose attributes cannot be read the loop stops and returns false, leaving the remaining
	/// entries at their defaults.
	/// </summary>
	private static bool ReadOscilloscopeChannels()
	{
		DataRow[] array = MyOscilloscope.currentEctDeviceAllChannelTable.Select("Oscilloscope = true");
		bool result = array.Length != 0;
		Array.Resize(ref MyOscilloscope.OscilloscopeChannels, array.Length);
		int num = 0;
		DataRow[] array2 = array;
		foreach (DataRow dataRow in array2)
		{
			if (num < MyOscilloscope.OscilloscopeChannels.Length)
			{
				OscilloscopeChannel oscilloscopeChannel = default(OscilloscopeChannel);
				// Devices that ReadChannelAttributes resolves by factory name use FactoryName, and
				// the rest use the table address with a star prefix, for example TabAdr 12 gives
				// "*12".
				if (ectserver.DeviceIsElfOriented(MyOscilloscope.DeviceFullName))
				{
					oscilloscopeChannel.name = Convert.ToString(dataRow["FactoryName"]);
				}
				else
				{
					oscilloscopeChannel.name = "*" + Convert.ToString(dataRow["TabAdr"]);
				}
				// The label column is "VarNameL" followed by the trimmed text of
				// Selected_Language.
				oscilloscopeChannel.displayName = Convert.ToString(dataRow["VarNameL" + LanguageAndUIStaticClass.Selected_Language.ToString().Trim()]);
				if (!ectserver.ReadChannelAttributes(MyOscilloscope.DeviceFullName, oscilloscopeChannel.name, ref oscilloscopeChannel.adress, ref oscilloscopeChannel.size, ref oscilloscopeChannel.signedtype, ref oscilloscopeChannel.floattype))
				{
					result = false;
					break;
				}
				MyOscilloscope.OscilloscopeChannels[num++] = oscilloscopeChannel;
			}
		}
		return result;
	}

	/// <summary>
	/// Succeeds only when exactly one row has the given Name. No match or a duplicate sets the
	/// value to 0 and returns false.
	/// </summary>
	private static bool ReadOscilloscopeTableValue(string name, ref int veriableValue)
	{
		bool result;
		DataRow[] array = MyOscilloscope.currentEctDeviceOscilloscopeTable.Select("Name = '" + name + "'");
		if (array.Length == 1)
		{
			veriableValue = Convert.ToInt32(array[0]["value"]);
			result = true;
		}
		else
		{
			veriableValue = 0;
			result = false;
		}
		return result;
	}

	/// <summary>
	/// The value column holds a channel name, which must match exactly one row of the channel table
	/// before its attributes are read. For a device that is not ELF-oriented, a value "*12" becomes
	/// the filter "(TabAdr=12)"; an ELF-oriented device matches on FactoryName. A missing row or a
	/// non-unique match clears the name, but a failed attribute read keeps it.
	/// </summary>
	private static bool ReadOscilloscopeTableChannel(string name, ref OscilloscopeChannel oscilloscopeChannel)
	{
		bool result = false;
		DataRow[] array = MyOscilloscope.currentEctDeviceOscilloscopeTable.Select("Name = '" + name + "'");
		if (array.Length == 1)
		{
			oscilloscopeChannel.name = Convert.ToString(array[0]["value"]);
			string filterExpression = ((!ectserver.DeviceIsElfOriented(MyOscilloscope.DeviceFullName)) ? ("(TabAdr=" + oscilloscopeChannel.name.Replace("*", "") + ")") : ("(FactoryName = '" + oscilloscopeChannel.name + "')"));
			if (MyOscilloscope.currentEctDeviceAllChannelTable.Select(filterExpression).Length == 1)
			{
				if (ectserver.ReadChannelAttributes(MyOscilloscope.DeviceFullName, oscilloscopeChannel.name, ref oscilloscopeChannel.adress, ref oscilloscopeChannel.size, ref oscilloscopeChannel.signedtype, ref oscilloscopeChannel.floattype))
				{
					result = true;
				}
				else
				{
					result = false;
				}
			}
			else
			{
				oscilloscopeChannel.name = "";
				return false;
			}
		}
		else
		{
			oscilloscopeChannel.name = "";
			result = false;
		}
		return result;
	}

	/// <summary>
	/// Returns null when the XML holds no table with that name; the returned table still belongs to
	/// the parsed DataSet.
	/// </summary>
	public static DataTable DataTableFromXMLString(string xmlData, string tablename)
	{
		StringReader textReader = new StringReader(xmlData);
		DataSet dataSet = new DataSet();
		dataSet.ReadXml(textReader);
		if (dataSet.Tables.Contains(tablename))
		{
			return dataSet.Tables[tablename];
		}
		return null;
	}

	/// <summary>
	/// Decodes Base64 to UTF-8 text, for example "aGk=" gives "hi". Input that is not valid Base64
	/// is logged and returned unchanged.
	/// </summary>
	public static string FromBase64(string Base64)
	{
		string result = Base64;
		try
		{
			byte[] bytes = Convert.FromBase64String(Base64);
			result = Encoding.UTF8.GetString(bytes);
		}
		catch (Exception ex)
		{
			CommonModuleAC.SuperDebugPrint(ex.Message);
		}
		return result;
	}

	/// <summary>
	/// Encodes the UTF-8 bytes, for example "hi" gives "aGk="; a failed conversion is logged and
	/// yields an empty string.
	/// </summary>
	public static string ToBase64(string plainText)
	{
		byte[] bytes = Encoding.UTF8.GetBytes(plainText);
		string result = "";
		try
		{
			result = Convert.ToBase64String(bytes);
		}
		catch (Exception ex)
		{
			CommonModuleAC.SuperDebugPrint(ex.Message);
		}
		return result;
	}

	/// <summary>
	/// Maps true to "V" and false to "X".
	/// </summary>
	public static string CheckSymbol(bool parameter)
	{
		if (parameter)
		{
			return "V";
		}
		return "X";
	}

	/// <summary>
	/// Shows one message box per list entry, in list order, with a message number picked per error.
	/// Only UnableToFindAddressChannel passes an argument.
	/// </summary>
	public static void ShowErrors(Form ownerform)
	{
		string[] array = new string[0];
		foreach (OscilloscopeError oscilloscopeError in OscilloscopeErrorList)
		{
			switch (oscilloscopeError)
			{
			case OscilloscopeError.UnableToCommunicateWithTheDevice:
				LanguageAndUIStaticClass.Filtered_Gestione_MsgBox(ownerform, MsgBoxStyle.OkOnly, 80, array);
				break;
			case OscilloscopeError.TheOscilloscopeDatatableIsMissing:
				LanguageAndUIStaticClass.Filtered_Gestione_MsgBox(ownerform, MsgBoxStyle.OkOnly, 81, array);
				break;
			case OscilloscopeError.ThereAreNoChannelsEnabledForTheOscilloscopeFunction:
				LanguageAndUIStaticClass.Filtered_Gestione_MsgBox(ownerform, MsgBoxStyle.OkOnly, 82, array);
				break;
			case OscilloscopeError.TheOscilloscopeDatatableHasInvalidFormat:
				LanguageAndUIStaticClass.Filtered_Gestione_MsgBox(ownerform, MsgBoxStyle.OkOnly, 83, array);
				break;
			case OscilloscopeError.UnableToObtainTheDataRelatingToTheChannelsEnabledForTheOscilloscopeFunction:
				LanguageAndUIStaticClass.Filtered_Gestione_MsgBox(ownerform, MsgBoxStyle.OkOnly, 84, array);
				break;
			case OscilloscopeError.InvalidTriggerChannelValue:
				LanguageAndUIStaticClass.Filtered_Gestione_MsgBox(ownerform, MsgBoxStyle.OkOnly, 85, array);
				break;
			case OscilloscopeError.UnableToFindTriggerChannelScaling:
				LanguageAndUIStaticClass.Filtered_Gestione_MsgBox(ownerform, MsgBoxStyle.OkOnly, 86, array);
				break;
			case OscilloscopeError.UnableToFindAddressChannel:
			{
				// The channel address list name is shown with its first index made generic, for
				// example "List[0]" becomes "List[X]".
				string item = MyOscilloscope.XA_ChannelAddressListAddress.name.Replace("[0]", "[X]");
				Array.Resize(ref array, 1);
				array[0] = item;
				LanguageAndUIStaticClass.Filtered_Gestione_MsgBox(ownerform, MsgBoxStyle.OkOnly, 87, array);
				break;
			}
			case OscilloscopeError.UnableToConnectToCommunicationServer:
				LanguageAndUIStaticClass.Filtered_Gestione_MsgBox(ownerform, MsgBoxStyle.OkOnly, 90, array);
				break;
			case OscilloscopeError.UnableToFindSuitableTriggerChannelReferenceValue:
				LanguageAndUIStaticClass.Filtered_Gestione_MsgBox(ownerform, MsgBoxStyle.OkOnly, 91, array);
				break;
			}
		}
	}

	/// <summary>
	/// Each of the five attributes is read only when exactly one is present, and it stays empty
	/// otherwise. The version string goes into the last-update slot, and the company goes into the
	/// help slot. The dialog is modal to OscilloscopeLauncher.Program.MainForm.
	/// </summary>
	public static void AboutCode(Assembly asm)
	{
		string img_path = "";
		string statusTitle = "";
		string statusHelp = "";
		string statusCopyright = "";
		string statusDescription = "";
		string statusProduct = "";
		string lastUpdate = asm.GetName().Version.ToString();
		object[] customAttributes = asm.GetCustomAttributes(typeof(AssemblyTitleAttribute), inherit: false);
		if (customAttributes.Length == 1)
		{
			statusTitle = ((AssemblyTitleAttribute)customAttributes[0]).Title;
		}
		customAttributes = asm.GetCustomAttributes(typeof(AssemblyCompanyAttribute), inherit: false);
		if (customAttributes.Length == 1)
		{
			statusHelp = ((AssemblyCompanyAttribute)customAttributes[0]).Company;
		}
		customAttributes = asm.GetCustomAttributes(typeof(AssemblyCopyrightAttribute), inherit: false);
		if (customAttributes.Length == 1)
		{
			statusCopyright = ((AssemblyCopyrightAttribute)customAttributes[0]).Copyright;
		}
		customAttributes = asm.GetCustomAttributes(typeof(AssemblyDescriptionAttribute), inherit: false);
		if (customAttributes.Length == 1)
		{
			statusDescription = ((AssemblyDescriptionAttribute)customAttributes[0]).Description;
		}
		customAttributes = asm.GetCustomAttributes(typeof(AssemblyProductAttribute), inherit: false);
		if (customAttributes.Length == 1)
		{
			statusProduct = ((AssemblyProductAttribute)customAttributes[0]).Product;
		}
		new AboutBox(img_path, statusTitle, lastUpdate, statusHelp, statusCopyright, statusDescription, statusProduct, true).ShowDialog(OscilloscopeLauncher.Program.MainForm);
	}

	/// <summary>
	/// Writes two lowercase hex digits per byte, so { 0x0A, 0xFF } gives "0aff"; an empty array
	/// gives an empty string.
	/// </summary>
	internal static string BytesToHex(byte[] byteArray)
	{
		StringBuilder stringBuilder = new StringBuilder(byteArray.Length * 2);
		foreach (byte b in byteArray)
		{
			stringBuilder.AppendFormat("{0:x2}", b);
		}
		return stringBuilder.ToString();
	}
}
