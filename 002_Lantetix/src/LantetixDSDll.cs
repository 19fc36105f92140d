/*
 * Wraps a native market-data library called through P/Invoke. Each instance registers eight
 * managed callbacks with the library when it is constructed, and each native callback is passed on
 * to any number of subscriber delegates kept in per-kind hash sets. Subscribers join and leave
 * through Add/Del pairs. That bookkeeping and every dispatch run under one shared lock, so
 * handlers never run at the same time. Outgoing calls (init, proxy setup, subscriptions, requests)
 * copy managed arrays and strings into unmanaged or pinned memory that lasts only for the call.
 * The static registered field marks the newest instance, and only that instance's finalizer clears
 * the callbacks and shuts the library down.
 */
using System;
using System.Collections.Generic;

using System.Runtime.InteropServices;

namespace Lantetix
{
	public class LantetixDSDll
	{
		/// <summary>
		/// Proxy identifiers. SetupProxy2 always passes defaultProxyID as 0, the value of
		/// PROXY_ID_MANUAL.
		/// </summary>
		public const int PROXY_ID_MANUAL = 0;
		public const int PROXY_ID_PORT443 = 1;
		public const int PROXY_ID_IE_HTTPS = 2;
		public const int PROXY_ID_IE_SOCKS4 = 3;


		/// <summary>
		/// Shared by all instances. SetupProxy2 overwrites all six of its fields before each call,
		/// so nothing from an earlier call carries over.
		/// </summary>
		private static _stProxyParams ProxyStructure;
		/// <summary>
		/// Mask tested against the native enumeration type code. LocalEnum treats an entry as
		/// deleted only when every bit of this mask is set in type: type 0x256 counts as deleted,
		/// type 0x200 alone does not.
		/// </summary>
		public const int ENUM_TYPE_DELETE_FLAG = 0x256;

		/// <summary>
		/// Bits for the flags argument of the download calls. With no bit set, the
		/// overwrite-if-newer default applies. Bits combine, so FILE_OVERWRITE_ALWAYS |
		/// FILE_USER_RELATIVE gives 0x000A.
		/// </summary>
		public const int FILE_OVERWRITE_IF_NEWER = 0x0000;
		public const int FILE_OVERWRITE_ALWAYS = 0x0002;
		public const int FILE_GET_VERSION = 0x0004;  // Returns version but doesn't download anything
		public const int FILE_USER_RELATIVE = 0x0008;  // user relative path

		/// <summary>
		/// Negative codes are failures; zero and above are outcomes or signals. Together they make
		/// up the return list documented on IDSAsyncDownloadFileEx.
		/// </summary>
		public const int FILE_ERROR_UNSPECIFIED = -100;
		public const int FILE_ERROR_TIMEOUT = -8;
		public const int FILE_ERROR_ACCESS_DENIED = -7;
		public const int FILE_ERROR_COULD_NOT_CREATE_REMOTE_FILE = -6;
		public const int FILE_ERROR_COULD_NOT_CREATE_LOCAL_FILE = -5;
		public const int FILE_ERROR_QUOTA_EXCEEDED = -4;
		public const int FILE_ERROR_NOT_ON_SERVER = -3;
		public const int FILE_ERROR_NO_PROVIDER = -2;
		public const int FILE_ERROR_DOWNLOADING = -1; // File already downloaded this session, but no signal on this request
		public const int FILE_EQUAL = 0; // same timestamp on client and server
		public const int FILE_DOWNLOADED = 1; // Signal
		public const int FILE_VERSION_DOWNLOADED = 2; // Signal
		public const int FILE_DOWNLOAD_IN_PROGRESS = 3; // Signal
		public const int FILE_LIST_DOWNLOAD_IN_PROGRESS = 4; // Signal
		public const int FILE_LIST_FILE_NAME = 5; //Signal

		public const int PROXY_USE_TAG_FORMAT = 9321;


		/// <summary>
		/// Plain session start, used by the six-argument Init overload.
		/// </summary>
		[DllImport("LantetixDS.dll", CallingConvention = CallingConvention.StdCall)]
		private static extern int IDSInit(string host, int port, string login, string password, int appNu, int appver);

		/// <summary>
		/// Extended start used by the seven-argument Init overload. It adds flags, an owner
		/// provider id and a log path.
		/// </summary>
		[DllImport("LantetixDS.dll", CallingConvention = CallingConvention.StdCall)]
		private static extern int IDSInit4(string host, int port, string login, string password, int appNu, int appver, uint flags, int _ownerProviderId, string logPath);

		[DllImport("LantetixDS.dll", CallingConvention = CallingConvention.StdCall)]
		private static extern int IDSDone();

		[DllImport("LantetixDS.dll", CallingConvention = CallingConvention.StdCall)]
		private static extern void IDSSetupProxy(int type, string host, int port);

		/// <summary>
		/// Takes the proxy parameters by reference. SetupProxy2 fills the shared ProxyStructure
		/// before passing it.
		/// </summary>
		[DllImport("LantetixDS.dll", CallingConvention = CallingConvention.StdCall)]
		private static extern void IDSSetupProxy2(int type, ref _stProxyParams p, int defaultProxyID);

		//IDSSetEnumerate(IDSEnumProc p, void *context);
		[DllImport("LantetixDS.dll", CallingConvention = CallingConvention.StdCall)]
		private static extern void IDSSetEnumerate(EnumProc p, IntPtr context);

		//IDSSetError(IDSErrorProc p, void *context);
		[DllImport("LantetixDS.dll", CallingConvention = CallingConvention.StdCall)]
		private static extern void IDSSetError(ErrorProc p, IntPtr context);

		//IDSSetConnected(IDSConnectedProc p, void *context);
		[DllImport("LantetixDS.dll", CallingConvention = CallingConvention.StdCall)]
		private static extern void IDSSetConnected(ConnectedProc p, IntPtr context);

		//IDSSetDisconnected(IDSDisconnectedProc p, void *context);
		[DllImport("LantetixDS.dll", CallingConvention = CallingConvention.StdCall)]
		private static extern void IDSSetDisconnected(DisconnectedProc p, IntPtr context);

