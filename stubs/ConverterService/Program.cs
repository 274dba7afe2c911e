/*
 * Stand-in server for the two C#-to-VB converter services that 005_PasteAsVB calls: both are on the
 * internet, which these machines can't reach, and no package converts C# to VB. It translates
 * nothing: it answers each service's call with the posted C# lines turned into VB comment lines,
 * "' " before each for the form service and "REM " for the SOAP one.
 * Usage: ConverterService [port], 8088 by default. The converters reach it with
 * http_proxy=http://127.0.0.1:PORT, which keeps their own host names and paths.
 */
using System;
using System.IO;
using System.Linq;
using System.Net;
using System.Text;
using System.Web;
using System.Xml.Linq;

class ConverterService
{
    static readonly XNamespace Soap = "http://schemas.xmlsoap.org/soap/envelope/";
    static readonly XNamespace Tempuri = "http://tempuri.org/";

    static void Main(string[] args)
    {
        var listener = new HttpListener();
        listener.Prefixes.Add("http://*:" + (args.Length > 0 ? args[0] : "8088") + "/");
        listener.Start();
        while (true)
        {
            HttpListenerContext context = listener.GetContext();
            string body = new StreamReader(context.Request.InputStream, Encoding.UTF8).ReadToEnd();
            string path = context.Request.Url.AbsolutePath;
            string reply;
            if (path.EndsWith("/Tools/CodeTranslator/translate.ashx"))
            {
                context.Response.ContentType = "text/plain";
                reply = AsComments(HttpUtility.ParseQueryString(body)["code"], "' ");
            }
            else if (path.EndsWith("/ConvertCSharp2VBService.asmx"))
            {
                string code = XDocument.Parse(body).Descendants(Tempuri + "tcCSharpCode").First().Value;
                context.Response.ContentType = "text/xml; charset=utf-8";
                reply = new XDocument(new XElement(Soap + "Envelope", new XAttribute(XNamespace.Xmlns + "soap", Soap),
                    new XElement(Soap + "Body", new XElement(Tempuri + "ExecuteResponse",
                        new XElement(Tempuri + "ExecuteResult", AsComments(code, "REM ")))))).ToString();
            }
            else
            {
                context.Response.StatusCode = 404;
                reply = "";
            }
            byte[] bytes = Encoding.UTF8.GetBytes(reply);
            context.Response.OutputStream.Write(bytes, 0, bytes.Length);
            context.Response.Close();
        }
    }

    static string AsComments(string code, string mark)
    {
        return string.Join("\n", code.Replace("\r\n", "\n").Split('\n').Select(line => line.Length == 0 ? line : mark + line));
    }
}
