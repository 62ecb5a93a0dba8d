/*
 * Tests the web service controller outside any form. One test checks that its key decrypts to the
 * UTC time, this machine's name and the account; another checks that bad addresses and SOAP faults
 * become the client's own exceptions. FaultServer answers requests with the given fault texts, one
 * per request and in order, so the calls that use it must come in that order.
 */
using System;
using System.Globalization;
using System.Net;
using System.Text;
using System.Threading;
using System.Web.Services.Protocols;
using Dormevo.Controls;
using Dormevo.Controls.Exceptions;
using Dormevo.Utility.Encryption;
using Xunit;

namespace Dormevo.Tests
{
    public class ControllerTests
    {
        [Fact]
        public void TheKeyCarriesTheUtcTimeThisMachineAndTheAccount()
        {
            string account = Guid.NewGuid().ToString();
            string key = CustomEncryption.DecryptString(new WebServiceController { AccountId = account }.CreateKey(), "ENCRYPTION_KEY_PLACEHOLDER");
            // The key opens with three four-digit fields: the date length, the machine-name length
            // and the account length. With 0020 and 0008, the date is characters 12 to 31, the
            // machine name 32 to 39 and the account the rest.
            int dateLength = int.Parse(key.Substring(0, 4)), machineLength = int.Parse(key.Substring(4, 4));
            DateTime date = DateTime.Parse(key.Substring(12, dateLength), new CultureInfo("en-US"));
            // The key's time may be up to a second ahead of the clock or a minute behind.
            Assert.InRange(DateTime.UtcNow - date, TimeSpan.FromSeconds(-1), TimeSpan.FromMinutes(1));
            Assert.Equal(Environment.MachineName, key.Substring(12 + dateLength, machineLength));
            Assert.Equal(account, key.Substring(12 + dateLength + machineLength));
            // A GUID's default text is 36 characters long.
            Assert.Equal(36, int.Parse(key.Substring(8, 4)));
        }

        /// <summary>Answers one request after another with a SOAP fault carrying the next text.</summary>
        private static string FaultServer(params string[] faultStrings)
        {
            HttpListener listener = new HttpListener();
            listener.Prefixes.Add("http://localhost:9099/");
            listener.Start();
            // A background thread answers each request with HTTP 500 and a SOAP fault envelope,
            // then stops the listener after the last text.
            new Thread(() =>
            {
                foreach (string faultString in faultStrings)
                {
                    HttpListenerContext context = listener.GetContext();
                    byte[] body = Encoding.UTF8.GetBytes("<?xml version=\"1.0\" encoding=\"utf-8\"?><soap:Envelope xmlns:soap=\"http://schemas.xmlsoap.org/soap/envelope/\"><soap:Body><soap:Fault>" +
                        "<faultcode>Dormevo</faultcode><faultstring>" + faultString + "</faultstring></soap:Fault></soap:Body></soap:Envelope>");
                    context.Response.StatusCode = 500;
                    context.Response.ContentType = "text/xml; charset=utf-8";
                    context.Response.OutputStream.Write(body, 0, body.Length);
                    context.Response.Close();
                }
                listener.Stop();
            }).Start();
            // The listener's prefix is the root, so it also answers this path.
            return "http://localhost:9099/EnterpriseServices.asmx";
        }

        [Fact]
        public void FailuresMapToTheClientsExceptions()
        {
            WebServiceController controller = new WebServiceController { AccountId = Guid.NewGuid().ToString() };
            foreach (string url in new[] { "not a url", "ftp://localhost/x.asmx", "http://localhost:1/EnterpriseServices.asmx", "http://localhost:9096/MeldaLix/web.config" })
            {
                controller.WebServiceURL = url;
                Assert.Throws<UrlInvalidException>(() => controller.FillAppointments(DateTime.Today, DateTime.Today));
            }
            controller.WebServiceURL = FaultServer("License Error. The key supplied is invalid", "Concurrancy Violation", "Account rows cannot be added to the dataset!");
            // The faults are used in order: the license text must give DormevoLicenseException,
            // the concurrency text DBConcurrencyViolation, and the other text a SoapException or a
            // subclass.
            Assert.Throws<DormevoLicenseException>(() => controller.GetAccounts("", "admin", "password"));
            Assert.Throws<DBConcurrencyViolation>(() => controller.GetAccounts("", "admin", "password"));
            Assert.ThrowsAny<SoapException>(() => controller.GetAccounts("", "admin", "password"));
        }
    }
}