		//IDSSetReceiveRealtime(IDSReceiveRealtimeProc p, void *context);
		[DllImport("LantetixDS.dll", CallingConvention = CallingConvention.StdCall)]
		private static extern void IDSSetReceiveRealtime(ReceiveRealtimeProc p, IntPtr context);

		[DllImport("LantetixDS.dll", CallingConvention = CallingConvention.StdCall)]
		public static extern void IDSSetReceiveRealtimeEx(ReceiveRealtimeProcEx proc, IntPtr context);

		//IDSSetReceiveClientServer(IDSReceiveClientServerProc p, void * context);
		[DllImport("LantetixDS.dll", CallingConvention = CallingConvention.StdCall)]
		public static extern void IDSSetReceiveClientServer(ReceiveClientServerProc proc);

		//IDSSetReceiveClientServerEx2(IDSReceiveClientServerProcEx2 p, void * context);
		[DllImport("LantetixDS.dll", CallingConvention = CallingConvention.StdCall)]
		public static extern void IDSSetReceiveClientServerEx2(ReceiveClientServerEx2Proc proc, IntPtr context);

		//IDSSubscribeFeeds(int pid, int sid, int nuFeeds, int feeds[], int datatype);
		[DllImport("LantetixDS.dll", CallingConvention = CallingConvention.StdCall)]
		public static extern int IDSSubscribeFeeds(int pid, int sid, int nuFeeds, IntPtr feeds, int datatype);

		//IDSSubscribeFeedsEx(int pid, int sid, char *host, int port, int nuFeeds, int feeds[], int datatype);
		[DllImport("LantetixDS.dll", CallingConvention = CallingConvention.StdCall)]
		public static extern int IDSSubscribeFeedsEx(int pid, int sid, string host, int port, int nuFeeds, IntPtr feeds, int datatype);


		//IDSSubscribeSymbols(int pid, int sid, int nu, int feeds[], char * symbols[], int datatype);
		[DllImport("LantetixDS.dll", CallingConvention = CallingConvention.StdCall)]
		public static extern int IDSSubscribeSymbols(int pid, int sid, int nu, IntPtr feeds /*int []*/, IntPtr symbols, int datatype);

		//IDSSubscribeSymbolsEx(int pid, int sid, char * host, int port, int nu, int feeds[], char * symbols[], int datatype);
		[DllImport("LantetixDS.dll", CallingConvention = CallingConvention.StdCall)]
		public static extern int IDSSubscribeSymbolsEx(int pid, int sid, string host, int port, int nu, IntPtr feeds/*int []*/, IntPtr symbols/*string[]*/, int datatype);

		//IDSConnectProvider(int pid, int sid);
		[DllImport("LantetixDS.dll", CallingConvention = CallingConvention.StdCall)]
		public static extern int IDSConnectProvider(int pid, int sid);

		//IDSConnectProviderEx(int pid, int sid, char * host, int port);
		[DllImport("LantetixDS.dll", CallingConvention = CallingConvention.StdCall)]
		public static extern int IDSConnectProviderEx(int pid, int sid, string host, int port);

		//IDSDisconnectProvider(int pid, int sid);
		[DllImport("LantetixDS.dll", CallingConvention = CallingConvention.StdCall)]
		public static extern int IDSDisconnectProvider(int providerID, int serviceID);

		//IDSDisconnectProviderEx(int providerID, int serviceID, const char * host, int port);
		[DllImport("LantetixDS.dll", CallingConvention = CallingConvention.StdCall)]
		public static extern int IDSDisconnectProviderEx(int providerID, int serviceID, string host, int port);

		//IDSSendRequest(int pid, int sid, int request, int userData, const void * data, int dataLen);
		[DllImport("LantetixDS.dll", CallingConvention = CallingConvention.StdCall)]
		public static extern int IDSSendRequest(int pid, int sid, int request, int userData, IntPtr data, int dataLen);

		//IDSSendRequestEx(int pid, int sid, char * host, int Port, int request, int userData, const void * data, int dataLen);
		[DllImport("LantetixDS.dll", CallingConvention = CallingConvention.StdCall)]
		public static extern int IDSSendRequestEx(int pid, int sid, string host, int Port, int request, int userData, IntPtr data, int dataLen);



		//int IDSContributionStart(const char *login, const char *password, bool SharedMode=false);
		[DllImport ("LantetixDS.dll", CallingConvention = CallingConvention.StdCall, CharSet = CharSet.Ansi)]
		public static extern bool IDSContributionStart (IntPtr login, IntPtr password, bool sharedMode);

		//int IDSContributionStop( );
		[DllImport("LantetixDS.dll", CallingConvention = CallingConvention.StdCall)]
		public static extern bool IDSContributionStop();

		//IDSContributeOpen(int feed, char *symbol)
		[DllImport("LantetixDS.dll", CallingConvention = CallingConvention.StdCall, CharSet = CharSet.Ansi)]
		public static extern bool IDSContributeOpen(int feed, IntPtr symbol);


		//IDSContributeSetInt(int tag, __int64 data)
		[DllImport("LantetixDS.dll", CallingConvention = CallingConvention.StdCall)]
		public static extern bool IDSContributeSetInt(int tag, long data);

		//IDSContributeSetDouble(int tag, double data)
		[DllImport("LantetixDS.dll", CallingConvention = CallingConvention.StdCall)]
		public static extern bool IDSContributeSetDouble(int tag, Double data);

		//IDSContributeSetString(int tag, const char *data)
		[DllImport("LantetixDS.dll", CallingConvention = CallingConvention.StdCall, CharSet = CharSet.Ansi)]
		public static extern bool IDSContributeSetString(int tag, IntPtr data);

		//IDSContributeFlush()
		[DllImport("LantetixDS.dll", CallingConvention = CallingConvention.StdCall)]
		public static extern bool IDSContributeFlush();

		//int IDSAsyncDownloadFileEx(int pid, int sid, const char* serverFile, const char *localFile, int flags=FILE_OVERWRITE_IF_NEWER, int userData = 0);
		//@return Local timestamp if OK, otherwise one of the following:
		//FILE_ERROR_UNSPECIFIED
		//FILE_ERROR_TIMEOUT
		//FILE_ERROR_ACCESS_DENIED
		//FILE_ERROR_COULD_NOT_CREATE_REMOTE_FILE
		//FILE_ERROR_COULD_NOT_CREATE_LOCAL_FILE
		//FILE_ERROR_QUOTA_EXCEEDED
		//FILE_ERROR_NOT_ON_SERVER
		//FILE_ERROR_NO_PROVIDER - check local proxy settings
		//FILE_ERROR_DOWNLOADING
		//FILE_EQUAL
		//FILE_DOWNLOADED
		//FILE_DOWNLOAD_IN_PROGRESS

