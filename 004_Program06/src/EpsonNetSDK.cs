using System;
using System.Linq;
using System.Runtime.InteropServices;
using System.Diagnostics;
using System.IO;

/// <summary>
/// P/Invoke declarations, constants and marshaled structures for the printer maker's network SDK.
/// Every entry point loads the DLL from a fixed absolute path, so the SDK must be installed there
/// or the first call throws DllNotFoundException.
/// </summary>
internal class EpsonNetSDK{
	
	#region Constant definitions
	/// <summary>
	/// Success is zero and every failure is a distinct negative value, so callers compare against
	/// ERR_BASE rather than testing the sign.
	/// </summary>
	public const int ERR_BASE			= 0;				// normal end
	public const int ERR_PARAMETER		= (-1);				// input parameter error
	public const int ERR_INITIALIZE		= (-2);				// initialization failed
	public const int ERR_NOTSUPPORT		= (-3);				// unsupported
	public const int ERR_PRINTER		= (-4);				// printer error
	public const int ERR_NOTFOUND		= (-5);				// Printer is not found
	public const int ERR_BUFFERSIZE		= (-6);				// buffer size is insufficient
	public const int ERR_TEMPORARY		= (-7);				// temporary error
	public const int ERR_COMMUNICATION	= (-8);				// communication failure
	public const int ERR_INVALIDDATA	= (-9);				// invalid data
	public const int ERR_CHANNEL		= (-10);			// channel error
	public const int ERR_HANDLE			= (-11);			// invalid handle
	public const int ERR_BUSY			= (-12);			// NetSDK is busy
	public const int ERR_LOADDLL		= (-13);			// failed dynamic linking
	public const int ERR_DEVICEID		= (-14);			// The device number could not be determined.
	public const int ERR_PRNHANDLE		= (-15);			// printer handle has not been updated
	public const int ERR_PORT			= (-16);			// I / F has no support
	public const int ERR_TIMEOUT		= (-17);			// Timeout occurred
	public const int ERR_JOB1			= (-18);			// JOB 1 error
	public const int ERR_JOB2			= (-19);			// JOB 2 error
	public const int ERR_JOB3			= (-20);			// JOB 3 error
	public const int ERR_INVALIDHANDLE	= (-21);			// Invalid handle
	public const int ERR_USERCANCEL		= (-22);			// The user canceled
	public const int ERR_THREADSTART	= (-23);			// Thread start error
	public const int ERR_TRAPRESOURCE	= (-24);			// Insufficient number of handles that can be registered by SNMP Trap
	public const int ERR_SERVICE		= (-25);			// Service start / stop error
	public const int ERR_JOBNOTSUPPORT	= (-26);			// Job notification not supported
	public const int ERR_TRAPNOTSUPPORT	= (-27);			// SNMP Trap not supported
	public const int ERR_SETTRAP		= (-28);			// Trap management table setting error
	public const int ERR_NOTRAPDATA		= (-29);			// SNMP Trap information confirmation error
	public const int ERR_GSTNOTSUPPORT	= (-30);			// Printer status notification function not supported
	public const int ERR_OTHER			= (-31);			// Other error

	/// <summary>
	/// Selects how PrnPath in ENSOpenCommunication and ENSGetDeviceID is interpreted; the form uses
	/// TYPE_PRINTER with a printer name.
	/// </summary>
	public const int TYPE_PORT			= 0;				// I / F communication
	public const int TYPE_PRINTER		= 1;				// Printer Name Communication
	public const int TYPE_IPX			= 2;				// I / F (IPX) communication

	/// <summary>
	/// These values overlap those of TYPE_PORT and TYPE_PRINTER, so they must not be passed where a
	/// path type is expected.
	/// </summary>
	public const int TYPE_EJL			= 0;				// Channel type (EJL command)
	public const int TYPE_REMOTE		= 1;				// Channel type (remote mode)
	public const int TYPE_UNKNOWN		= 100;				// Channel type (other)

	public const int OPT_NOCOMMAND			= 0;			// No command (fixed)
	public const int OPT_COMMUNITYNAME		= 5;			// SNMP community name

	/// <summary>
	/// Notification messages sit in the application message range, for example WM_ENSMSG is 0x8000
	/// + 410 = 0x819A.
	/// </summary>
	public const int WM_APP						= 0x8000;   // For Windows message
	public const int WM_ENSMSG					= (WM_APP + 410);
	public const int WM_GETJOBINFO				= (WM_APP + 411);
	public const int WM_JOBSTATUSNOTICE			= (WM_APP + 412); 
	public const int WM_PRINTERALERTNOTICE		= (WM_APP + 413);
									
	/// <summary>
	/// Job state values have a gap, with JOBSTATE_UNKNOWN at 99, so they cannot be treated as a
	/// contiguous range.
	/// </summary>
	public const int JOBSTATE_PRINTING			= 1;
	public const int JOBSTATE_COMPLETED			= 2;
	public const int JOBSTATE_CANCELED			= 3;
	public const int JOBSTATE_UNKNOWN			= 99;
									
