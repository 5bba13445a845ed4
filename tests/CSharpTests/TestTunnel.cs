using System;
using System.Collections.Generic;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Reflection;
using System.Runtime.CompilerServices;
using System.Runtime.ExceptionServices;
using System.Text;
using System.Threading;
using System.Windows.Forms;
using System.Xml;
using Xunit;
using ZALDETIA.AV6010.InstallApp;

namespace CSharpTests
{
    // What the install program's tests share: the tunnel address setting, one UI thread, the
    // sample configurations, this PC's addresses, tunnels built as start-up builds them, and the
    // tunnel's FTP server receiving an upload.
    static class TestTunnel
    {
        const BindingFlags Private = BindingFlags.NonPublic | BindingFlags.Instance;
        static Control ui;

        // The runner reads no config file of this assembly, so the tunnel address setting is
        // pointed at this machine before any test touches Tunnel. Mono posts every
        // WindowsFormsSynchronizationContext callback to the thread that first made one, so
        // one lasting UI thread, made first, runs all the form work, as the program's own does.
        [ModuleInitializer]
        internal static void PointTunnelAtThisMachine()
        {
            Type settings = typeof(Tunnel).Assembly.GetType("ZALDETIA.AV6010.InstallApp.Properties.Settings");
            ((System.Configuration.SettingsBase)settings.GetProperty("Default").GetValue(null))["TunnelIPAddress"] = "127.0.0.1";
            ManualResetEvent ready = new ManualResetEvent(false);
            Thread t = new Thread(() =>
            {
                SynchronizationContext.SetSynchronizationContext(new WindowsFormsSynchronizationContext());
                ui = new Control();
                ui.CreateControl();
                ready.Set();
                Application.Run();
            }) { IsBackground = true };
            t.SetApartmentState(ApartmentState.STA);
            t.Start();
            ready.WaitOne();
        }

        public static void OnUiThread(Action action)
        {
            Exception error = null;
            ui.Invoke((MethodInvoker)delegate { try { action(); } catch (Exception e) { error = e; } });
            if (error != null) ExceptionDispatchInfo.Capture(error).Throw();
        }

        public static T Find<T>(Control root, string name) where T : Control { return (T)root.Controls.Find(name, true)[0]; }

        // Shows a wizard form and moves past its welcome page.
        public static Gui.Wizard.Wizard ShowWizard(Form w)
        {
            w.Show();
            Gui.Wizard.Wizard wiz = Find<Gui.Wizard.Wizard>(w, "wizard1");
            wiz.Next();
            return wiz;
        }

        public static string Sample(string tunnel, [CallerFilePath] string here = "")
        {
            return Path.Combine(Path.GetDirectoryName(here), "..", "..", "stubs", "tunnel", tunnel, "xml", "leapfrog_configuration.xml");
        }

        // This PC's address for one test class (slot): Tunnel.initialize asks Abort/Retry/Ignore
        // here (no 192.168.0.x interface), so a loopback address is set directly; one of this
        // process alone, which no tunnel stand-in or other test run sends to, and one a class, so
        // that one tunnel's ports are apart from another's.
        static readonly int id = System.Diagnostics.Process.GetCurrentProcess().Id;
        public static string Pc(int slot) { return "127." + slot + "." + (id / 250 % 250) + "." + (id % 250 + 2); }

        public static object Call(object o, string method, params object[] args) { return o.GetType().GetMethod(method, Private).Invoke(o, args); }
        public static object Get(object o, string field) { return o.GetType().GetField(field, Private).GetValue(o); }
        public static void Set(object o, string field, object value) { o.GetType().GetField(field, Private).SetValue(o, value); }

        // The main window's tunnel on this PC's address, its configuration loaded from a sample.
        public static Tunnel NewTunnel(AV6010Install form, string pc, string xmlPath)
        {
            Tunnel t = new Tunnel(form);
            Set(t, "m_strLocalIPAddr", pc);
            // The main window builds its tunnel in its Shown handler.
            Set(form, "m_hTunnel", t);
            if (xmlPath != null) Assert.Equal(0, Call(t, "LoadTunnelParameterDoc", xmlPath));
            return t;
        }