		[DllImport("LantetixDS.dll", CallingConvention = CallingConvention.StdCall)]
		public static extern int IDSAsyncDownloadFileEx(int pid, int sid, string serverFile, string localFile, int flags, int userData);

		//int IDSAsyncDownloadFileList(int pid, int sid, const char *relativeDir, const char *Mask, int flags=0, int userData = 0);
		[DllImport("LantetixDS.dll", CallingConvention = CallingConvention.StdCall)]
		public static extern int IDSAsyncDownloadFileList(int pid, int sid, String relativeDir, String Mask, int flags, int userData);


		//int IDSAsyncDownloadFile(int pid, int sid, const char *application, const char* serverFile, const char *localFile, const char *version, int userData = 0);
		[DllImport("LantetixDS.dll", CallingConvention = CallingConvention.StdCall)]
		[return: MarshalAs(UnmanagedType.I4)]
		public static extern int IDSAsyncDownloadFile(int pid, int sid, string application, string serverFile, string localFile, string version, int flags, int userData);

		/// <summary>
		/// Creates the lock and the subscriber sets before any callback is registered, so a
		/// callback reaching a Local* method already finds crit and its set in place.
		/// </summary>
		public LantetixDSDll()
		{
			crit = new object();

			enums = new HashSet<Enum>();
			errors = new HashSet<Error>();
			connecteds = new HashSet<Connected>();
			disconnecteds = new HashSet<Disconnected>();
			realtimes = new HashSet<ReceiveRealtime>();
			realtimesEx = new HashSet<ReceiveRealtimeEx>();
			clientServers = new HashSet<ReceiveClientServer>();
			clientServersEx = new HashSet<ReceiveClientServerEx>();

			// Each Set* call replaces the library's callback of that kind. Constructing a second
			// instance therefore sends all eight kinds to the new instance.
			SetEnumerate(LocalEnum, IntPtr.Zero);
			SetError(LocalError, IntPtr.Zero);
			SetConnected(LocalConnected, IntPtr.Zero);
			SetDisconnected(LocalDisconnected, IntPtr.Zero);
			SetReceiveRealtime(LocalRealtime, IntPtr.Zero);
			SetReceiveRealtimeEx(LocalRealtimeEx, IntPtr.Zero);
			SetClientServer(LocalClientServer, IntPtr.Zero);
			SetClientServerEx(LocalClientServerEx, IntPtr.Zero);
			userData = 0;
			// Marks this as the newest instance, the only one whose finalizer tears down the
			// native session.
			registered = this;
		}

		/// <summary>The instance whose delegates the native library holds: the last one created.</summary>
		private static LantetixDSDll registered;
		/// <summary>
		/// Native callbacks are cleared before IDSDone, so the library holds no pointers into this
		/// object's delegates once it is finalized. An older instance, replaced by a newer one,
		/// leaves the newer one's session alone.
		/// </summary>
		~LantetixDSDll()
		{
			if (!ReferenceEquals(registered, this))
				return;
			IDSSetConnected(null, IntPtr.Zero);
			IDSSetError(null, IntPtr.Zero);
			IDSSetDisconnected(null, IntPtr.Zero);
			IDSSetEnumerate(null, IntPtr.Zero);
			IDSSetReceiveRealtime(null, IntPtr.Zero);
			IDSSetReceiveRealtimeEx(null, IntPtr.Zero);
			IDSSetReceiveClientServer(null);
			IDSSetReceiveClientServerEx2(null, IntPtr.Zero);
			IDSDone();
		}


		/// <summary>
		/// Returns the library's result code unchanged.
		/// </summary>
		public int Init(string host, int port, string login, string password, int appNu, int appver)
		{
			return IDSInit(host, port, login, password, appNu, appver);
		}

		/// <summary>
		/// Same as the six-argument form, but goes through IDSInit4 with a log path and with flags
		/// and owner provider id both fixed at 0.
		/// </summary>
		public int Init(string host, int port, string login, string password, int appNu, int appver, string logPath)
		{
			uint flags = 0;

			int _ownerProviderId = 0;
			return IDSInit4(host, port, login, password, appNu, appver, flags, _ownerProviderId, logPath);
		}

		public void SetupProxy(int type, string host, int port)
		{
			IDSSetupProxy(type, host, port);
		}

		/// <summary>
		/// Fills the static ProxyStructure and passes it by reference with default proxy id 0.
		/// Marshalling copies the strings into fixed ANSI buffers with a terminating null, so
		/// username keeps at most 63 characters, pwd 31 and host 255.
		/// </summary>
		public void SetupProxy2(int tag, string host, int port, string username = "", string pwd = "")
		{
			ProxyStructure.host = host;
			ProxyStructure.port = port;
			ProxyStructure.optionalFields = 0;
			ProxyStructure.userName = username;
			ProxyStructure.password = pwd;

			// Uses the unmanaged size after marshalling: 4 + 4 + 64 + 32 + 256 + 4 = 364 bytes.
			ProxyStructure.size = Marshal.SizeOf(ProxyStructure);
			int defaultProxyID = 0;
			IDSSetupProxy2(tag, ref ProxyStructure, defaultProxyID);
		}


		/// <summary>
		/// Hands out increasing tokens under crit and returns the value before the increment, so
		/// the first call yields 0 and the next 1. Past int.MaxValue it wraps to int.MinValue
		/// unless the project enables overflow checking.
		/// </summary>
		public int GetUserData()
		{
			int result;

			lock (crit)
			{
				result = userData++;
			}

			return result;
		}



		/*
		return 0 ok, -1 no provider
				*/
		public int SendRequest(int pid, int sid, int request, int userData, byte[] buf, int buflen)
		{
			unsafe
			{
				// The array stays pinned only inside this block, so the pointer is valid just for
				// this synchronous call. A null or empty buf yields a zero pointer. buflen is
				// passed as given and is the byte count the library is told to read.
				fixed (byte* pBuf = buf)
				{
					return IDSSendRequest(pid, sid, request, userData, new IntPtr(pBuf), buflen);
				}
			}
		}