	public const int NTCTYPE_JOBSTATUS			= 0;
	public const int NTCTYPE_PRINTERALERT		= 1;
									
	public const int NTCCMD_START				= 0;
	public const int NTCCMD_END					= 1;

	/// <summary>
	/// These match the AlertLevel field of PRNALERTNOTICEDATA01.
	/// </summary>
	public const int ALERTLV_ERROR				= 1;
	public const int ALERTLV_WARNING			= 2;

	public const int NTCMETHOD_WINMSG			= 0;
									
	/// <summary>
	/// Alert codes are grouped by hundreds per subsystem, for example 8xx for input trays, 9xx for
	/// output trays and 11xx for markers.
	/// </summary>
	public const int ALCD_OTHER					= 1;
	public const int ALCD_UNKNOWN				= 2;
	public const int ALCD_COVEROPEN				= 3;
	public const int ALCD_COVERCLOSED			= 4;
	public const int ALCD_INTERLOCKOPEN			= 5;
	public const int ALCD_INTERLOCKCLOSED		= 6;
	public const int ALCD_CONFIGURATIONCHANGE	= 7;
	public const int ALCD_JAM					= 8;
	public const int ALCD_DOOROPEN				= 501;
	public const int ALCD_DOORCLOSED			= 502;
	public const int ALCD_POWERUP				= 503;
	public const int ALCD_POWERDOWN				= 504;
	public const int ALCD_INPUTMEDIATRAYMISSING	= 801;
	public const int ALCD_INPUTMEDIASIZECHANGE	= 802;
	public const int ALCD_INPUTMEDIAWEIGHTCHANGE = 803;
	public const int ALCD_INPUTMEDIATYPECHANGE	= 804;
	public const int ALCD_INPUTMEDIACOLORCHANGE	= 805;
	public const int ALCD_INPUTFORMPARTSCHANGE	= 806;
	public const int ALCD_INPUTMEDIASUPPLYLOW	= 807;
	public const int ALCD_INPUTMEDIASUPPYEMPTY	= 808;
	public const int ALCD_OUTPUTMEDIATRAYMISSING = 901;
	public const int ALCD_OUTPUTMEDIATRAYALMOSTFULL = 902;
	public const int ALCD_OUTPUTMEDIATRAYFULL	= 903;
	public const int ALCD_MARKERFUSERUNDERTEMPERATURE = 1001;
	public const int ALCD_MARKERFUSEROVERTEMPERATURE = 1002;
	public const int ALCD_MARKERTONERENPTY		= 1101;  
	public const int ALCD_MARKERINKEMPTY		= 1102; 
	public const int ALCD_MARKERPRINTRIBBONEMPTY= 1103; 
	public const int ALCD_MARKERTONERALMOSTEMPTY= 1104; 
	public const int ALCD_MARKERINKALMOSTEMPTY  = 1105;  
	public const int ALCD_MARKERPRINTRIBBONALMOSTEMPTY      = 1106; 
	public const int ALCD_MARKERWASTETONERRECEPTACLEALMOSTFULL = 1107;
	public const int ALCD_MARKERWASTEINKRECEPTACLEALMOSTFULL = 1108;
	public const int ALCD_MARKERWASTETONERRECEPTACLEFULL	= 1109;
	public const int ALCD_MARKERWASTEINKRECEPTACLEFULL		= 1110;
	public const int ALCD_MARKEROPCLIFEALMOSTOVER			= 1111;
	public const int ALCD_MARKEROPCLIFEOVER				= 1112;
	public const int ALCD_MARKERDEVELOPERALMOSTEMPTY      = 1113;
	public const int ALCD_MARKERDEVELOPEREMPTY			= 1114;
	public const int ALCD_MEDIAPATHMEDIATRAYMISSING		= 1301;
	public const int ALCD_MEDIAPATHMEDIATRAYALMOSTFULL	= 1302;
	public const int ALCD_MEDIAPATHMEDIATRAYFULL		= 1303; 
	public const int ALCD_INTERPRETERMEMORYINCREASE		= 1501;   
	public const int ALCD_INTERPRETERMEMORYDECREASE		= 1502;   
	public const int ALCD_INTERPRETERCARTRIDGEADDED		= 1503;   
	public const int ALCD_INTERPRETERCARTRIDGEDELETED	= 1504;   
	public const int ALCD_INTERPRETERRESOURCEADDED		= 1505;   
	public const int ALCD_INTERPRETERRESOURCEDELETED	= 1506;    
	public const int ALCD_INTERPRETERRESOURCEUNAVAILABLE= 1507;     

	/// <summary>
	/// This private constant is never read in this class.
	/// </summary>
	private const int LENGTH					= 256;
	#endregion
  
	#region External API declaration


