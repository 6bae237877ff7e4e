using System.IO;
using System.Net;
using System.Text;

namespace HttpUtils
{
    /// <summary>
    /// One HTTP request to EndPoint with the given verb; PostData is sent as the body of every verb but GET.
    /// </summary>
    public class RestClient
    {
        public string EndPoint { get; set; }
        public HttpVerb Method { get; set; }
        public string PostData { get; set; }

        public RestClient()
        {
            Method = HttpVerb.GET;
            PostData = "";
        }

        /// <summary>
        /// Sends the request and returns the reply body; a failing status throws WebException.
        /// </summary>
        public string MakeRequest()
        {
            var request = (HttpWebRequest)WebRequest.Create(EndPoint);
            request.Method = Method.ToString();
            request.ContentLength = 0;

            if (!string.IsNullOrEmpty(PostData) && Method != HttpVerb.GET)
            {
                var bytes = Encoding.UTF8.GetBytes(PostData);
                request.ContentLength = bytes.Length;
                using (var writeStream = request.GetRequestStream())
                {
                    writeStream.Write(bytes, 0, bytes.Length);
                }
            }

            using (var response = (HttpWebResponse)request.GetResponse())
            using (var reader = new StreamReader(response.GetResponseStream()))
            {
                return reader.ReadToEnd();
            }
        }
    }
}