		/// <summary>
		/// Same as SendRequest but routed to an explicit host and port.
		/// </summary>
		public int SendRequestEx(int pid, int sid, string host, int port, int request, int userData, byte[] buf, int buflen)
		{
			unsafe
			{
				fixed (byte* pBuf = buf)
				{
					return IDSSendRequestEx(pid, sid, host, port, request, userData, new IntPtr(pBuf), buflen);
				}
			}


		}

		/// <summary>
		/// Layout of one provider/service entry. Pack = 1 inserts no padding, so the size is
		/// seventeen 4-byte ints plus ANSI strings of 60, 60, 100, 256 and 256 bytes: 68 + 732 =
		/// 800 bytes.
		/// </summary>
		[StructLayout(LayoutKind.Sequential, Pack = 1)]
		public class EnumProviderService
		{
			public int size;
			public int pid;
			/// <summary>
			/// A ByValTStr with SizeConst 60 holds at most 59 characters plus the terminating null;
			/// longer text is cut off when marshalled.
			/// </summary>
			[MarshalAs(UnmanagedType.ByValTStr, SizeConst = 60)]
			public string providerName;

			public int sid;
			[MarshalAs(UnmanagedType.ByValTStr, SizeConst = 60)]
			public string host;
			public int port;
			public int conntype;
			[MarshalAs(UnmanagedType.ByValTStr, SizeConst = 100)]
			public string serviceDescr;

			public int serviceType;
			[MarshalAs(UnmanagedType.ByValTStr, SizeConst = 256)]
			public string url;

			public int info1;
			public int info2;
			public int info3;
			public int info4;
			public int info5;
			[MarshalAs(UnmanagedType.ByValTStr, SizeConst = 256)]
			public string url2;
			public int freeService;
			public int userData;
			public int priority;

			public int tagSet;
			public int lastLostConnection;
			public int disconnects;
		}

		/// <summary>
		/// Non-public fields still take their slots in the layout, and only the two file names can
		/// be read from outside. Total size is 4 + 256 + 256 + 4 + 4 = 524 bytes.
		/// </summary>
		[StructLayout(LayoutKind.Sequential, Pack = 1)]
		public class EnumFileDownload
		{
			int size;
			[MarshalAs(UnmanagedType.ByValTStr, SizeConst = 256)]
			public string fileName;
			[MarshalAs(UnmanagedType.ByValTStr, SizeConst = 256)]
			public string localFileName;
			int userData;
			int errorCode;
		}

		/// <summary>
		/// Pack = 1 keeps the native byte offsets even where fields end up unaligned: the two
		/// 17-byte index strings put startTime at offset 118. The whole layout is 2283 bytes, most
		/// of it the 2048-byte customCode.
		/// </summary>
		[StructLayout(LayoutKind.Sequential, Pack = 1)]
		public class EnumExchanges
		{
			int size;
			public int country;
			[MarshalAs(UnmanagedType.ByValTStr, SizeConst = 4)]
			public string exchCode;
			public int dataType;
			public int feedNu;
			[MarshalAs(UnmanagedType.ByValTStr, SizeConst = 60)]
			public string description;

			int userdata;
			[MarshalAs(UnmanagedType.ByValTStr, SizeConst = 17)]
			public string mainIndex;
			[MarshalAs(UnmanagedType.ByValTStr, SizeConst = 17)]
			public string subIndex;
			public int startTime;
			public int endTime;
			public int timeOffset;
			public int newsTickers;
			public int uFeedNu;
			public int wrapToFeed;
			public int feedTimeOffset;
			public int localTimeOffset;
			[MarshalAs(UnmanagedType.ByValTStr, SizeConst = 16)]
			public string newExchCode;
			public int logoNumber;
			public int mainindexFeed;
			public int volIndexFeed;
			[MarshalAs(UnmanagedType.ByValTStr, SizeConst = 17)]
			public string volIndex;
			int parentFeed;
			[MarshalAs(UnmanagedType.ByValTStr, SizeConst = 2048)]
			public string customCode;
			[MarshalAs(UnmanagedType.ByValTStr, SizeConst = 16)]
			public string reuters;
			[MarshalAs(UnmanagedType.ByValTStr, SizeConst = 16)]
			public string mic;
			public int optionFeed;
		}


		/// <summary>
		/// Layout of one file-list entry: four ints, a 256-byte name and three more ints, 284 bytes
		/// in all.
		/// </summary>
		[StructLayout(LayoutKind.Sequential, Pack = 1)]
		public class EnumFileInfo
		{
			public int size;
			public int fileSize; // In bytes
			public int fileDate;
			public int fileTime; // Minutes since midnight
			[MarshalAs(UnmanagedType.ByValTStr, SizeConst = 256)]
			public string fileName;
			public int fileType; // 0 file, 1 folder
			public int userData;

			public int errorCode;
		}

		/// <summary>
		/// LocalConnected copies this from the library's pointer by position. Field order and sizes
		/// must therefore match the native structure exactly: 200 bytes with Pack = 1.
		/// </summary>
		[StructLayout(LayoutKind.Sequential, Pack = 1)]
		public class ConnectedData
		{
			public int size;
			public int pid;
			[MarshalAs(UnmanagedType.ByValTStr, SizeConst = 60)]
			public string address;
			[MarshalAs(UnmanagedType.ByValTStr, SizeConst = 60)]
			public string reason;
			public int sid;
			public int port;
			public int firstConnect;
			public int encrypted;
			[MarshalAs(UnmanagedType.ByValTStr, SizeConst = 32)]
			public string encryptionMethod;
			public int info1;
			public int info2;
			public int info3;
			public int info4;
			public int info5;

			public int exCall;
		}

		/// <summary>
		/// LocalDisconnected reads this the same way; it is 144 bytes with Pack = 1.
		/// </summary>
		[StructLayout(LayoutKind.Sequential, Pack = 1)]
		public class DisconnectedData
		{
			public int size;
			public int pid;
			[MarshalAs(UnmanagedType.ByValTStr, SizeConst = 60)]
			public string address;
			[MarshalAs(UnmanagedType.ByValTStr, SizeConst = 60)]
			public string reason;
			public int sid;
			public int port;
			public int lastDisconnect;

