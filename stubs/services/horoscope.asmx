<%@ WebService Language="C#" Class="HoroscopeStandIn" %>
// Stand-in for the horoscope SOAP service, which is gone: GetHoroscope answers every sign and its
// forecast from horoscope.txt beside it, one sign a line, the sign and its forecast split by a tab.
using System;
using System.IO;
using System.Linq;
using System.Web.Services;

[WebService(Namespace = "http://www.swanandmokashi.com")]
public class HoroscopeStandIn : WebService
{
    [WebMethod]
    public ZodiacSigns[] GetHoroscope()
    {
        return File.ReadAllLines(Server.MapPath("horoscope.txt")).Select(line => line.Split(new[] { '\t' }, 2))
            .Select(fields => new ZodiacSigns { ZodiacSign = fields[0], DailyForecast = fields[1] }).ToArray();
    }
}

public class ZodiacSigns
{
    public string ZodiacSign;
    public string DailyForecast;
}
