// Test fixture: starts the LCA service replacement (stubs/LcaService) on a free loopback port and points Seltator at it.
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Threading;
using Seltator;
using Seltator.Properties;
using Xunit;

namespace Seltator.Tests
{
    /// <summary>
    /// This ties the collection name "service" to ServiceFixture. xUnit creates one fixture for the
    /// whole collection and disposes it after the collection's last test.
    /// </summary>
    [CollectionDefinition("service")]
    public class ServiceCollection : ICollectionFixture<ServiceFixture>
    {
    }

    /// <summary>
    /// Starts LcaService.exe as a child process on a free loopback port and points
    /// Settings.Default.ServiceUrl at it. It also keeps this run's files in a scratch folder under
    /// the temp path.
    /// </summary>
    public class ServiceFixture : IDisposable
    {
        /// <summary>
        /// These credentials go to the service on its command line, and LogIn signs in with the
        /// same pair.
        /// </summary>
        public const string UserName = "tester", Password = "s3cret";
        private readonly Process service;

        /// <summary>
        /// Each fixture gets its own folder because the GUID has 32 hex digits and no dashes;
        /// Dispose deletes it.
        /// </summary>
        public string Root { get; } = Path.Combine(Path.GetTempPath(), "seltator-tests-" + Guid.NewGuid().ToString("N"));
        public string Appdata => Path.Combine(Root, "appdata");
        public string BaseUrl { get; }
        /// <summary>
        /// The cache file sits next to the Interface assembly, not under Root, so Dispose leaves it
        /// alone. The constructor removes it instead, and RuleTests reaches it through this static
        /// property.
        /// </summary>
        public static string CachePath => Path.Combine(Path.GetDirectoryName(typeof(Interface).Assembly.Location), "cache.bin");

        public ServiceFixture()
        {
            Directory.CreateDirectory(Appdata);
            // Sets Appdata to the scratch folder, which Upload also builds on.
            Environment.SetEnvironmentVariable("Appdata", Appdata);
            // Keeps Mono's user.config (the saved login) inside the scratch folder.
            Environment.SetEnvironmentVariable("XDG_DATA_HOME", Path.Combine(Root, "data"));
            File.Delete(CachePath);

            // Port 0 lets the operating system choose a free port. The probe is stopped at once so
            // that the service can bind that port.
            var probe = new TcpListener(IPAddress.Loopback, 0);
            probe.Start();
            var port = ((IPEndPoint)probe.LocalEndpoint).Port;
            probe.Stop();

            var exe = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "LcaService.exe");
            var args = $"{port} {UserName} {Password}";
            // On Windows the exe runs directly; elsewhere it runs through mono, with the exe path
            // quoted in case it contains spaces.
            var onWindows = Environment.OSVersion.Platform == PlatformID.Win32NT;
            service = Process.Start(new ProcessStartInfo(onWindows ? exe : "mono", onWindows ? args : $"\"{exe}\" {args}")
            {
                UseShellExecute = false,
                RedirectStandardOutput = true
            });
            BaseUrl = $"http://127.0.0.1:{port}/";
            Settings.Default.ServiceUrl = BaseUrl;

            // Waits until the port accepts a TCP connection, checking every 200 ms for up to 150
            // retries, about 30 seconds. On the next failure, or on any failure once the process
            // has exited, the filter lets the SocketException escape and construction fails.
            for (var i = 0; ; i++)
            {
                try
                {
                    using (var c = new TcpClient())
                    {
                        c.Connect(IPAddress.Loopback, port);
                    }
                    break;
                }
                catch (SocketException) when (i < 150 && !service.HasExited)
                {
                    Thread.Sleep(200);
                }
            }
        }

        /// <summary>
        /// Path of LCA.xlsx in Seltator\LCA2021 under the scratch Appdata folder, joined with
        /// backslash separators.
        /// </summary>
        public string Upload => Appdata + @"\Seltator\LCA2021\LCA.xlsx";

        /// <summary>
        /// Fails the calling test when ApiLogin returns null for the fixture's credentials.
        /// </summary>
        public void LogIn() => Assert.NotNull(new Interface().ApiLogin(UserName, Password));

        /// <summary>Concrete (matched, M3), gypsum board (matched, M2), an unknown material (ignored), a door (matched, UNIT).</summary>
        public static List<MaterialInfo> Materials() => new List<MaterialInfo>
        {
            new MaterialInfo(101, -2000011) { Category = "Walls", Class = "Wall", Family = "Basic Wall", Type = "Ext 200", Material = "Concrete C30/37", Unit = "M3", Quantity = 10, Volume = 10, Thickness = 200, IsValidThickness = true, ExtraInfo = { ["Mark"] = "W1" } },
            new MaterialInfo(102, -2000011) { Category = "Walls", Class = "Wall", Family = "Basic Wall", Type = "Int 100", Material = "Gypsum board", Unit = "M2", Quantity = 20, Area = 20, Thickness = 12.5 },
            new MaterialInfo(103, -2000032) { Category = "Floors", Class = "Floor", Family = "Floor", Type = "Generic", Material = "Mystery stuff", Unit = "M3", Quantity = 3, Volume = 3, Thickness = 300 },
            new MaterialInfo(104, -2000023) { Category = "Doors", Class = "FamilyInstance", Family = "Single", Type = "900", Material = "Door leaf", Unit = "UNIT", Quantity = 2, Pcs = 2 }
        };

        /// <summary>
        /// Kills the service only while it is still running, then removes the scratch folder. An
        /// IOException during deletion is ignored, so teardown does not fail.
        /// </summary>
        public void Dispose()
        {
            if (!service.HasExited)
            {
                service.Kill();
            }
            service.Dispose();
            try
            {
                Directory.Delete(Root, true);
            }
            catch (IOException)
            {
            }
        }
    }
}