			public int exCall;
		}





		//typedef int (IDSCALLBACK *IDSEnumProc) (int type, const void *data, void *context);
		[UnmanagedFunctionPointer(CallingConvention.StdCall, CharSet = CharSet.Ansi)]
		public delegate int EnumProc(int type, IntPtr data, IntPtr context);


		/// <summary>
		/// Values the native enumeration type code is cast to; EndLogin is the only negative one.
		/// </summary>
		public enum Enums
		{
			Providers = 0,
			Exchanges = 1,
			ProvFeeds = 2,
			ProvFormat = 3,
			FeedTag = 5,
			Version = 6,
			GotFile = 7,
			OwnerInfo = 8,
			Brokers = 9,
			Alert = 10, // (IntPtr data)
			NewsTicker = 11, //(IntPtr data) 
			BrokerLinks = 12, //(IntPtr data) 
			ExternalLinks = 13, //(IntPtr data) 
			Marketplaces = 14, //(IntPtr data) 
			ProxyTypes = 15, //(IntPtr data) 
			Proxies = 16, //(IntPtr data) 
			TickSize = 17, //(IntPtr data) 
			FileDownload = 18, //(IntPtr data) 
			FileInfo = 19, //(IntPtr data) 
			VideoLink = 20, //(IntPtr data) 

			EndLogin = -1,
		}

		/// <summary>
		/// Subscriber form of EnumProc. The context pointer is dropped, and the delete test is
		/// already done for the subscriber.
		/// </summary>
		public delegate int Enum(Enums type, bool deleted, IntPtr data);


		//typedef int (IDSCALLBACK *IDSErrorProc) (int errorLevel, int errorNo, const char *error, void *context);
		[UnmanagedFunctionPointer(CallingConvention.StdCall, CharSet = CharSet.Ansi)]
		public unsafe delegate int ErrorProc(int errorLevel, int errorNu, string errStr, IntPtr context);
		/// <summary>
		/// Subscriber form of ErrorProc without the context argument; the text arrives already
		/// converted from ANSI.
		/// </summary>
		public unsafe delegate int Error(int errorLevel, int errorNo, string error);



		//typedef int (IDSCALLBACK *IDSConnectedProc) (const IDSConnectedData *data, void * context);
		[UnmanagedFunctionPointer(CallingConvention.StdCall, CharSet = CharSet.Ansi)]
		public unsafe delegate int ConnectedProc(IntPtr data, IntPtr context);
		/// <summary>
		/// The subscriber receives a structure LocalConnected has already copied out of native
		/// memory.
		/// </summary>
		public unsafe delegate int Connected(ConnectedData data);

		//typedef int (IDSCALLBACK *IDSDisconnectedProc) (const IDSDisconnectedData *data, void * context);
		[UnmanagedFunctionPointer(CallingConvention.StdCall, CharSet = CharSet.Ansi)]
		public unsafe delegate int DisconnectedProc(IntPtr data, IntPtr context);
		/// <summary>
		/// Same as Connected, for the copied DisconnectedData.
		/// </summary>
		public unsafe delegate int Disconnected(DisconnectedData data);

		//typedef int (IDSCALLBACK *IDSReceiveRealtimeProc) (int pid, int sid, const void *data, int dataLen, void *context);
		[UnmanagedFunctionPointer(CallingConvention.StdCall, CharSet = CharSet.Ansi)]
		public unsafe delegate int ReceiveRealtimeProc(int pid, int sid, IntPtr data, int dataLen, IntPtr context);
		/// <summary>
		/// data is the library's pointer passed on without copying, and dataLen is its byte count.
		/// </summary>
		public unsafe delegate int ReceiveRealtime(int pid, int sid, IntPtr data, int dataLen);

		//typedef int (IDSCALLBACK * IDSReceiveRealtimeProcEx)(int pid, int sid, const char * host, int port, const void *data, int dataLen, void *context);
		[UnmanagedFunctionPointer(CallingConvention.StdCall, CharSet = CharSet.Ansi)]
		public unsafe delegate int ReceiveRealtimeProcEx(int pid, int sid, string host, int port, IntPtr data, int dataLen, IntPtr context);
		/// <summary>
		/// Adds the sending host and port to the plain realtime form.
		/// </summary>
		public unsafe delegate int ReceiveRealtimeEx(int pid, int sid, string host, int port, IntPtr data, int dataLen);

		//typedef int (IDSCALLBACK * IDSReceiveClientServerProc) (int pid, int sid, const void * data, int dataLen, int request, int replyNu, int context);
		[UnmanagedFunctionPointer(CallingConvention.StdCall, CharSet = CharSet.Ansi)]
		public unsafe delegate int ReceiveClientServerProc(int pid, int sid, IntPtr data, int dataLen, int request, int replyNu, int context);
		/// <summary>
		/// The last argument carries the native int context of IDSReceiveClientServerProc, which
		/// LocalClientServer passes on as userData.
		/// </summary>
		public unsafe delegate int ReceiveClientServer(int pid, int sid, IntPtr data, int dataLen, int request, int replyNu, int userData);

		//typedef int (IDSCALLBACK * IDSReceiveClientServerEx)(int pid, int sid, const char * host, int port, const void * data, int dataLen, int request, int replyNu, int userData);
		public unsafe delegate int ReceiveClientServerEx(int pid, int sid, string host, int port, IntPtr data, int dataLen, int request, int replyNu, int userData);

		//typedef int (IDSCALLBACK * IDSReceiveClientServerEx2)(int pid, int sid, const char * host, int port, const void * data, int dataLen, int request, int replyNu, int userData, void * context);
		[UnmanagedFunctionPointer(CallingConvention.StdCall, CharSet = CharSet.Ansi)]
		public unsafe delegate int ReceiveClientServerEx2Proc(int pid, int sid, string host, int port, IntPtr data, int dataLen, int request, int replyNu, int userData, IntPtr context);

		/// <summary>
		/// Holds a delegate given to the library together with a GCHandle. The delegate stays
		/// reachable through cb while the owning instance lives. The handle pins a boxed copy of
		/// the function pointer obtained for it.
		/// </summary>
		private class CB<T>
		{
			public T cb;
			public GCHandle handle;
		}

