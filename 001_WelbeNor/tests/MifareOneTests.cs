/*
 * Selects the card before every test, then writes and reads blocks and works a value block. The
 * parameters are key mode 60 or 61, then block number, then the six-byte key, so "6005" + Key
 * addresses block 05.
 */
using Xunit;

namespace WelbeNor.Tests
{
    public class MifareOneTests : IClassFixture<Service>
    {
        private const string Uid = "8E3B5C12";
        private const string Key = "FFFFFFFFFFFF";
        private readonly Service service;

        public MifareOneTests(Service service)
        {
            this.service = service;
            service.Connect();
            // Command 0x20 with 52 must answer with the card's UID.
            Assert.Equal(Service.Ok(0x20, Uid), service.Call(0x20, "52"));
        }

        [Fact]
        public void WritesAndReadsBlocksWithKeyAAndKeyBThenHaltsTheCard()
        {
            Assert.Equal(Service.Ok(0x23), service.Call(0x23, "6005" + Key + "00112233445566778899AABBCCDDEEFF"));
            Assert.Equal(Service.Ok(0x21, "00112233445566778899AABBCCDDEEFF"), service.Call(0x21, "6105" + Key));
            // Block 09 is written with mode 61 and read with 60, the reverse of block 05.
            Assert.Equal(Service.Ok(0x23), service.Call(0x23, "6109" + Key + "FFEEDDCCBBAA99887766554433221100"));
            Assert.Equal(Service.Ok(0x21, "FFEEDDCCBBAA99887766554433221100"), service.Call(0x21, "6009" + Key));

            // After the halt 0x29, selecting with 26 fails with -10 (F6), while 52 still finds the
            // card.
            Assert.Equal(Service.Ok(0x29), service.Call(0x29));
            Assert.Equal(Service.Err(0x20, -10), service.Call(0x20, "26"));
            Assert.Equal(Service.Ok(0x20, Uid), service.Call(0x20, "52"));
        }

        [Fact]
        public void KeepsAPurseThroughIncrementDecrementAndBackup()
        {
            // 0x12C is 300. Adding 0A (10) with 0x26 and taking 14 (20) with 0x27 gives 290, which
            // is 0x122.
            Assert.Equal(Service.Ok(0x24), service.Call(0x24, "6004" + Key + "0000012C"));
            Assert.Equal(Service.Ok(0x25, "0000012C"), service.Call(0x25, "6004" + Key));
            Assert.Equal(Service.Ok(0x26), service.Call(0x26, "6104" + Key + "0000000A"));
            Assert.Equal(Service.Ok(0x27), service.Call(0x27, "6004" + Key + "00000014"));
            Assert.Equal(Service.Ok(0x25, "00000122"), service.Call(0x25, "6004" + Key));
            // Copies block 04 to block 06, with no key in the parameters, so block 06 then reads
            // 290 as well.
            Assert.Equal(Service.Ok(0x28), service.Call(0x28, "0406"));
            Assert.Equal(Service.Ok(0x25, "00000122"), service.Call(0x25, "6106" + Key));
        }
    }
}
