/*
 * Checks the framing rules: commands before Connect fail with -100, a wrong length or unknown
 * command gets -2, a wrong key gets -14, and a frame without the 03 terminator gets no answer. Err
 * sends codes as one byte, so -2 is FE, -14 is F2 and -100 is 9C.
 */
using Xunit;

namespace WelbeNor.Tests
{
    public class FrameRuleTests : IClassFixture<Service>
    {
        private readonly Service service;

        public FrameRuleTests(Service service)
        {
            this.service = service;
        }

        [Fact]
        public void EveryReaderCommandAnswersPortNotOpenBeforeConnect()
        {
            // Closes the port first, since another test of this class may have opened it on the
            // shared service. This reply is not checked.
            service.Call(0x07);
            int[] commands =
            {
                0x05, 0x06, 0x07, 0x16, 0x17, 0x19, 0x1A, 0x1D, 0x20, 0x21, 0x23, 0x24, 0x25, 0x26, 0x27, 0x28,
                0x29, 0x33, 0x34, 0x35, 0x37, 0x38, 0x3A, 0x3B, 0x53, 0x54, 0x60, 0x61, 0x65, 0x66, 0x68, 0x69,
                0x6A, 0x6C, 0x70, 0x71, 0x72, 0x73, 0x74, 0x75, 0x76, 0x77, 0x78, 0x79, 0x7A, 0x7B, 0x7C, 0x7D,
                0x7E, 0x7F, 0x80, 0x81, 0x82, 0x86, 0x87, 0x88, 0x89, 0x8A, 0x8B
            };
            foreach (int command in commands)
            {
                Assert.Equal(Service.Err(command, -100), service.Call(command));
            }
        }

        [Fact]
        public void RejectsAWrongLengthAnUnknownCommandAndABadKeyMode()
        {
            service.Connect();
            // 0x06 takes no parameters, so one extra byte makes the length wrong.
            Assert.Equal(Service.Err(0x06, -2), service.Call(0x06, "00"));
            // 0x15 without the four parameter bytes that Connect sends is also a wrong length.
            Assert.Equal(Service.Err(0x15, -2), service.Call(0x15));
            Assert.Equal(Service.Err(0xF3, -2), service.Call(0xF3));
            Assert.Equal(Service.Ok(0x20, "8E3B5C12"), service.Call(0x20, "52"));
            // The MIFARE tests use 60 and 61 as the first byte; 62 must be rejected.
            Assert.Equal(Service.Err(0x21, -2), service.Call(0x21, "6204FFFFFFFFFFFF"));
        }

        [Fact]
        public void AnswersAuthenticationFailureForAWrongKey()
        {
            service.Connect();
            Assert.Equal(Service.Ok(0x20, "8E3B5C12"), service.Call(0x20, "52"));
            Assert.Equal(Service.Err(0x21, -14), service.Call(0x21, "6004FFFFFFFFFFFE"));
            // A write with a key other than the FFFFFFFFFFFF the MIFARE tests use fails the same
            // way. The 32 zeros are the 16 data bytes.
            Assert.Equal(Service.Err(0x23, -14), service.Call(0x23, "6104000000000000" + new string('0', 32)));
        }

        [Fact]
        public void GivesNoAnswerToAFrameWithoutItsTerminator()
        {
            // The frame ends in 04, not 03, and Post does not wait for an answer. Had the service
            // answered it, the next Call would read that stray reply, whose command byte
            // (characters 4 and 5) would be 06 instead of 07.
            service.Post("02010604");
            Assert.Equal("07", service.Call(0x07).Substring(4, 2));
        }
    }
}