        // Builds the components while the devices' heartbeats arrive: the rangefinder (if any)
        // with a MAC of its kind other than the configured one, reporting 192.168.0.40 (nothing
        // is sent there), camera N as 127.0.0.(N+1).
        public static Tunnel Build(AV6010Install form, string pc, string xmlPath)
        {
            Tunnel t = NewTunnel(form, pc, xmlPath);
            XmlElement root = t.TunnelParameterXMLDoc.DocumentElement;
            List<byte[]> beats = new List<byte[]>();
            if (root["System_Configuration"].GetAttribute("Number_of_Rangers") != "0") beats.Add(Beat(69, 1, "00-0E-13-00-00-01", "192.168.0.40"));
            int n = 2;
            foreach (XmlElement c in root.SelectNodes("Camera_Configuration"))
                beats.Add(Beat(191, 60, c["Network"].GetAttribute("MAC_ID"), "127.0.0." + n++));
            bool stop = false;
            Thread sender = new Thread(() => { while (!stop) { Send(pc, 10002, beats.ToArray()); Thread.Sleep(200); } });
            sender.Start();
            int rc = t.CreateTunnelComponents();
            stop = true;
            sender.Join();
            Assert.Equal(0, rc);
            return t;
        }

        public static Ranger AddRanger(Tunnel t)
        {
            Ranger r = new Ranger(t);
            r.initialize();
            t.TunnelComponentCollection.Add(r.ComponentName, r);
            return r;
        }

        public static byte[] Beat(int size, int macAt, string mac, string ip)
        {
            byte[] b = new byte[size];
            Encoding.ASCII.GetBytes(mac).CopyTo(b, macAt);
            Encoding.ASCII.GetBytes(ip).CopyTo(b, macAt + 18);
            return b;
        }

        public static void Send(string pc, int port, params byte[][] datagrams)
        {
            using (UdpClient u = new UdpClient())
                foreach (byte[] b in datagrams) u.Send(b, b.Length, pc, port);
        }

        // A rangefinder focus datagram: type 65, then the values big-endian.
        public static byte[] Focus(params uint[] v)
        {
            byte[] b = new byte[1 + 4 * v.Length];
            b[0] = 65;
            for (int k = 0; k < 4 * v.Length; k++) b[1 + k] = (byte)(v[k / 4] >> (24 - 8 * (k % 4)));
            return b;
        }

        // Runs the action while the tunnel's FTP server takes one upload; returns the file stored.
        public static string ReceiveUpload(Action action)
        {
            TcpListener ftp = new TcpListener(IPAddress.Loopback, 21);
            ftp.Server.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.ReuseAddress, true);
            ftp.Start();
            string file = null;
            Thread server = new Thread(() => file = Serve(ftp));
            server.Start();
            try { action(); }
            finally { ftp.Stop(); server.Join(); }
            return file;
        }

        static string Serve(TcpListener ftp)
        {
            string file = null;
            try
            {
                using (TcpClient c = ftp.AcceptTcpClient())
                {
                    c.ReceiveTimeout = 20000;
                    StreamReader r = new StreamReader(c.GetStream());
                    StreamWriter w = new StreamWriter(c.GetStream()) { AutoFlush = true, NewLine = "\r\n" };
                    TcpListener data = null;
                    w.WriteLine("220 tunnel");
                    for (string line; (line = r.ReadLine()) != null; )
                    {
                        string cmd = line.Split(' ')[0].ToUpperInvariant();
                        if (cmd == "USER") w.WriteLine("331 password");
                        else if (cmd == "PASS") w.WriteLine("230 logged in");
                        else if (cmd == "PWD") w.WriteLine("257 \"/\"");
                        else if (cmd == "PASV")
                        {
                            data = new TcpListener(IPAddress.Loopback, 0);
                            data.Start();
                            int p = ((IPEndPoint)data.LocalEndpoint).Port;
                            w.WriteLine("227 Passive (127,0,0,1," + (p >> 8) + "," + (p & 255) + ")");
                        }
                        else if (cmd == "STOR")
                        {
                            w.WriteLine("150 send");
                            using (TcpClient d = data.AcceptTcpClient()) file = new StreamReader(d.GetStream()).ReadToEnd();
                            data.Stop();
                            w.WriteLine("226 stored");
                        }
                        else if (cmd == "QUIT") { w.WriteLine("221 bye"); break; }
                        else w.WriteLine("200 ok");
                    }
                }
            }
            catch (IOException) { }
            catch (SocketException) { }
            return file;
        }
    }
}

namespace System.Runtime.CompilerServices
{
    [AttributeUsage(AttributeTargets.Method)]
    internal sealed class ModuleInitializerAttribute : Attribute { }
}
