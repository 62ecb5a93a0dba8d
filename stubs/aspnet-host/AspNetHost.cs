// Stand-in for IIS and the development web server (Debian's xsp4 does not start on this Mono): it
// serves one ASP.NET application with System.Web's own HttpRuntime, in the application's AppDomain
// made by ApplicationHost, and takes the requests, GET and POST, from HttpListener.
// Usage: mono AspNetHost.exe APPLICATION_FOLDER [PORT] [VIRTUAL_PATH]   (defaults 9096 and /MeldaLix)
using System;
using System.Collections.Generic;
using System.IO;
using System.Net;
using System.Web;
using System.Web.Hosting;

public class AspNetHost : MarshalByRefObject
{
    public static void Main(string[] args)
    {
        if (args.Length < 1)
        {
            Console.Error.WriteLine("usage: AspNetHost.exe APPLICATION_FOLDER [PORT] [VIRTUAL_PATH]");
            Environment.Exit(2);
        }
        string folder = Path.GetFullPath(args[0]);
        string port = args.Length > 1 ? args[1] : "9096";
        string virtualPath = args.Length > 2 ? args[2] : "/MeldaLix";
        // ApplicationHost loads this class in the application's domain, from the application's bin.
        string self = typeof(AspNetHost).Assembly.Location;
        File.Copy(self, Path.Combine(folder, "bin", Path.GetFileName(self)), true);
        AspNetHost host = (AspNetHost)ApplicationHost.CreateApplicationHost(typeof(AspNetHost), virtualPath, folder);

        HttpListener listener = new HttpListener();
        listener.Prefixes.Add("http://localhost:" + port + virtualPath + "/");
        listener.Prefixes.Add("http://127.0.0.1:" + port + virtualPath + "/");
        listener.Start();
        Console.WriteLine("Serving {0} at http://localhost:{1}{2}/", folder, port, virtualPath);
        while (true)
        {
            HttpListenerContext context = listener.GetContext();
            try
            {
                HttpListenerRequest request = context.Request;
                MemoryStream body = new MemoryStream();
                request.InputStream.CopyTo(body);
                List<string> headers = new List<string>();
                foreach (string name in request.Headers.AllKeys)
                    headers.Add(name + ": " + request.Headers[name]);
                string path = request.Url.AbsolutePath.Substring(virtualPath.Length).TrimStart('/');
                Reply reply = host.Process(request.HttpMethod, path, request.Url.Query.TrimStart('?'), headers.ToArray(), body.ToArray(), request.RemoteEndPoint.Address.ToString());
                context.Response.StatusCode = reply.Status;
                foreach (string header in reply.Headers)
                {
                    int colon = header.IndexOf(':');
                    string name = header.Substring(0, colon), value = header.Substring(colon + 1).Trim();
                    if (name.Equals("Content-Length", StringComparison.OrdinalIgnoreCase)) continue;
                    if (name.Equals("Content-Type", StringComparison.OrdinalIgnoreCase)) context.Response.ContentType = value;
                    else context.Response.AddHeader(name, value);
                }
                context.Response.ContentLength64 = reply.Body.Length;
                context.Response.OutputStream.Write(reply.Body, 0, reply.Body.Length);
            }
            catch (Exception e)
            {
                Console.Error.WriteLine(e);
                context.Response.StatusCode = 500;
            }
            context.Response.Close();
        }
    }

    public override object InitializeLifetimeService()
    {
        return null;
    }

    /// <summary>Runs one request through HttpRuntime, in the application's domain.</summary>
    public Reply Process(string verb, string page, string query, string[] headers, byte[] body, string remoteAddress)
    {
        Request request = new Request(verb, page, query, headers, body, remoteAddress);
        HttpRuntime.ProcessRequest(request);
        request.Done.WaitOne();
        return request.Reply;
    }
}

[Serializable]
public class Reply
{
    public int Status = 200;
    public List<string> Headers = new List<string>();
    public byte[] Body;
}

/// <summary>A request with its headers and body, and the response that HttpRuntime writes.</summary>
public class Request : SimpleWorkerRequest
{
    public readonly Reply Reply = new Reply();
    public readonly System.Threading.ManualResetEvent Done = new System.Threading.ManualResetEvent(false);
    private readonly string m_Verb, m_RemoteAddress;
    private readonly string[] m_Headers;
    private readonly byte[] m_Body;
    private readonly MemoryStream m_Output = new MemoryStream();

    public Request(string verb, string page, string query, string[] headers, byte[] body, string remoteAddress)
        : base(page, query, TextWriter.Null)
    {
        m_Verb = verb;
        m_Headers = headers;
        m_Body = body;
        m_RemoteAddress = remoteAddress;
    }

    public override string GetHttpVerbName() { return m_Verb; }
    public override string GetRemoteAddress() { return m_RemoteAddress; }
    public override byte[] GetPreloadedEntityBody() { return m_Body; }
    public override int GetPreloadedEntityBodyLength() { return m_Body.Length; }
    public override int GetTotalEntityBodyLength() { return m_Body.Length; }
    public override bool IsEntireEntityBodyIsPreloaded() { return true; }
    public override int ReadEntityBody(byte[] buffer, int size) { return 0; }

    private string Header(string name)
    {
        foreach (string header in m_Headers)
            if (header.StartsWith(name + ":", StringComparison.OrdinalIgnoreCase))
                return header.Substring(name.Length + 1).Trim();
        return null;
    }

    public override string GetKnownRequestHeader(int index)
    {
        return Header(GetKnownRequestHeaderName(index));
    }

    public override string GetUnknownRequestHeader(string name)
    {
        return Header(name);
    }

    public override string[][] GetUnknownRequestHeaders()
    {
        List<string[]> unknown = new List<string[]>();
        foreach (string header in m_Headers)
        {
            string name = header.Substring(0, header.IndexOf(':'));
            if (GetKnownRequestHeaderIndex(name) < 0)
                unknown.Add(new[] { name, header.Substring(name.Length + 1).Trim() });
        }
        return unknown.ToArray();
    }

    public override void SendStatus(int statusCode, string statusDescription) { Reply.Status = statusCode; }
    public override void SendKnownResponseHeader(int index, string value) { Reply.Headers.Add(GetKnownResponseHeaderName(index) + ": " + value); }
    public override void SendUnknownResponseHeader(string name, string value) { Reply.Headers.Add(name + ": " + value); }
    public override void SendResponseFromMemory(byte[] data, int length) { m_Output.Write(data, 0, length); }

    public override void SendResponseFromFile(string filename, long offset, long length)
    {
        using (FileStream file = File.OpenRead(filename))
        {
            file.Seek(offset, SeekOrigin.Begin);
            byte[] data = new byte[length < 0 ? file.Length - offset : length];
            int read = file.Read(data, 0, data.Length);
            m_Output.Write(data, 0, read);
        }
    }

    public override void EndOfRequest()
    {
        Reply.Body = m_Output.ToArray();
        Done.Set();
    }
}
