/*
 * Three nested enums of explicit integer codes: field tags, event kinds and request kinds. Each
 * member states its number, so the values matter and their order in the source does not.
 */
namespace Lantetix
{
    public class ChatDefs
    {
        public enum Tags
        {
            /// <summary>
            /// Tags jump from 25 (RoomId) to 32 (Reason), so codes 26 to 31 have no name here.
            /// </summary>
            Symbol = 5,
            Feed = 6,
            Name = 7,
            Headline = 8,
            Text = 9,
            Recipient = 10,
            Flag = 11,
            UserControl = 12,
            ToUser = 13,
            ToUserId = 14,
            Time = 15,
            LoginId = 16,
            ResetUsers = 17,
            Status = 18,
            StatusMsg = 19,
            Date = 20,
            Request = 21,
            IpAddr = 22,
            HostName = 23,
            Event = 24,
            RoomId = 25,
            Reason = 32,
            RespReq = 33,
            FromLoginId = 34,
            MsgId = 35,
            NewRoomId = 36,
            RoomName = 37,
            GroupId = 38,
            GroupName = 39,
            UserFlags = 40,
            Sort = 41,
            RoomFlag = 42,
            NumberOfMsgs = 43,
            /// <summary>
            /// 0x3f is decimal 63, the highest tag code here. It is kept apart from the run of
            /// field tags.
            /// </summary>
            Separator = 0x3f
        }

        /// <summary>
        /// Event codes run without gaps from 1 to 12.
        /// </summary>
        public enum Events
        {
            AddUser = 1,
            DelUser = 2,
            UserStatus = 3,
            RenameRoom = 4,
            Message = 5,
            StopRoom = 6,
            InviteAccepted = 7,
            InviteDeclined = 8,
            Invitation = 9,
            AddContact = 10,
            CreateRoom = 11,
            RoomStatus = 12
        }

        /// <summary>
        /// Request codes are not in numeric order. 16 to 25 are listed after 32 to 35, and nothing
        /// is numbered 9 to 15 or 26 to 31.
        /// </summary>
        public enum Requests
        {
            GetText = 6,
            GetUsers = 7,
            Login = 8,
            AddGroup = 32,
            RenameGroup = 33,
            AddContactToGroup = 34,
            NameRoom = 35,
            CreateRoom = 16,
            Send = 17,
            AddUser = 18,
            DelUser = 19,
            FindUser = 20,
            DeleteRoom = 21,
            Invite = 22,
            InviteReply = 23,
            Contacts = 24,
            SetStatus = 25
        }
    }
}
