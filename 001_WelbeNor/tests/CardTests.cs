/*
 * Sends command frames for several card types and checks each reply, either exactly against
 * Service.Ok or as any nonzero status through Service.Refused. Most sequences write data, read it
 * back, then lock or disable something and expect the next such command to be refused. Where a
 * reply holds bytes that change from call to call, only its length, command, status and terminator
 * are checked. Tests share one service process through the class fixture, so blocks written or
 * locked in one test stay that way for later tests of the class.
 */
using Xunit;

namespace WelbeNor.Tests
{
    public class CardTests : IClassFixture<Service>
    {
        /// <summary>
        /// Eight-byte UID that command 0x70 is expected to report. An address that differs from it
        /// only in its last digit must be refused.
        /// </summary>
        private const string VicinityUid = "E00401005B2C1866";
        private readonly Service service;

        /// <summary>
        /// Runs before every test: xUnit builds a new instance per test but shares the Service
        /// fixture, so the port is opened again each time.
        /// </summary>
        public CardTests(Service service)
        {
            this.service = service;
            service.Connect();
        }

        [Fact]
        public void ResetsTypeBAndTypeACpuCardsAndRunsApdus()
        {
            // Call(0x3B, "01") sends 02023B0103. The expected reply has 12 data bytes, so its
            // length byte is 12 + 2 = 0E.
            Assert.Equal(Service.Ok(0x3B, "501D6A330800000000007181"), service.Call(0x3B, "01"));
            Assert.Equal(Service.Ok(0x53, "0A788070022090000000"), service.Call(0x53, "52"));
            // Length 0C means 10 data bytes after the status: 8 that vary between calls, then 9000
            // just before the 03 terminator.
            string challenge = service.Call(0x54, "0084000008");
            Assert.StartsWith("020C5400", challenge);
            Assert.EndsWith("900003", challenge);
            Assert.Equal(Service.Ok(0x54, "9000"), service.Call(0x54, "00A4040002A000"));
            Assert.Equal(Service.Ok(0x54, "6D00"), service.Call(0x54, "00B0000010"));
        }

        [Fact]
        public void SelectsWritesAndReadsAnUltralightNtag()
        {
            Assert.Equal(Service.Ok(0x33, "046F218A325E80"), service.Call(0x33, "52"));
            Assert.Equal(Service.Ok(0x35), service.Call(0x35, "0501020304"));
            Assert.Equal(Service.Ok(0x35), service.Call(0x35, "06A0B0C0D0"));
            // Reading from block 04 returns four 4-byte blocks, 04 to 07. The two written blocks
            // sit between two untouched zero blocks.
            Assert.Equal(Service.Ok(0x34, "00000000" + "01020304" + "A0B0C0D0" + "00000000"), service.Call(0x34, "04"));
            // The two parameter bytes give a first and last block, inclusive, so 05 to 06 returns
            // both written blocks, 8 bytes.
            Assert.Equal(Service.Ok(0x88, "01020304A0B0C0D0"), service.Call(0x88, "0506"));
            Assert.Equal(Service.Ok(0x89, "010000"), service.Call(0x89));
            Assert.Equal(Service.Ok(0x86), service.Call(0x86, "00"));
            // Only parameter 00 is accepted; 01 must come back with a nonzero status.
            service.Refused(0x86, "01");
            Assert.Equal(Service.Ok(0x87, "0004040201000F03"), service.Call(0x87));
            Assert.Equal(Service.Ok(0x8A, "0000"), service.Call(0x8A, "FFFFFFFF"));
            service.Refused(0x8A, "12345678");
            // Length 22 means 32 data bytes, whose contents the test leaves unchecked.
            Assert.StartsWith("02228B00", service.Call(0x8B));
        }

        [Fact]
        public void SelectsAnStCardReadsWritesAndLocksItsBlocks()
        {
            // Length 03 leaves one data byte, which is not checked.
            Assert.StartsWith("02036000", service.Call(0x60));
            Assert.Equal(Service.Ok(0x68, "D0021A4C77109305"), service.Call(0x68));
            Assert.Equal(Service.Ok(0x66), service.Call(0x66, "0A11223344"));
            Assert.Equal(Service.Ok(0x65, "11223344"), service.Call(0x65, "0A"));

            // After 0x6C, a rewrite of block 0A is refused. After 0x69 with 02, block 14 also
            // refuses a write while block 28 still accepts one.
            Assert.Equal(Service.Ok(0x6C), service.Call(0x6C, "00040000"));
            service.Refused(0x66, "0A55667788");
            Assert.Equal(Service.Ok(0x69), service.Call(0x69, "02"));
            service.Refused(0x66, "1455667788");
            Assert.Equal(Service.Ok(0x66), service.Call(0x66, "2855667788"));
            // The refused writes must have left block 0A unchanged.
            Assert.Equal(Service.Ok(0x65, "11223344"), service.Call(0x65, "0A"));

            Assert.Equal(Service.Ok(0x61), service.Call(0x61));
            // Once 0x61 has succeeded, reading block 0A is refused.
            service.Refused(0x65, "0A");
        }