	/// <summary>
	/// NetSDK initialization.
	/// </summary>
	/// <returns>Return value type: int;-> ERR_BASE(Normal end)</returns>
	[DllImport ( "C:\\Program Files\\EpsonNet\\EpsonNetSDK\\EpsonNetSDK.dll", 
			 EntryPoint =	"ENSInitialize", 
			 ExactSpelling = true,
			 SetLastError = true,
			 CallingConvention = CallingConvention.StdCall
			 )]  
	public static extern int ENSInitialize();



	/// <summary>
	/// NetSDK release
	/// </summary>
	/// <returns>Return value type: int;-> ERR_BASE(Normal end)</returns>
	[DllImport ( "C:\\Program Files\\EpsonNet\\EpsonNetSDK\\EpsonNetSDK.dll", 
			 	EntryPoint =	"ENSRelease", 
			 	ExactSpelling = true,
			 	SetLastError = true,
			 	CallingConvention = CallingConvention.StdCall
			  )]
	public static extern int ENSRelease();



	/// <summary>
	/// Get the device ID of the target printer
	/// </summary>
	/// <param name="PathType">Communication path type: input
	/// TYPE_PORT(I/F communication);
	/// TYPE_PRINTER(Printer name communication);
	/// TYPE_IPX(I/F(IPX) communication);
	/// </param>
	/// <param name="PrnPath">Printer name: input</param>
	/// <param name="IdBuff">device ID structure pointer (information is set on a printer basis): Output.</param>
	/// <param name="BuffLen">IdBuff buffer length (to be changed to actual length)[Input/output]</param>
	/// <param name="StructVersion">IdBuff version information: input -----> Specific value only When this passed is "INPUT" ,it returns you the current value and when you enter these "PRN_01" or "PRN_02" it returns the related value" </param>
	/// <returns>Return value type: int
	///-ERR_BASE(Normal),
	///-ERR_PARAMETER(parameter error),
	///-ERR_COMMUNICATION(communication failure),
	///-ERR_NOTFOUND(Could not find the printer),
	///-ERR_NOTSUPPORT(Not supported),
	///-ERR_BUFFERSIZE(buffer size is insufficient),
	///-< Other error
	/// </returns>
	[DllImport ( "C:\\Program Files\\EpsonNet\\EpsonNetSDK\\EpsonNetSDK.dll", 
			 EntryPoint =	"ENSGetDeviceID", 
			 ExactSpelling = true,
			 SetLastError = true,
			 CallingConvention = CallingConvention.StdCall
			  )]
	public static extern int ENSGetDeviceID(int PathType, 
											string PrnPath, 
											IntPtr IdBuff, 
											out int BuffLen, 
											int StructVersion
											);


	/// <summary>
	/// Open a communication channel.
	/// </summary>
	/// <param name="PathType">Communication path type: int</param>
	/// <param name="PrnPath">Printer name: string</param>
	/// <param name="IdBuff">IdBuff: A structure (specify NULL if there is not)</param>
	/// <param name="PrnHandle">printer handle: Out</param>
	/// <returns>Return value type: int
	///-ERR_BASE(Normal),
	///-ERR_PARAMETER(parameter error),
	///-ERR_COMMUNICATION(communication failure),
	///-ERR_NOTFOUND(Could not find the printer),
	///-ERR_NOTSUPPORT(Not supported),
	///-ERR_CHANNEL(Failed to get the device ID),
	///-ERR_PRNHANDLE(Failed to acquire the handle),
	///-ERR_OTHER(Other errors),
	/// </returns>
	[DllImport ( "C:\\Program Files\\EpsonNet\\EpsonNetSDK\\EpsonNetSDK.dll", 
			 EntryPoint =	"ENSOpenCommunication", 
			 ExactSpelling = true,
			 SetLastError = true,
			 CallingConvention = CallingConvention.StdCall
			 )]
	public static extern int ENSOpenCommunication(int	PathType, 
												string	PrnPath,
												IntPtr	IdBuff, 
												out IntPtr	PrnHandle
												);

	/// <summary>
	/// Communication Channel Termination
	/// </summary>
	/// <param name="PrnHandle">printer handle</param>
	/// <returns>Return value type: int-> ERR_BASE(normal end)</returns>
	[DllImport ( "C:\\Program Files\\EpsonNet\\EpsonNetSDK\\EpsonNetSDK.dll", 
			 EntryPoint =	"ENSCloseCommunication", 
			 ExactSpelling = true,
			 SetLastError = true,
			 CallingConvention = CallingConvention.StdCall
			 )]
	public static extern int ENSCloseCommunication( IntPtr PrnHandle );



