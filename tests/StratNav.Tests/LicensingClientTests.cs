/*
 * Tests the licensing client end to end against a local HTTP server on a free loopback port, along
 * with its standalone pieces: the list-view comparer and the version and date rules. Integrate
 * resets AutoMapper and calls Host.Integrate with a WebClient aimed at that server, the public
 * half of a fresh RSA key and the user's isolated store, so any test that uses the client calls it
 * first. SignedLicense signs with the private half the way the client is expected to verify.
 * Dispose deletes every licence file in the store, so the next test's LicenseManager.Initialize
 * does not read them.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.IO.IsolatedStorage;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Security.Cryptography;
using System.Text;
using System.Threading;
using System.Windows.Forms;
using AutoMapper;
using Newtonsoft.Json;
using SolroTo.Licensing.Client.Contracts;
using SolroTo.Licensing.Client.Contracts.Data;
using SolroTo.Licensing.Client.Data.Adapters;
using SolroTo.Licensing.Client.Data.Services;
using SolroTo.Licensing.Client.License;
using SolroTo.Licensing.Client.License.Extensions;
using SolroTo.Licensing.Client.License.Features;
using SolroTo.Licensing.Client.License.FormData;
using SolroTo.Licensing.Client.License.RuleEngine;
using Xunit;
using LicenseConstants = SolroTo.Licensing.Client.License.Constants;

namespace StratNav.Tests
{
    // The licensing client keeps its wiring in static slots (FlowEntryPoints, Mapper, LicenseManager).
    public class LicensingClientTests : IDisposable
    {
        /// <summary>
        /// Created for each test instance. Its public key goes to the client and its private key
        /// signs licences and .dat files, so signatures made here verify only against this
        /// instance's key.
        /// </summary>
        readonly RSACryptoServiceProvider signer = new RSACryptoServiceProvider(1024);
        /// <summary>
        /// The per-user, per-assembly isolated store persists between runs, which is why Dispose
        /// clears the licence files from it.
        /// </summary>
        readonly IsolatedStorageFile store = IsolatedStorageFile.GetUserStoreForAssembly();
        LicenseServerStandIn server;
        WebClient client;

        public void Dispose()
        {
            // Uses the same store and storage path that the client reads licences from.
            var adapter = new LicenseFileSystemAdapter(store, LicenseConstants.LicenseStoragePath);
            adapter.TryDeleteLicenseFiles(adapter.GetAllLicenseFileNames().ToList());
            client?.Dispose();
            server?.Dispose();
        }

        // Wires the client as StratNav's LicenseClient does, against a local stand-in server.
        void Integrate(Func<string, string, string> answer)
        {
            server = new LicenseServerStandIn(answer);
            client = new WebClient { BaseAddress = server.Url, Encoding = Encoding.UTF8, Proxy = null };
            // Mapper is static and shared by all tests. Resetting it before Host.Integrate means
            // each test starts from an empty mapping configuration.
            Mapper.Reset();
            // ToXmlString(false) exports only the public parameters, so the client can check
            // signatures but cannot make them.
            Host.Integrate(client, signer.ToXmlString(false), store, "");
        }

        /// <summary>
        /// RSA signature over a SHA-512 hash, returned as Base64. The OID string passed to SignData
        /// selects the hash.
        /// </summary>
        string Sign(byte[] data) => Convert.ToBase64String(signer.SignData(data, CryptoConfig.MapNameToOID("SHA512")));

        /// <summary>
        /// Builds an activated licence for the current client id. The .dat bytes are signed on
        /// their own; then the whole LicenseInformation is serialized to JSON, UTF-8 encoded and
        /// Base64-encoded, and that Base64 text, not the JSON, is signed. The start lies 30 days
        /// back, so endsAt decides whether the date rule passes.
        /// </summary>
        ActivatedLicense SignedLicense(DateTime endsAt)
        {
            var dat = new byte[] { 1, 2, 3 };
            var info = new LicenseInformation
            {
                Id = "L1", ActivationId = "A1", ClientId = GetClientId.Current(),
                StartsAt = DateTime.UtcNow.AddDays(-30), EndsAt = endsAt, Version = "1.0.0.0",
                DatFile = Convert.ToBase64String(dat), DatFileSignature = Sign(dat), DatFileName = "x.dat"
            };
            var text = Convert.ToBase64String(Encoding.UTF8.GetBytes(JsonConvert.SerializeObject(info)));
            return new ActivatedLicense { LicenseInformation = text, Signature = Sign(Encoding.UTF8.GetBytes(text)) };
        }

        void StoreAndLoad(ActivatedLicense license, string activationStatus)
        {
            Integrate((method, path) => path.StartsWith("api/licenseinformation/VersionById/") ? "1.0.0.0"
                : path == "api/activation/A1" ? activationStatus : null);
            new LicenseFileSystemAdapter(store, LicenseConstants.LicenseStoragePath).WriteActivatedLicenseToDisk(license);
            // Initialize reads the file written just before, so the write must come first.
            LicenseManager.Initialize();
        }

        /// <summary>The licence list sorted by its version column: "1.2.3" comes before "1.10.0", though both also read as
        /// dates (1 Feb 2003, 1 Oct 2000).</summary>
        [Fact]
        public void LicenseList_SortsTheVersionColumnByVersion()
        {
            // Under de-DE both version strings can be parsed as dates, which is the case this test
            // guards. The thread's culture is restored in finally, so later tests on this thread
            // keep their own culture.
            var culture = Thread.CurrentThread.CurrentCulture;
            Thread.CurrentThread.CurrentCulture = new System.Globalization.CultureInfo("de-DE");
            try
            {
                var a = new ListViewItem(new[] { "A", "1.2.3" });
                var b = new ListViewItem(new[] { "B", "1.10.0" });
                // Column 1 is the version sub-item. As versions 1.2.3 < 1.10.0, while as plain
                // text "1.10.0" sorts first because '1' < '2'.
                Assert.True(new ListViewItemComparer(1, SortOrder.Ascending).Compare(a, b) < 0);
                Assert.True(new ListViewItemComparer(1, SortOrder.Descending).Compare(a, b) > 0);
            }
            finally { Thread.CurrentThread.CurrentCulture = culture; }
        }

        [Fact]
        public void Activation_RefusedByServer_ReportsRefusalAndKeepsDialogOpen()
        {
            string body = null;
            Integrate((method, path) =>
            {
                // LastBody is set on the server thread just before answer runs, so this captures
                // the body of the request being answered.
                body = server.LastBody;
                // Only POST api/activation gets an answer: an InvalidLicense status and no
                // licence.
                return method == "POST" && path == "api/activation" ? "{\"Status\":\"InvalidLicense\",\"ActivatedLicense\":null}" : null;
            });

            var response = ActivateLicense.Create(new LicenseService(client)).ExecuteFeature(
                new LicenseActivateFormData { Name = "N", CompanyName = "C", EmailAddress = "e@x", LicenseKey = "KEY-1" });

            Assert.Equal(ActivationStatus.InvalidLicense, response.Status);
            Assert.Null(response.ActivatedLicense);
            // ToDialogResult maps the refusal to None, which is the result that keeps the dialog
            // open.
            Assert.Equal(DialogResult.None, response.Status.ToDialogResult());
            // The posted body deserializes as an ActivationRequest that carries the key entered in
            // the form.
            Assert.Equal("KEY-1", JsonConvert.DeserializeObject<ActivationRequest>(body).LicenseKey);
        }

        [Fact]
        public void Initialize_StoredSignedLicense_IsValidWhileServerConfirmsActivation()
        {
            // The licence ends in 30 days and the server confirms the activation, so every rule
            // should pass.
            StoreAndLoad(SignedLicense(DateTime.UtcNow.AddDays(30)), "true");

            var license = Assert.Single(LicenseManager.AllLicenseInformations);
            Assert.Equal("L1", license.Id);
            Assert.True(license.IsValid);
            Assert.Equal(new Version(1, 0, 0, 0), license.CurrentServerVersion);
        }

        [Fact]
        public void Initialize_ActivationRemovedOnServer_MarksLicenseDeleted()
        {
            // Same licence, but the server answers "false" for A1's activation.
            StoreAndLoad(SignedLicense(DateTime.UtcNow.AddDays(30)), "false");

            var license = Assert.Single(LicenseManager.AllLicenseInformations);
            Assert.False(license.IsValid);
            Assert.True(license.ActivationWasDeleted);
        }

        [Fact]
        public void Initialize_ExpiredOrTamperedLicense_StaysInvalidWhileOnline()
        {
            var tampered = SignedLicense(DateTime.UtcNow.AddDays(30));
            // The licence ending in 30 days gets the signature of a different licence ending in
            // 300 days, so its text no longer matches its signature.
            tampered.Signature = SignedLicense(DateTime.UtcNow.AddDays(300)).Signature;
            StoreAndLoad(tampered, "true");
            // A second, properly signed licence that ended a day ago is written next to the first,
            // and Initialize runs again. Both licences are then expected to be listed, and both
            // invalid.
            new LicenseFileSystemAdapter(store, LicenseConstants.LicenseStoragePath).WriteActivatedLicenseToDisk(SignedLicense(DateTime.UtcNow.AddDays(-1)));
            LicenseManager.Initialize();

            Assert.Equal(2, LicenseManager.AllLicenseInformations.Count);
            Assert.All(LicenseManager.AllLicenseInformations, license => Assert.False(license.IsValid));
        }

        [Fact]
        public void VersionRules_CompareThreeDigitsAgainstProgramAndAllFourAgainstServer()
        {
            var rules = Rule.CreateRuleSet().ToList();
            rules.AddVersionMustBeLowerOrEqualProgramVersion(new Version(2, 1, 0, 9), new Version(2, 1, 0, 0));
            Assert.True(rules.AreValid());
            Assert.False(rules.AreInvalidForReason(NegativeResultReason.OutdatedLicenseVersion));

            rules.AddVersionMustBeServerVersionRule(new Version(2, 1, 0, 9), new Version(2, 1, 0, 0));
            rules.AddVersionMustBeLowerOrEqualProgramVersion(new Version(2, 2, 0), new Version(2, 1, 9));
            Assert.False(rules.AreValid());
            Assert.True(rules.AreInvalidForReason(NegativeResultReason.OutdatedLicenseVersion));
            Assert.True(rules.AreInvalidForReason(NegativeResultReason.OutdatedProgramVersion));
        }

        [Fact]
        public void DateRule_BoundsAreInclusive()
        {
            var start = new DateTime(2024, 1, 1);
            var end = new DateTime(2024, 12, 31);
            var rules = Rule.CreateRuleSet().ToList();
            // A check time equal to the end passes. The rule added next, one second past the end,
            // fails with DateIsInvalid.
            rules.AddDateMustBeValidRule(start, end, end);
            Assert.True(rules.AreValid());
            rules.AddDateMustBeValidRule(start, end, end.AddSeconds(1));
            Assert.True(rules.AreInvalidForReason(NegativeResultReason.DateIsInvalid));
        }

        // Answers each request with answer(method, path) as text, or 404 when it gives null.
        sealed class LicenseServerStandIn : IDisposable
        {
            readonly HttpListener listener = new HttpListener();
            public string Url { get; }
            public string LastBody { get; private set; }

            /// <summary>
            /// A TcpListener on port 0 gets a free port from the system and is stopped again; its
            /// port number then goes into the HttpListener's prefix.
            /// </summary>
            public LicenseServerStandIn(Func<string, string, string> answer)
            {
                var probe = new TcpListener(IPAddress.Loopback, 0);
                probe.Start();
                var port = ((IPEndPoint)probe.LocalEndpoint).Port;
                probe.Stop();
                Url = $"http://127.0.0.1:{port}/";
                listener.Prefixes.Add(Url);
                listener.Start();
                // A background thread serves one request at a time until Close makes GetContext
                // throw, which ends the loop. As a background thread it never keeps the test
                // process alive.
                new Thread(() =>
                {
                    while (listener.IsListening)
                    {
                        HttpListenerContext context;
                        try { context = listener.GetContext(); } catch { return; }
                        using (var reader = new StreamReader(context.Request.InputStream)) LastBody = reader.ReadToEnd();
                        // The path is passed without its leading slash, so "/api/activation"
                        // arrives as "api/activation".
                        var text = answer(context.Request.HttpMethod, context.Request.Url.AbsolutePath.TrimStart('/'));
                        context.Response.StatusCode = text == null ? 404 : 200;
                        var bytes = Encoding.UTF8.GetBytes(text ?? "");
                        context.Response.OutputStream.Write(bytes, 0, bytes.Length);
                        context.Response.Close();
                    }
                }) { IsBackground = true }.Start();
            }

            public void Dispose() => listener.Close();
        }
    }
}
