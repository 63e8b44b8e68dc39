/*
 * Checks reader-level answers: versions and serial, closing the port, replies kept apart for two
 * clients at once, and device actions that the service prints to its stderr, read through
 * Service.Logged. Each test calls Connect itself, since the first test closes the port on the
 * process shared by the class.
 */
using System.Linq;
using System.Net.WebSockets;
using System.Threading;
using System.Threading.Tasks;
using Xunit;

namespace WelbeNor.Tests
{
    public class DeviceTests : IClassFixture<Service>
    {
        private readonly Service service;

        public DeviceTests(Service service)
        {
            this.service = service;
        }

        [Fact]
        public void ConnectsReadsVersionsAndSerialThenClosesThePort()
        {
            service.Connect();
            Assert.Equal(Service.Ok(0x06, "0213"), service.Call(0x06));
            Assert.Equal(Service.Ok(0x16, "5231"), service.Call(0x16));
            Assert.Equal(Service.Ok(0x17, "314022071900002A"), service.Call(0x17));
            // After 0x07 the port is closed, so the next command fails with -100, sent as the byte
            // 9C.
            Assert.Equal(Service.Ok(0x07), service.Call(0x07));
            Assert.Equal(Service.Err(0x06, -100), service.Call(0x06));
        }

        [Fact]
        public void AnswersTwoClientsSendingAtOnceEachWithItsOwnReply()
        {
            service.Connect();
            using (var other = new ClientWebSocket())
            {
                other.ConnectAsync(service.Address, CancellationToken.None).Wait();
                // 02011603 is the frame Call(0x16) would build. A worker thread sends it 2000
                // times on the second client while the main client sends 0x06. Send reads the next
                // message on its own socket, so any reply routed to the wrong client fails an
                // assertion.
                Task<string[]> hardware = Task.Run(() => Enumerable.Range(0, 2000).Select(i => Service.Send(other, "02011603")).ToArray());
                for (int i = 0; i < 2000; i++)
                {
                    Assert.Equal(Service.Ok(0x06, "0213"), service.Call(0x06));
                }
                Assert.All(hardware.Result, reply => Assert.Equal(Service.Ok(0x16, "5231"), reply));
            }
        }

        [Fact]
        public void TellsTheReaderToBeepSetTheAntennaLightAndType()
        {
            service.Connect();
            Assert.Equal(Service.Ok(0x1D), service.Call(0x1D, "0A"));
            // Logged polls stderr for up to 50 × 100 ms. The byte 0A shows there as decimal 10.
            Assert.True(service.Logged("PelteNiaHID: beep 10"));
            Assert.Equal(Service.Ok(0x05), service.Call(0x05, "01"));
            Assert.True(service.Logged("PelteNiaHID: antenna 1"));
            // With three bytes instead of one, 0x05 is logged as a wait time, in hex.
            Assert.Equal(Service.Ok(0x05), service.Call(0x05, "0A1428"));
            Assert.True(service.Logged("PelteNiaHID: wait time 0A 14 28"));
            Assert.Equal(Service.Ok(0x6A), service.Call(0x6A, "02"));
            Assert.True(service.Logged("PelteNiaHID: light 2"));
            Assert.Equal(Service.Ok(0x3A), service.Call(0x3A, "41"));
            // The parameter 41 hex is logged as decimal 65.
            Assert.True(service.Logged("PelteNiaHID: reader type 65"));
        }
    }
}