	/// <summary>
	/// Acquire printer status information
	/// </summary>
	/// <param name="PrnHandle">printer handle: int</param>
	/// <param name="Command">Command name: string</param>
	///"PRN_STATUS" Get current status
	///"CUST_OPTIONS" Get custom options
	///"PRN_INFO" Get printer information
	///"PRN_STRINGINFO" Get printer text information
	///"PRN_DETAILED_INFO" Get detailed printer information
	///"SPECIFIED_INFO" Acquisition of specified information
	/// <param name="GetParm">Acquisition information ID: string</param>
	/// <param name="GetBuff">Structure for retrieving acquired information: Stores the acquired value
	///-When Command: PRN_STATUS We specify the structure of the option hereafter
	///-When Command: CUST_OPTIONS
	///-When Command: PRN_INFO 
	///-If Command: PRN_STRINGINFO
	///-If the command is : PRN_DETAILED_INFO
	/// </param>
	/// <param name="BuffLen">Size: int</param>
	/// <returns>Return value type: int
	///-ERR_BASE(Normal),
	///-ERR_PARAMETER(parameter error),
	///-ERR_BUFFERSIZE(buffer size is insufficient),
	///-ERR_PRNHANDLE(Failed to acquire the handle),
	///-ERR_OTHER(other error)
	/// </returns>
	[DllImport("C:\\Program Files\\EpsonNet\\EpsonNetSDK\\EpsonNetSDK.dll",
		EntryPoint = "ENSGetInformation",
		ExactSpelling = true,
		SetLastError = true,
		CallingConvention = CallingConvention.StdCall
	)]
	public static extern int ENSGetInformation(IntPtr PrnHandle,
												string Command,
												string GetParm,
												IntPtr GetBuff,
												out int BuffLen
												); 

	/// <summary>
	/// The same call with GetParm as a pointer: to an ANSI string, or to a SPECIFIEDINFOOPTION
	/// for "SPECIFIED_INFO".
	/// </summary>
	[DllImport("C:\\Program Files\\EpsonNet\\EpsonNetSDK\\EpsonNetSDK.dll", EntryPoint = "ENSGetInformation", ExactSpelling = true, SetLastError = true, CallingConvention = CallingConvention.StdCall)]
	public static extern int ENSGetInformation(IntPtr PrnHandle, string Command, IntPtr GetParm, IntPtr GetBuff, out int BuffLen);


	/// <summary>
	/// Start device detection
	/// </summary>
	/// <param name="ProtocolType">Protocol type: "PORT"(I/F),"SNMPv1","PRINTER"(printer name)</param>
	/// <param name="DiscoveryKey">String to use for detection: You can specify% suffix</param>
	/// <param name="DiscoveryType">Detection method:Specify combination of "DISCOVERY_DETAILS".</param>
	/// <param name="OptionCommand">Detection option command Specify the detection option argument for OptionData</param>
	/// <param name="OptionData">Detection option argument Pointer to detection option data determined by the parameter</param>
	/// <param name="ResultLength">Device information buffer length Pointer to output the length (bytes) of device information to be redetected</param>
	/// <returns>
	/// >0: Detection handle
	/// ERR_BASE(Normal), 
	/// ERR_PARAMETER(parameter error)
	/// ERR_NOTSUPPORT(Unsupported),
	/// ERR_CHANNEL(Failed to acquire device ID),
	/// ERR_PORT(I/F not supported),
	/// ERR_OTHER(other error),
	/// </returns>
	[DllImport ( "C:\\Program Files\\EpsonNet\\EpsonNetSDK\\EpsonNetSDK.dll", EntryPoint = "ENSStartDiscovery", ExactSpelling = true, SetLastError = true, CallingConvention = CallingConvention.StdCall )]
	public static extern int ENSStartDiscovery( 
		string ProtocolType,
		string DiscoveryKey,
		int DiscoveryType,
		int OptionCommand,
		IntPtr OptionData,
		out IntPtr ResultLength
		);

	/// <summary>
	/// Device detection
	/// </summary>
	/// <param name="DiscoveryHandle"> Detection handle</param>
	/// <param name="TimeOut">Timeout period (milliseconds): This function will search for the specified timeout period from the beginning.</param>
	/// <param name="DeviceType">Detected device type：
	/// TYPE_PRINTER(printer)
	/// TYPE_SCANNER(scanner)
	/// TYPE_UNKNOWN(Others)
	/// </param>
	/// <param name="ResultBuffer">Device information buffer: stores structural data^when you specify a value null,returns the related structural data size.</param>
	/// <returns>
	/// >0: Size of device information (number of bytes)
	/// ERR_BASE(Normal end)
	/// OK_DISCOVERY_SUCCEED(Device found within time-out period)
	/// ERR_PARAMETER(parameter error)
	/// ERR_TIMEOUT(Timeout occurred. Search failed.)
	/// ERR_BUFFERSIZE(buffer size is insufficient)
	/// ERR_INVALIDHANDLE(Invalid handle),
	/// </returns>
	[DllImport ( "C:\\Program Files\\EpsonNet\\EpsonNetSDK\\EpsonNetSDK.dll", EntryPoint = "ENSGetDiscoveryResult", ExactSpelling = true, SetLastError = true, CallingConvention = CallingConvention.StdCall )]
	public static extern int ENSGetDiscoveryResult(
		int DiscoveryHandle,
		uint TimeOut,
		out uint DeviceType,
		byte[] ResultBuffer
		);