        [Fact]
        public void WorksAnIso15693TagAndItsEas()
        {
            // Leading parameters for commands addressed to this tag: the byte 22 followed by its
            // UID.
            string tag = "22" + VicinityUid;
            Assert.Equal(Service.Ok(0x70, "00" + VicinityUid), service.Call(0x70));
            Assert.Equal(Service.Ok(0x75), service.Call(0x75, tag + "02" + "CAFEBABE"));
            // Returns the four written bytes followed by four zero bytes.
            Assert.Equal(Service.Ok(0x74, "CAFEBABE00000000"), service.Call(0x74, tag + "0202"));
            Assert.Equal(Service.Ok(0x76), service.Call(0x76, tag + "02"));
            // After 0x76 on block 02, any write to that block is refused, whatever the data.
            service.Refused(0x75, tag + "02" + "00000000");
            Assert.Equal(Service.Ok(0x7C, "0100"), service.Call(0x7C, tag + "0202"));

            // 0x77 is accepted once. After 0x78 a second 0x77 is refused, and 0x79 with 0x7A
            // behave the same way.
            Assert.Equal(Service.Ok(0x77), service.Call(0x77, tag + "07"));
            Assert.Equal(Service.Ok(0x78), service.Call(0x78, tag));
            service.Refused(0x77, tag + "08");
            Assert.Equal(Service.Ok(0x79), service.Call(0x79, tag + "05"));
            Assert.Equal(Service.Ok(0x7A), service.Call(0x7A, tag));
            service.Refused(0x79, tag + "06");
            // The reply echoes the values set above: 07 given to 0x77, then the UID, then 05 given
            // to 0x79.
            Assert.Equal(Service.Ok(0x7B, "07" + VicinityUid + "05071B03"), service.Call(0x7B, tag));

            // After 0x71 with the UID, 0x70 is refused. After 0x72 it answers again, now with 05
            // before the UID, and it still does so after 0x71 followed by 0x73.
            Assert.Equal(Service.Ok(0x71), service.Call(0x71, VicinityUid));
            service.Refused(0x70);
            Assert.Equal(Service.Ok(0x72), service.Call(0x72, VicinityUid));
            Assert.Equal(Service.Ok(0x70, "05" + VicinityUid), service.Call(0x70));
            Assert.Equal(Service.Ok(0x71), service.Call(0x71, VicinityUid));
            Assert.Equal(Service.Ok(0x73), service.Call(0x73, tag));
            Assert.Equal(Service.Ok(0x70, "05" + VicinityUid), service.Call(0x70));
            // Same prefix, but the last UID digit is 67 instead of 66.
            service.Refused(0x7B, "22E00401005B2C1867");

            // 0x80 works only after 0x7D, where its reply has 8 data bytes (length 0A). After 0x7E
            // and 0x7F, both 0x80 and a second 0x7D are refused.
            service.Refused(0x80, tag);
            Assert.Equal(Service.Ok(0x7D), service.Call(0x7D, tag));
            Assert.StartsWith("020A8000", service.Call(0x80, tag));
            Assert.Equal(Service.Ok(0x7E), service.Call(0x7E, tag));
            Assert.Equal(Service.Ok(0x7F), service.Call(0x7F, tag));
            service.Refused(0x7D, tag);
            service.Refused(0x80, tag);
        }

        [Fact]
        public void ResetsSamsRunsTheirApdusAndReadsFelicaAndNameCardUids()
        {
            // Both 0x37 with 00 and 0x19 with 03 must return this same answer.
            const string atr = "3B6A00008065A20101013D72D6";
            Assert.Equal(Service.Ok(0x37, atr), service.Call(0x37, "00"));
            // Length 08 leaves four varying bytes before the 9000 status.
            string challenge = service.Call(0x38, "0084000004");
            Assert.StartsWith("02083800", challenge);
            Assert.EndsWith("900003", challenge);
            Assert.Equal(Service.Ok(0x19, atr), service.Call(0x19, "03"));
            // Leading byte 03 (or 01) is accepted and 04 refused, by 0x19 and 0x1A alike.
            service.Refused(0x19, "04");
            Assert.Equal(Service.Ok(0x1A, "9000"), service.Call(0x1A, "0100A4000000"));
            service.Refused(0x1A, "0400A4000000");
            Assert.Equal(Service.Ok(0x81, "012E4CD50A091377"), service.Call(0x81));
            // These are the same four bytes that command 0x20 returns in the MIFARE tests.
            Assert.Equal(Service.Ok(0x82, "8E3B5C12"), service.Call(0x82, "00"));
        }
    }
}