		/// <summary>
		/// One holder per callback kind, replaced each time the matching Set* method runs.
		/// </summary>
		private CB<ReceiveRealtimeProc> cbRealtime;
		private CB<ReceiveRealtimeProcEx> cbRealtimeEx;
		private CB<EnumProc> cbEnum;
		private CB<ErrorProc> cbError;
		private CB<ConnectedProc> cbConnected;
		private CB<DisconnectedProc> cbDisconnected;
		private CB<ReceiveClientServerProc> cbClientServer;
		private CB<ReceiveClientServerEx2Proc> cbClientServerEx;


		/// <summary>
		/// Subscriber sets. Adding an equal delegate twice has no effect, so each handler runs once
		/// per callback. Removal goes by delegate equality, so it needs a delegate with the same
		/// target and method.
		/// </summary>
		private HashSet<Enum> enums;
		private HashSet<Error> errors;
		private HashSet<Connected> connecteds;
		private HashSet<Disconnected> disconnecteds;
		private HashSet<ReceiveRealtime> realtimes;
		private HashSet<ReceiveRealtimeEx> realtimesEx;
		private HashSet<ReceiveClientServer> clientServers;
		private HashSet<ReceiveClientServerEx> clientServersEx;

		/// <summary>
		/// Guards the subscriber sets and userData. It is held through every dispatch, so handlers
		/// never run alongside each other or alongside Add/Del.
		/// </summary>
		private object crit;

		/// <summary>
		/// Next token returned by GetUserData.
		/// </summary>
		private int userData;




		public void AddEnumerate(Enum p)
		{
			lock (crit)
			{
				enums.Add(p);
			}
		}

		public void DelEnum(Enum p)
		{
			lock (crit)
			{
				enums.Remove(p);
			}
		}

		/// <summary>
		/// Calls every Enum subscriber with the same type and data pointer and always reports 1 to
		/// the library, whatever the subscribers return. Subscribers run under crit while the set
		/// is being enumerated. A subscriber that adds or removes a handler on this thread changes
		/// the set mid-loop, and foreach then throws.
		/// </summary>
		private int LocalEnum(int type, IntPtr data, IntPtr context)
		{
			lock (crit)
			{
				foreach (var p in enums)
				{
					var deleted = ((type & ENUM_TYPE_DELETE_FLAG) == ENUM_TYPE_DELETE_FLAG);
					var flags = (Enums)type;
					p(flags, deleted, data);
				}
			}

			return 1;
		}

		/// <summary>
		/// Wraps the method in a new delegate, keeps it in cbEnum so it stays reachable, and
		/// registers it. The context is passed as given; the constructor passes IntPtr.Zero.
		/// </summary>
		private void SetEnumerate(EnumProc p, IntPtr context)
		{
			cbEnum = new CB<EnumProc>();
			cbEnum.cb = new EnumProc(p);
			var pp = Marshal.GetFunctionPointerForDelegate(cbEnum.cb);
			cbEnum.handle = GCHandle.Alloc(pp, GCHandleType.Pinned);
			IDSSetEnumerate(cbEnum.cb, context);
		}



		public void AddError(Error p)
		{
			lock (crit)
			{
				errors.Add(p);
			}
		}

		public void DelError(Error p)
		{
			lock (crit)
			{
				errors.Remove(p);
			}
		}

		/// <summary>
		/// Passes the error to every subscriber, then writes nonzero levels to the console. Level 0
		/// reaches subscribers but is not printed. Always returns 1.
		/// </summary>
		private int LocalError(int errorLevel, int errorNo, string errorStr, IntPtr context)
		{
			lock (crit)
			{
				foreach (var p in errors)
				{
					p(errorLevel, errorNo, errorStr);
				}
			}

			if (errorLevel != 0)
			{
				System.Console.WriteLine("errorLevel : " + errorLevel);
			}

			return 1;
		}

		/// <summary>
		/// Same registration pattern as SetEnumerate, for error callbacks.
		/// </summary>
		private void SetError(ErrorProc p, IntPtr context)
		{
			cbError = new CB<ErrorProc>();
			cbError.cb = new ErrorProc(p);
			var pp = Marshal.GetFunctionPointerForDelegate(cbError.cb);
			cbError.handle = GCHandle.Alloc(pp, GCHandleType.Pinned);
			IDSSetError(cbError.cb, context);
		}

		public void AddConnected(Connected p)
		{
			lock (crit)
			{
				connecteds.Add(p);
			}
		}

		public void DelConnected(Connected p)
		{
			lock (crit)
			{
				connecteds.Remove(p);
			}
		}

		/// <summary>
		/// Copies the native data into one managed object per callback, so every subscriber
		/// receives the same instance. A change one subscriber makes to it is seen by the next.
		/// Always returns 1.
		/// </summary>
		private int LocalConnected(IntPtr data, IntPtr context)
		{
			lock (crit)
			{

				// The copy is made inside the lock before any subscriber runs. data must point to
				// a full 200-byte structure.
				var e = (ConnectedData)Marshal.PtrToStructure(data, typeof(ConnectedData));
				foreach (var p in connecteds)
				{
					p(e);
				}
			}

			return 1;
		}

		/// <summary>
		/// Same registration pattern, for connect notifications.
		/// </summary>
		private void SetConnected(ConnectedProc p, IntPtr context)
		{
			cbConnected = new CB<ConnectedProc>();
			cbConnected.cb = new ConnectedProc(p);
			var pp = Marshal.GetFunctionPointerForDelegate(cbConnected.cb);
			cbConnected.handle = GCHandle.Alloc(pp, GCHandleType.Pinned);
			IDSSetConnected(cbConnected.cb, context);
		}


		public void AddDisconncted(Disconnected p)
		{
			lock (crit)
			{
				disconnecteds.Add(p);
			}
		}

		public void DelDisconnected(Disconnected p)
		{
			lock (crit)
			{
				disconnecteds.Remove(p);
			}
		}

		/// <summary>
		/// Like LocalConnected: one DisconnectedData copy shared by all subscribers, and the result
		/// is always 1.
		/// </summary>
		private int LocalDisconnected(IntPtr data, IntPtr context)
		{
			lock (crit)
			{

				var e = (DisconnectedData)Marshal.PtrToStructure(data, typeof(DisconnectedData));
				foreach (var p in disconnecteds)
				{
					p(e);
				}
			}
			return 1;
		}