	/// <summary>
	/// The same call with the timeout as a signed value: -1 waits without limit.
	/// </summary>
	[DllImport ( "C:\\Program Files\\EpsonNet\\EpsonNetSDK\\EpsonNetSDK.dll", EntryPoint = "ENSGetDiscoveryResult", ExactSpelling = true, SetLastError = true, CallingConvention = CallingConvention.StdCall )]
	public static extern int ENSGetDiscoveryResult(int DiscoveryHandle, int TimeOut, out uint DeviceType, byte[] ResultBuffer);
	
	/// <summary>
	/// Search termination
	/// </summary>
	/// <param name="DiscoveryHandle">Detection handle</param>
	/// <returns>ERR_BASE(normal)</returns>
	[DllImport ( "C:\\Program Files\\EpsonNet\\EpsonNetSDK\\EpsonNetSDK.dll", EntryPoint = "ENSTerminateDiscovery", ExactSpelling = true, SetLastError = true, CallingConvention = CallingConvention.StdCall )]
	public static extern int ENSTerminateDiscovery(
		int DiscoveryHandle
		);

	/// <summary>
	/// Register for notification setting to get various information of the printer from the printer on your PC on an event basis
	/// </summary>
	/// <param name="PrnHandle">Printer handle: int</param>
	/// <param name="NtcType">Type of notification: int</param>
	/// <param name="Command">command to register notification: int
	/// NTCCMD_START(Start)
	/// NTCCMD_END(End)
	/// </param>
	/// <param name="NtcCondition">Notification condition: int</param>
	/// <param name="NtcMethod">Notification method：int
	/// NTCMETHOD_WINMSG(Notification by sending and receiving Windows messages)
	/// </param>
	/// <param name="NtcRcvParm">Notification receiving parameter lParam When NtcMethod is NTCMTHOD_WINMSG: (IntPtr)DialogHwnd</param>
	/// <returns>
	/// ERR_BASE(Normal),
	/// ERR_PARAMETER(parameter error),
	/// ERR_BUFFERSIZE(buffer size is insufficient),
	/// ERR_PRNHANDLE(Failed to acquire the handle),
	/// ERR_DEVICEID(Failed to acquire the device ID),
	/// ERR_NOTSUPPORT(Not supported),
	/// ERR_OTHER(other error)
	/// </returns>
	[DllImport ( "C:\\Program Files\\EpsonNet\\EpsonNetSDK\\EpsonNetSDK.dll", EntryPoint = "ENSSetNotification", ExactSpelling = true, SetLastError = true, CallingConvention = CallingConvention.StdCall )]
	public static extern int ENSSetNotification(
		IntPtr PrnHandle,
		int NtcType,
		int Command,
		out int NtcCondition,
		int NtcMethod,
		IntPtr NtcRcvParm
		);


	/// <summary>
	/// Get notification data
	/// </summary>
	/// <param name="PrnHandle">Printer handle: int</param>
	/// <param name="NtcType">Notification type: int</param>
	/// <param name="NoticeData">Notification data buffer: Stores structural data (^when set the value to null ,returns the related structural data size.^)</param>
	/// <param name="NoticeDataLen">Notification data buffer size: Returns the buffer size</param>
	/// <param name="StructVersion">Notification data buffer size: Passes the version information of the notification data buffer as it is except in the case of empty notification. When this is passed """INPUT""" it returns you the current value. </param>
	/// <returns>
	/// ERR_BASE(Normal),
	/// ERR_PARAMETER(parameter error),
	/// ERR_BUFFERSIZE(buffer size is insufficient),
	/// ERR_PRNHANDLE(Failed to acquire the handle),
	/// ERR_DEVICEID(Failed to acquire the device ID),
	/// ERR_NOTSUPPORT(Not supported),
	/// ERR_OTHER(other error)
	/// </returns>
	[DllImport ( "C:\\Program Files\\EpsonNet\\EpsonNetSDK\\EpsonNetSDK.dll", EntryPoint = "ENSGetNoticeData", ExactSpelling = true, SetLastError = true, CallingConvention = CallingConvention.StdCall )]
	public static extern int ENSGetNoticeData(
			IntPtr PrnHandle,
			int NtcType,
			IntPtr NoticeData,
			out int NoticeDataLen,
			int StructVersion
		);



	#endregion

	#region EpsonNetSDK

	#region Structure definition
	// ------------------------.
	// The version structure of STATUS (for common use)
	// ------------------------.
	public struct STATUSVERSION {
		/// <summary>
		/// These two 16-bit fields give the version a size of 4 bytes with no padding.
		/// </summary>
		public Int16 MajorVersion;	// Major Version
		public Int16 MinerVersion;	// Minor version
	};

