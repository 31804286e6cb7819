// Stand-in for the SignalR hub server that 149_part talks to (http://localhost:8080/, hub "ChatHub"):
// the hub is not in this code, so this small self-hosted ASP.NET SignalR 2 server (the real
// Microsoft.AspNet.SignalR.SelfHost package) answers its one call. DetermineLength(message) sends the
// caller ReceiveLength(length of the message, 0 for none). Usage: mono SignalRHub.exe [url]
using System;
using System.Threading;
using Microsoft.AspNet.SignalR;
using Microsoft.Owin.Hosting;
using Owin;

public class ChatHub : Hub
{
    public void DetermineLength(string message)
    {
        Console.WriteLine("DetermineLength: " + (message ?? "(null)"));
        Clients.Caller.ReceiveLength(message == null ? 0 : message.Length);
    }
}

public class Startup
{
    public void Configuration(IAppBuilder app) => app.MapSignalR();
}

public static class Program
{
    public static void Main(string[] args)
    {
        string url = args.Length > 0 ? args[0] : "http://localhost:8080/";
        using (WebApp.Start<Startup>(url))
        {
            Console.WriteLine("SignalR hub stand-in on " + url);
            Thread.Sleep(Timeout.Infinite);
        }
    }
}
