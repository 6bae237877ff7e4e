/*
 * Checks the licence-status client against a local HTTP listener. A background task answers one
 * request with a fixed XML reply and records the query string it arrived with. ConnectFactory.Init
 * sends that request and parses the reply into an IProlinkMessages.
 */
using System.Net;
using System.Text;
using System.Threading.Tasks;
using HttpUtils;
using Xunit;

public class ProlinkTests
{
    [Fact]
    public void StatusQueryIsSentWithKeyAndPenAndItsReplyRead()
    {
        var listener = new HttpListener();
        listener.Prefixes.Add("http://127.0.0.1:18765/prolink/");
        listener.Start();
        string query = null;
        // GetContext blocks until a request arrives, so the server task has to be running before
        // Init is called; it serves exactly one request and then closes the response.
        var server = Task.Run(() =>
        {
            var context = listener.GetContext();
            query = context.Request.Url.Query;
            var body = Encoding.UTF8.GetBytes("<reply><status><code>1</code><message>refused</message></status>" +
                "<data><prolinkStatus>4</prolinkStatus><description>no licence</description><penId>AJX</penId></data></reply>");
            context.Response.OutputStream.Write(body, 0, body.Length);
            context.Response.Close();
        });
        IProlinkMessages reply = new ConnectFactory("AJX", "KEY1").Init();
        // Waiting on the task before asserting ensures the query string written on the listener
        // thread is visible here.
        server.Wait();
        listener.Stop();
        // The pen id and key passed to ConnectFactory are expected as prolinkkey and penId query
        // parameters, in that order.
        Assert.Equal("?prolinkkey=KEY1&penId=AJX", query);
        Assert.Equal(1, reply.Code);
        Assert.Equal("refused", reply.Message);
        Assert.Equal(4, reply.ProlinkStatus);
        Assert.Equal("AJX", reply.ProlinkPenId);
    }
}