		/// <summary>
		/// Same registration pattern, for disconnect notifications.
		/// </summary>
		private void SetDisconnected(DisconnectedProc p, IntPtr context)
		{
			cbDisconnected = new CB<DisconnectedProc>();
			cbDisconnected.cb = new DisconnectedProc(p);
			var pp = Marshal.GetFunctionPointerForDelegate(cbDisconnected.cb);
			cbDisconnected.handle = GCHandle.Alloc(pp, GCHandleType.Pinned);
			IDSSetDisconnected(cbDisconnected.cb, context);
		}



		/// <summary>
		/// Builds the two native arrays the library reads: a block of 32-bit feed ids and a pinned
		/// array of pointers to ANSI symbol strings. For feeds {5, 7} and symbols {"A", "B"} it
		/// allocates 8 bytes of ids, two unmanaged strings and a two-element pointer array, and
		/// passes 2 as the count. The single count, inFeeds.Length, covers both arrays, so feeds
		/// and symbols pair up by index. Everything is released right after the call returns.
		/// </summary>
		public static int SubscribeSymbols(int pid, int sid, int[] inFeeds, string[] inSymbols, int datatype)
		{
			IntPtr pFeeds = Marshal.AllocHGlobal(inFeeds.Length * 4); // int 32bit, so 4 bytes
			Marshal.Copy(inFeeds, 0, pFeeds, inFeeds.Length);

			IntPtr[] sPtr = new IntPtr[inSymbols.Length]; // Array of pointers to hold the strings

			for (int n = 0; n < inSymbols.Length; ++n)
			{
				sPtr[n] = Marshal.StringToHGlobalAnsi(inSymbols[n]);
			}

			// Pinning stops the pointer array from moving while the library reads it through
			// AddrOfPinnedObject.
			GCHandle pSymbols = GCHandle.Alloc(sPtr, GCHandleType.Pinned); // Pin the array of pointers

			int r = IDSSubscribeSymbols(pid, sid, inFeeds.Length, pFeeds, pSymbols.AddrOfPinnedObject(), datatype);
			// The pointer array is unpinned first; the strings sit in unmanaged memory and are
			// freed one by one afterwards.
			pSymbols.Free();

			for (int n = 0; n < inSymbols.Length; ++n)
			{
				Marshal.FreeHGlobal(sPtr[n]);
			}
			Marshal.FreeHGlobal(pFeeds);
			return r;
		}


		/// <summary>
		/// Same marshalling as SubscribeSymbols, aimed at an explicit host and port.
		/// </summary>
		public int SubscribeSymbolsEx(int pid, int sid, string host, int port, int[] inFeeds, string[] inSymbols, int datatype)
		{
			IntPtr pFeeds = Marshal.AllocHGlobal(inFeeds.Length * 4); // int 32bit, so 4 bytes
			Marshal.Copy(inFeeds, 0, pFeeds, inFeeds.Length);

			IntPtr[] sPtr = new IntPtr[inSymbols.Length]; // Array of pointers to hold the strings

			for (int n = 0; n < inSymbols.Length; ++n)
			{
				sPtr[n] = Marshal.StringToHGlobalAnsi(inSymbols[n]);
			}

			GCHandle pSymbols = GCHandle.Alloc(sPtr, GCHandleType.Pinned); // Pin the array of pointers

			int r = IDSSubscribeSymbolsEx(pid, sid, host, port, inFeeds.Length, pFeeds, pSymbols.AddrOfPinnedObject(), datatype);
			pSymbols.Free();

			for (int n = 0; n < inSymbols.Length; ++n)
			{
				Marshal.FreeHGlobal(sPtr[n]);
			}
			Marshal.FreeHGlobal(pFeeds);
			return r;
		}

		/// <summary>
		/// Copies the feed ids into an unmanaged block of inFeeds.Length * 4 bytes (three ids take
		/// 12 bytes) and frees it once the call returns.
		/// </summary>
		public int SubscribeFeeds(int pid, int sid, int[] inFeeds, int datatype)
		{
			IntPtr pFeeds = Marshal.AllocHGlobal(inFeeds.Length * 4); // int 32bit, so 4 bytes
			Marshal.Copy(inFeeds, 0, pFeeds, inFeeds.Length);

			int r = IDSSubscribeFeeds(pid, sid, inFeeds.Length, pFeeds, datatype);
			Marshal.FreeHGlobal(pFeeds);
			return r;
		}


		/// <summary>
		/// As SubscribeFeeds, aimed at an explicit host and port.
		/// </summary>
		public int SubscribeFeedsEx(int pid, int sid, string host, int port, int[] inFeeds, int datatype)
		{
			IntPtr pFeeds = Marshal.AllocHGlobal(inFeeds.Length * 4); // int 32bit, so 4 bytes
			Marshal.Copy(inFeeds, 0, pFeeds, inFeeds.Length);

			int r = IDSSubscribeFeedsEx(pid, sid, host, port, inFeeds.Length, pFeeds, datatype);
			Marshal.FreeHGlobal(pFeeds);
			return r;
		}

		/// <summary>
		/// The overloads choose the set by delegate type: ReceiveRealtime handlers go to realtimes
		/// and ReceiveRealtimeEx handlers to realtimesEx. Each set is dispatched by its own native
		/// callback.
		/// </summary>
		public void AddRealtime(ReceiveRealtime p)
		{
			lock (crit)
			{
				realtimes.Add(p);
			}
		}

		public void AddRealtime(ReceiveRealtimeEx p)
		{
			lock (crit)
			{
				realtimesEx.Add(p);
			}
		}

		public void DelRealtime(ReceiveRealtime p)
		{
			lock (crit)
			{
				realtimes.Remove(p);
			}
		}

		public void DelRealtime(ReceiveRealtimeEx p)
		{
			lock (crit)
			{
				realtimesEx.Remove(p);
			}
		}

		/// <summary>
		/// Dispatches plain realtime packets to every subscriber and always reports 1.
		/// </summary>
		private int LocalRealtime(int pid, int sid, IntPtr data, int dataLen, IntPtr context)
		{
			lock (crit)
			{
				foreach (var p in realtimes)
				{
					p(pid, sid, data, dataLen);
				}
			}

			return 1;
		}

