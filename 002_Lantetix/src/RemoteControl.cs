namespace Lantetix
{
	//
	// RemoteControl Class
	//
	// Subscribe to e.g. assistance requests or user lists
	//
	public class RemoteControl
	{
		//	RC Request types
		public enum Requests
		{
			/// <summary>
			/// Codes 5 to 12 name the request kinds of a remote assistance session; the numbers are
			/// wire values, so existing members must keep them.
			/// </summary>
			ASSISTANCE = 5,
			USERS = 6,
			CONNECT = 7, // connect to an other client, supported from version 4.0
			SEND_DATA = 8, // data from provider to an other RC user
			CONNECT_FROM_SUPPORT = 9, // a request from the support to start a connection to a client(supported from version 4.0)
			CONNECT_ACK = 10, // acknowledge to a CONNECT_FROM_SUPPORT request (supported from version 4.0)
			STOP = 11, //	stop a RC session from the provider
			FULL_ACCESS = 12 // request access to control
		}
	
		//	RC tags
		public enum Tags
		{
			/// <summary>
			/// Tag numbers are wire values shared with the server and must not be renumbered.
			/// </summary>
			TYPE = 5, // type identifias e.g. REQUEST_CONTROL

			DATA = 6, // send/recv data
			LOGIN_ID = 7, // ID of the owner
			XML = 8, // data flagged as XML

			SESSION_ID = 9, // used for connect to a support user and to stop a session and for send data from other users to a provider in an other session

			LOGIN = 10, // login of the support user that should be connected to the provider
			OWNER_PROVIDER_ID = 11, // user ID of the provider that should be connected to the support user
			FULLNAME = 12, // fullname of a support or provider user (CONNECT_FROM_SUPPORT, RT_NEW_SUPPORT?)
			COMPANY = 13, // company of a support or provider user (CONNECT_FROM_SUPPORT, RT_NEW_SUPPORT?)
			EMAIL = 14, // email of a support or provider user (CONNECT_FROM_SUPPORT, RT_NEW_SUPPORT?)
			MESSAGE = 15,

			/// <summary>
			/// Kept apart from the other tags at 0x3f so it cannot collide with the consecutive
			/// range 5 to 15.
			/// </summary>
			SEPARATOR = 0x3f // private use only
		}
		
		//	RC types
		public enum Types
		{
			/// <summary>
			/// UNKNOWN sits outside the sent range 0 to 4 and serves as a local "not set" marker.
			/// </summary>
			UNKNOWN = -1,
			DATA = 0, // data
			REQUEST_CONTROL = 1,
			REQUEST_ALL_CONTROL = 2,
			RT_NEW_SUPPORT = 3,
			RT_REMOVE_SUPPORT = 4
		}
	}
}
