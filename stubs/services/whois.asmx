<%@ WebService Language="C#" Class="WhoisStandIn" %>
// Stand-in for the whois SOAP service, which is gone: GetWhoIS answers the registration record that
// whois.txt beside it holds for the host, where each record starts with a line "== host".
using System;
using System.IO;
using System.Web.Services;

[WebService(Namespace = "http://www.webservicex.net")]
public class WhoisStandIn : WebService
{
    [WebMethod]
    public string GetWhoIS(string HostName)
    {
        string[] records = File.ReadAllText(Server.MapPath("whois.txt")).Split(new[] { "== " }, StringSplitOptions.RemoveEmptyEntries);
        foreach (string record in records)
        {
            int end = record.IndexOf('\n');
            if (string.Equals(record.Substring(0, end).Trim(), HostName, StringComparison.OrdinalIgnoreCase))
                return record.Substring(end + 1);
        }
        return "No match for \"" + HostName + "\".";
    }
}