		private void SetReceiveRealtime(ReceiveRealtimeProc p, IntPtr context)
		{
			cbRealtime = new CB<ReceiveRealtimeProc>();
			cbRealtime.cb = new ReceiveRealtimeProc(p);
			IntPtr pp = Marshal.GetFunctionPointerForDelegate(cbRealtime.cb);
			cbRealtime.handle = GCHandle.Alloc(pp, GCHandleType.Pinned);
			IDSSetReceiveRealtime(cbRealtime.cb, context);
		}

		/// <summary>
		/// host arrives already converted from an ANSI C string, because the delegate type declares
		/// it as string with CharSet.Ansi.
		/// </summary>
		private int LocalRealtimeEx(int pid, int sid, string host, int port, IntPtr data, int dataLen, IntPtr context)
		{
			lock (crit)
			{
				foreach (var p in realtimesEx)
				{
					p(pid, sid, host, port, data, dataLen);
				}
			}

			return 1;
		}

		private void SetReceiveRealtimeEx(ReceiveRealtimeProcEx p, IntPtr context)
		{
			cbRealtimeEx = new CB<ReceiveRealtimeProcEx>();
			cbRealtimeEx.cb = new ReceiveRealtimeProcEx(p);
			IntPtr pp = Marshal.GetFunctionPointerForDelegate(cbRealtimeEx.cb);
			cbRealtimeEx.handle = GCHandle.Alloc(pp, GCHandleType.Pinned);
			IDSSetReceiveRealtimeEx(cbRealtimeEx.cb, context);
		}



		/// <summary>
		/// As with realtime, the delegate type decides which of the two client/server sets a
		/// handler joins.
		/// </summary>
		public void AddClientServer(ReceiveClientServer p)
		{
			lock (crit)
			{
				clientServers.Add(p);
			}
		}

		public void DelClientServer(ReceiveClientServer p)
		{
			lock (crit)
			{
				clientServers.Remove(p);
			}
		}

		public void AddClientServer(ReceiveClientServerEx p)
		{
			lock (crit)
			{
				clientServersEx.Add(p);
			}
		}

		public void DelClientServer(ReceiveClientServerEx p)
		{
			lock (crit)
			{
				clientServersEx.Remove(p);
			}
		}

		/// <summary>
		/// The native int context becomes the userData argument of each subscriber.
		/// </summary>
		private int LocalClientServer(int pid, int sid, IntPtr data, int dataLen, int request, int replyNu, int context)
		{
			lock (crit)
			{
				foreach (var p in clientServers)
				{
					p(pid, sid, data, dataLen, request, replyNu, context);
				}
			}

			return 1;
		}

		/// <summary>
		/// The native setter for this kind takes only the callback, so no context reaches the
		/// library.
		/// </summary>
		private void SetClientServer(ReceiveClientServerProc p, IntPtr context)
		{
			cbClientServer = new CB<ReceiveClientServerProc>();
			cbClientServer.cb = new ReceiveClientServerProc(p);
			IntPtr pp = Marshal.GetFunctionPointerForDelegate(cbClientServer.cb);
			cbClientServer.handle = GCHandle.Alloc(pp, GCHandleType.Pinned);
			IDSSetReceiveClientServer(cbClientServer.cb);
		}

		/// <summary>
		/// Drops the trailing context pointer and forwards the userData the library supplied.
		/// </summary>
		private int LocalClientServerEx(int pid, int sid, string host, int port, IntPtr data, int dataLen, int request, int replyNu, int userData, IntPtr context)
		{
			lock (crit)
			{
				foreach (var p in clientServersEx)
				{
					p(pid, sid, host, port, data, dataLen, request, replyNu, userData);
				}
			}

			return 1;
		}

		private void SetClientServerEx(ReceiveClientServerEx2Proc p, IntPtr context)
		{
			cbClientServerEx = new CB<ReceiveClientServerEx2Proc>();
			cbClientServerEx.cb = new ReceiveClientServerEx2Proc(p);
			IntPtr pp = Marshal.GetFunctionPointerForDelegate(cbClientServerEx.cb);
			cbClientServerEx.handle = GCHandle.Alloc(pp, GCHandleType.Pinned);
			IDSSetReceiveClientServerEx2(cbClientServerEx.cb, context);
		}





		/// <summary>
		/// Proxy parameters passed by reference to IDSSetupProxy2. A C# struct without a
		/// StructLayout attribute is laid out sequentially with ANSI strings, giving fixed buffers
		/// of 64, 32 and 256 bytes.
		/// </summary>
		public unsafe struct _stProxyParams
		{
			[MarshalAs(UnmanagedType.I4)]
			public int size;
			[MarshalAs(UnmanagedType.U4)]
			public uint optionalFields;
			[MarshalAs(UnmanagedType.ByValTStr, SizeConst = 64)]
			public string userName;
			[MarshalAs(UnmanagedType.ByValTStr, SizeConst = 32)]
			public string password;
			[MarshalAs(UnmanagedType.ByValTStr, SizeConst = 256)]
			public string host;
			[MarshalAs(UnmanagedType.I4)]
			public int port;
		};



		/// <summary>
		/// Feed entry layout, 316 bytes with Pack = 1. The ten ints before contractSize put that
		/// double at offset 40 and url at offset 48.
		/// </summary>
		[StructLayout(LayoutKind.Sequential, Pack = 1)]
		public struct ProviderFeeds
		{
			public int size;
			public int provider;
			public int service;
			public int feed;

			public int userdata;

			// PROVIDER_AVAILABLE = 1,    Priority == 0 means lowest priority
			// PROVIDER_REQUESTED = 2,
			// PROVIDER_APPROVED = 4,    Backward compatible with subscribe
			// PROVIDER_DENIED = 8,
			// PROVIDER_DONT_DOWNLOAD = 16, Used by IDS filter

			public int feedProp;

			public int minAppVersion;

			public int decimals;
			public int minDelaySecs;
			public int maxDelaySecs;
			public double contractSize;
			[MarshalAs(UnmanagedType.ByValTStr, SizeConst = 256)]
			public string url;
			public int mblLevels;
			public int feedTimeOffset;
			public int localTimeOffset;
		}






	}
}
