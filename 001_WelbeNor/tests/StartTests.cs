/*
 * Checks the first answer of a freshly started service.
 */
using Xunit;

namespace WelbeNor.Tests
{
    public class StartTests : IClassFixture<Service>
    {
        private readonly Service service;

        public StartTests(Service service)
        {
            this.service = service;
        }

        [Fact]
        public void AnswersAFrameBeforeAnyConnectWithPortNotOpen()
        {
            // Same as Err(0x06, -100), where -100 goes out as the byte 9C.
            Assert.Equal("0202069C03", service.Send("02010603"));
        }
    }
}