	// ------------------------.
	// STATUS Header Structure (Common)
	// ------------------------.
	public struct STATUSHEADER {
		/// <summary>
		/// Size is the first field, so a header written at the start of a buffer lines up with
		/// StatusSize in INKSIDMSTATUS_02.
		/// </summary>
		public Int32			Size;	// Size of the entire structure
		public STATUSVERSION	Version;  // Version structure
	};

	// ------------------
	// PAPERPATHINFO structure (Paper path information)
	// ------------------
	public struct PAPERPATHINFO {
		public byte	Type;	// Paper path type
		public byte	Path;	// Paper path number
	};

	// ------------------
	// CARTRIDGEANDINKINFO Structure (Cartridge and Ink Information)
	// ------------------
	public struct CARTRIDGEANDINKINFO{
		/// <summary>
		/// The int that follows the byte CartridgeType gets 3 padding bytes under sequential
		/// layout, making each element 12 bytes instead of 7.
		/// </summary>
		public byte CartridgeType;   //Cartridge Type
		public int ColorType;        //Color Classification
		public byte InkRest;         //Ink remaining amount
		public byte InkDimension;    //Ink Remaining Measurement
	};

	// --------------------.
	// TRAYFIELDINFO structure (tray type information)
	// --------------------.
	public struct TRAYFIELDINFO{
		public byte FieldType;	// Tray type
		public byte Position;	// Tray slot number
	};

	// --------------------.
	// PAPERTRAYINFO structure (tray information)
	// --------------------.
	public struct PAPERTRAYINFO{
		/// <summary>
		/// Each element is 4 bytes, and the nested TRAYFIELDINFO adds 2 of them.
		/// </summary>
		public byte TrayType;	// Pallet mode continuation flag and input / output destination are set.
		public byte TrayVolume;	// Remaining tray quantity
		public TRAYFIELDINFO TrayField;	// TRAYFIELDINFO structure
	};

	// ------------------------.
	// HEATERTEMPERATUREINFO Structure (heater temperature information)
	// ------------------------.
	public struct HEATERTEMPERATUREINFO{
		public byte TemperatureUnit;			// temperature unit
		public byte TemperatureSetForPreHeater;	// Pre-heater setting
		public byte PreHeaterTemperature;		// Pre-heater temperature
		public byte PreHeaterInfo;				// Pre-heater status
		public byte TemperatureSetForPlatenHeater; // Platen heater setting
		public byte PlatenHeaterTemperature;	// Platen heater temperature
		public byte PlatenHeaterInfo;			// Platen Heater Status
		public byte TemperatureSetForAfterHeater; // After heater setting
		public byte AfterHeaterTemperature;		// Afterheat temperature
		public byte AfterHeaterInfo;			// Afterheater status
	};

	// ------------------------.
	// JOBNAMEINFO structure (print job name information)
	// ------------------------.
	public struct JOBNAMEINFO{
		/// <summary>
		/// The array is 64 chars, and the default charset for a struct without CharSet is Ansi, so
		/// it takes 64 bytes unmanaged.
		/// </summary>
		public int	JobID;	// Print job ID
		[MarshalAs(UnmanagedType.ByValArray,SizeConst=64)]
		public char[] Jobname;	// Print Jobname
	};

	// --------------------------.
	// CHARASTATUSINFO01 Structure (Character Status Information Version 01)
	// --------------------------.
	public struct CHARASTATUSINFO01{
		/// <summary>
		/// The Int32 after this byte forces 3 padding bytes, so field offsets differ from a packed
		/// layout.
		/// </summary>
		public byte		Version;			// status information version
		public Int32	StartDate;			// Counter start date (number of seconds that have elapsed since January 1, 1970)
		public Int32	TotalPrintedLine;	// Total print volume
		public Int16	TotalTime;			// Total operating time (min)
		public Int16	CSFBin1PaperSize;	// CSF Bin 1 Paper Size
		public Int16	CSFBin2PaperSize;	// CSF Bin 2 Paper Size
		public Int16	CSFBin3PaperSize;	// CSF Bin 3 paper width
		public Int16	SeriesPaperWidth;	// Series paper width
	};

	// --------------------------.
	// CHARASTATUSINFO02 structure (character status information version 02)
	// --------------------------.
	public struct CHARASTATUSINFO02{
		public byte		Version;				// status information version
		public Int32	StartDate;				// Counter start date (number of seconds since January 1, 1970)
		public Int32	TotalPrintedLine;		// Total print volume
		public Int16	TotalTime;				// Total operating time (min)
		public Int16	ChangeRibonLine;		// Number of lines printed before the last ribbon change
	};

