/*
 * Queries a configured endpoint with a key and pen id, parses the XML reply, and copies its status
 * and data fields into a ProlinkMessages result. Each Init call makes one request. Fields whose
 * element is absent keep their default values.
 */
using System.Linq;
using System.Xml.Linq;

namespace HttpUtils
{
    public class ConnectFactory
    {
        private readonly string _penId;
        private readonly string _prolinkKey;
        /// <summary>
        /// Read once, when the factory is constructed, so a later configuration change does not
        /// affect this instance.
        /// </summary>
        private readonly string _prolinkUrl = ConfigHelper.ProlinkUrl;
        
        public ConnectFactory(string penId, string prolinkKey)
        {
            _penId = penId;
            _prolinkKey = prolinkKey;
        }

        public IProlinkMessages Init()
        {
               IProlinkMessages iprolinkmessages;

                var req = new RestClient()
                {
                    EndPoint = _prolinkUrl + "?prolinkkey=" + _prolinkKey + "&penId=" + _penId,
                    Method = HttpVerb.GET,
                    PostData = "{postdata: value}"
                };

                iprolinkmessages=new ProlinkMessages();
            
                // A reply that is not well-formed XML makes Parse throw, so Init returns nothing.
                var xDoc = XDocument.Parse(req.MakeRequest());

                var statusObj = from ele in xDoc.Descendants("status")
                            select new
                            {
                                // These casts only run when SingleOrDefault enumerates the query.
                                // An int cast throws if the child element is missing or is not an
                                // integer, while a string cast gives null.
                                Code = (int)ele.Element("code"),
                                Message = (string)ele.Element("message")
                            };

                var dataObj = from ele in xDoc.Descendants("data")
                                select new
                                {
                                    prolinkStatus = (int)ele.Element("prolinkStatus"),
                                    Description = (string)ele.Element("description"),
                                    prolinkPenId = (string)ele.Element("penId")

                                };

                // SingleOrDefault gives null when there is no status element, but throws if there
                // are two or more.
                var status = statusObj.SingleOrDefault();
                if( status!=null)
                {
                    iprolinkmessages.Code = status.Code;
                    iprolinkmessages.Message = status.Message;
                }

                var data = dataObj.SingleOrDefault();
                if( data!=null)
                {
                    iprolinkmessages.ProlinkStatus = data.prolinkStatus;
                    iprolinkmessages.Description= data.Description;
                    iprolinkmessages.ProlinkPenId=data.prolinkPenId;
                }

            

            return iprolinkmessages;
        }
    }
}
