/*
 * Describes a gateway request as plain fields and turns it into one XML element. A caller fills a
 * clsRequestData, then passes it to GWCommAPI.CreateRequest, which copies each field into an
 * attribute of a Request element and adds the Post data as its child. No state is kept between
 * calls.
 */
using System.Xml.Linq;

namespace GatewayCommObjects
{
    public enum eRequestType
    {
        None,
        Get,
        Post
    }

    /// <summary>
    /// One gateway request: what to do, to which controller, room and table, and the data of a Post.
    /// </summary>
    public class clsRequestData
    {
        /// <summary>
        /// CreateRequest writes this field to the method attribute by its enum name, so a request
        /// reads None, Get or Post.
        /// </summary>
        public eRequestType RequestType;
        public string QueryType;
        public string ControllerID;
        public string RoomNumber;
        public string Command;
        public string MessageName;
        /// <summary>
        /// Size and Offset stay as text, and CreateRequest copies them into attributes without
        /// checking that they are numbers.
        /// </summary>
        public string Size;
        public string Offset;
        public string Version;
        public XElement Data;

        public clsRequestData(eRequestType RequestType, string QueryType, string ControllerID, string RoomNumber, string Command, string MessageName,
                              string Size, string Offset, string Version, XElement Data)
        {
            this.RequestType = RequestType;
            this.QueryType = QueryType;
            this.ControllerID = ControllerID;
            this.RoomNumber = RoomNumber;
            this.Command = Command;
            this.MessageName = MessageName;
            this.Size = Size;
            this.Offset = Offset;
            this.Version = Version;
            this.Data = Data;
        }
    }

    /// <summary>
    /// Builds the request document the protocol converter reads from the request folder.
    /// </summary>
    public class GWCommAPI
    {
        public XElement CreateRequest(clsRequestData Request)
        {
            // Each null string becomes an empty attribute, because XAttribute refuses a null
            // value. A null Data adds no child element, so a Get request can carry attributes
            // only.
            return new XElement("Request",
                                new XAttribute("method", Request.RequestType.ToString()),
                                new XAttribute("type", Request.QueryType ?? ""),
                                new XAttribute("controller", Request.ControllerID ?? ""),
                                new XAttribute("room", Request.RoomNumber ?? ""),
                                new XAttribute("command", Request.Command ?? ""),
                                new XAttribute("name", Request.MessageName ?? ""),
                                new XAttribute("size", Request.Size ?? ""),
                                new XAttribute("offset", Request.Offset ?? ""),
                                new XAttribute("version", Request.Version ?? ""),
                                Request.Data);
        }
    }
}