	// --------------------------.
	// CHARASTATUSINFO03 Structure (Character Status Information Version 03)
	// --------------------------.
	public struct CHARASTATUSINFO03{
		/// <summary>
		/// Alternating byte and Int16 fields add padding, and the struct's total size is rounded up
		/// to a multiple of 2.
		/// </summary>
		public byte		Version;				// status information version
		public Int16	CSFBin1PaperSize;		// CSF BIN1 paper width
		public byte		CSFBin1PaperType;		// CSF BIN1 paper type
		public byte		CSFBin1PaperRest;		// CSF BIN1 paper remaining amount
		public Int16	CSFBin2PaperSize;		// CSF BIN2 paper width
		public byte		CSFBin2PaperType;		// CSF BIN2 paper type
		public byte		CSFBin2PaperRest;		// CSF BIN2 paper remaining amount
		public byte		SIMMVolume;				// Amount of SIMM / memory installed
	};

	// --------------------.
	// INKSIDMSTATUS_02 Structure
	// --------------------.
	[StructLayout(LayoutKind.Sequential)]
    public struct INKSIDMSTATUS_02{
		/// <summary>
		/// The field order and every SizeConst must stay exactly as they are. Marshal.SizeOf of
		/// this struct sizes the buffer the SDK fills, and PtrToStructure reads it back field by
		/// field, so any change shifts every later field.
		/// </summary>
		public Int32			StatusSize;		// Size of the entire structure  
		/// <summary>
		/// StatusSize and Version occupy the same bytes as STATUSHEADER, which the form writes into
		/// the buffer before the call.
		/// </summary>
		public STATUSVERSION	Version;		// status structure version
		public byte				StatusCode;		// Printer status
		public byte				ErrorCode;		// Error cause value
		public byte				SelfPrintCode;	// Self-test print in progress
		/// <summary>
		/// Each ByValArray needs its array allocated at its SizeConst length before StructureToPtr,
		/// and it comes back at that length after PtrToStructure.
		/// </summary>
		[MarshalAs(UnmanagedType.ByValArray,SizeConst=2)]
		public Int32[]			WarmingCode; // warning factor value
		[MarshalAs(UnmanagedType.ByValArray,SizeConst=4)]
		public byte[]			RestCSFPaper;	// CSF paper remaining amount
		[MarshalAs(UnmanagedType.ByValArray,SizeConst=4)]
		public byte[]			ReserveRestCSFPaper;// Preserved
		public PAPERPATHINFO	PaperPath; // In-use paper path information
		public Int16			PaperSizeError;	// Paper size mismatch information
		public byte				PaperTypeError;	// Paper type mismatch information
		public PAPERPATHINFO	PaperPathError;	// Paper route mismatch information
		public CHARASTATUSINFO01 CharaStatus01;	// Character status information Version 01
		public CHARASTATUSINFO02 CharaStatus02;	// Character status information version 02
		public CHARASTATUSINFO03 CharaStatus03;	// Character status information version 03
		public Int16			CopyPrintNumber;// Copy print volume
		public byte				InkColorNumber;	// number of ink colors
		public byte				MicroWeaveInfo;	// microweave information
		public Int16			CleaningTime;	// Cleaning function usage time  (sec)
		[MarshalAs(UnmanagedType.ByValArray,SizeConst=11)]
		public byte[]			PaperSelectStatus;// Printable paper source
		[MarshalAs(UnmanagedType.ByValArray,SizeConst=5)]
		public byte[]			ReservePaperSelectStatus;// Preserved
		[MarshalAs(UnmanagedType.ByValArray,SizeConst=16)]
		public CARTRIDGEANDINKINFO[]	CartridgeInk;	// Cartridge and Ink Information
		[MarshalAs(UnmanagedType.ByValArray,SizeConst=8)]
		public PAPERTRAYINFO[]  PaperTray;	// Tray availability information
		public byte				PrintTec;	// printing technology
		public int				ReplaceCartridge; // Bit0: Black Cartridge Replacement, Bit1: Color cartridge replacement
		public byte				RomCode;	// ROMCODE (for ink drying check)
		[MarshalAs(UnmanagedType.ByValArray,SizeConst=3)]
		public byte[]			InkRemainInfo;// Remaining Ink
		[MarshalAs(UnmanagedType.ByValArray,SizeConst=5)]
		public byte[]			ReserveInkRemainInfo;// Preserved
		public byte				CancelCode;		//Cancel Code
		public byte				CutterInfo;		// cutter information
		public byte				PaperJamInfo;	// Paper jam information
		public byte				RouteChangeLeverInfo;	// Path switching lever information
		public JOBNAMEINFO 		JobNameInfo;	// Print job name information
		public int				ColorimetricCalibrationIDSize; // color measurement correction ID size
		/// <summary>
		/// The valid length of the ID is ColorimetricCalibrationIDSize; the array is always 260
		/// bytes.
		/// </summary>
		[MarshalAs(UnmanagedType.ByValArray,SizeConst=260)]
		public byte[]			ColorimetricCalibrationID;// color measurement correction id
		public byte				PaperRestUnit;	// Paper remaining amount unit
		public int				PaperRestValue;	// Paper remaining amount
		public Int16			PaperWidth;		//paper width
		public byte				PaperInfoType;	// Process result of job information
		public byte				PaperInfoValue;	// Content of Job information
		public byte				InkSelect;		// printer is available ink
		public HEATERTEMPERATUREINFO	HeaterTemperature;	// heater temperature information
		public byte				AvailableWarningCode2;	// WarningCode2 Related are valid/invalid flag
		[MarshalAs(UnmanagedType.ByValArray,SizeConst=16)]
		public byte[]			WarningCode2;	// warning code 2 related
		public byte				PrinterMachineInfo2SetFlag;	// Machine Information 2 Set: Yes/No
		[MarshalAs(UnmanagedType.ByValArray,SizeConst=4)]
		public byte[]			PrinterMachineInfo2;// machine information 2
		public byte				FatalErrorCodeSetFlag;	// Fatal error cause code setting flag
		public byte				FatalErrorCode;	// Fatal error cause code
		/// <summary>
		/// The reserved tail fills the record out to the size the SDK expects, and the buffer size
		/// depends on it.
		/// </summary>
		[MarshalAs(UnmanagedType.ByValArray,SizeConst=477)]
		public byte[]			Reserved;		// reserve
	};

