// Stand-in: the outside pen-request reader and HTTP client (Evmetix.Service), on the PGC format of stubs/README.md.
using System;
using System.IO;
using System.Net;
using System.Runtime.InteropServices;
using Evmetix.Util;

namespace Evmetix.Service
{
    public interface PenRequest
    {
        void Initialize(object pgcData);
        string PenId { get; }
        /// <summary>33: the document's first time as hex text; 36: the brand; 8202: the owner's fields (name, e-mail, phone).</summary>
        object GetProperty(short id);
    }

    [ComVisible(true)]
    [ProgId("Evmetix.Service.PenRequest")]
    public class PenRequestClass : PenRequest
    {
        PgcDocument _doc;

        public void Initialize(object pgcData) { _doc = PgcDocument.Parse(pgcData); }

        public string PenId { get { return _doc.Serial; } }

        public object GetProperty(short id)
        {
            switch (id)
            {
                case 33: return _doc.First.ToString("X");
                case 36: return _doc.Brand;
                case 8202: return (object[])_doc.Owner.Split('|');
                default: throw new ArgumentException("Unknown pen request property " + id);
            }
        }
    }

    public interface HttpClient
    {
        /// <summary>Posts the bytes to the URL; throws WebException when the server refuses.</summary>
        void Post(string url, object data);
    }

    [ComVisible(true)]
    [ProgId("Evmetix.Service.HttpClient")]
    public class HttpClientClass : HttpClient
    {
        public void Post(string url, object data)
        {
            byte[] body = PgcDocument.ToBytes(data);
            HttpWebRequest request = (HttpWebRequest)WebRequest.Create(url);
            request.Method = "POST";
            request.ContentType = "application/octet-stream";
            request.ContentLength = body.Length;
            using (Stream s = request.GetRequestStream())
                s.Write(body, 0, body.Length);
            using (WebResponse response = request.GetResponse())
                response.Close();
        }
    }
}