	// ----------------
	// DEVICEID01 Structure
	// ----------------
	[StructLayout(LayoutKind.Sequential,CharSet=CharSet.Ansi)]
	public struct DEVICEID01{
		/// <summary>
		/// CharSet.Ansi makes each 256-char array marshal as 256 bytes.
		/// </summary>
		public int		Size;	// structure size
		public int		Version;	// structure version
		[MarshalAs(UnmanagedType.ByValArray,SizeConst=256)]
		public char[]	MFG;	// manufacturer name
		[MarshalAs(UnmanagedType.ByValArray,SizeConst=256)]
		public char[]	CMD;	// Command system supported by the device supported by the device
		[MarshalAs(UnmanagedType.ByValArray,SizeConst=256)]
		public char[]	MDL;	// Model identification code
		[MarshalAs(UnmanagedType.ByValArray,SizeConst=256)]
		public char[]	CLS;	// device type
		public int		PrnType;	// printer type
	};



	// ------------------
	// SPECIFIEDINFOPARAMVAL Structure
	// ------------------

	[StructLayout(LayoutKind.Explicit)]
	public struct SPECIFIEDINFOPARAMVAL{
		/// <summary>
		/// All four members overlap at offset 0, so writing one overwrites the others. The struct
		/// is as wide as IntPtr: 4 bytes in a 32-bit process and 8 in a 64-bit one.
		/// </summary>
		[FieldOffset(0)] public IntPtr ParamValuePointer;	// Pointer to the discrete data to be acquired
		[FieldOffset(0)] public int ParamValueDWORD;	// 4 bytes DWORD data
		[FieldOffset(0)] public Int16 ParamValueWORD;	// 2-byte WORD type data	 
		[FieldOffset(0)] public byte ParamValueBYTE;	// 1-byte BYTE type data
	};

	// ------------------
	// SPECIFIEDINFOPARAM Structure
	// ------------------
	public struct SPECIFIEDINFOPARAM{
		/// <summary>
		/// On 64-bit the pointer-sized union that follows gets 4 padding bytes after this int.
		/// </summary>
		public int ParamType;	// SPECPARAM_XXXXXXX
		public SPECIFIEDINFOPARAMVAL ParamValue;	// parameter
	};

	// ------------------
	// SPECIFIEDINFOOPTION Structure
	// ------------------
	public struct SPECIFIEDINFOOPTION{
		public int Version;		// Structure version
		/// <summary>
		/// A string field with no MarshalAs marshals as a pointer to a native string, not as an
		/// inline character array.
		/// </summary>
		public string InfoID;	// Flag of acquisition information ID:"INFO_SYMBOLLOGO" for example.
		public int ParamNum;	// Number of parameters
		[MarshalAs(UnmanagedType.ByValArray,SizeConst=6)]
		public SPECIFIEDINFOPARAM[] Param;	// parameter
		[MarshalAs(UnmanagedType.ByValArray,SizeConst=4)]
		public byte[] Reserved;	// reserve

		/// <summary>
		/// Allocates the arrays at their SizeConst lengths, so that Param can be written and the
		/// structure marshaled.
		/// </summary>
		public void Initialize() {
			Param = new SPECIFIEDINFOPARAM[6];
			Reserved = new byte[4];
		}
	};

    // ------------------------.
    // PRNALERTNOTICEDATA01 Structure
    // ------------------------.
    public struct PRNALERTNOTICEDATA01
    {
            /// <summary>
            /// Four ints make 16 bytes with no padding.
            /// </summary>
            public int Size;            // Size of the entire structure
            public int Version;         // Structure version
            public int AlertLevel;      // Warning Level(ALERTLV_ERROR or ALERTLV_WARNING)
            public int AlertCode;       // Warning Code
    };
    #endregion

    #endregion
}
