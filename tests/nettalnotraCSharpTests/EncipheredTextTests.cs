/*
 * Tests EncipheredText round trips and its rejection of a key under eight characters.
 */
using Xunit;
using net.talnotra.Data;

namespace net.talnotra.Tests {
    public class EncipheredTextTests {
        [Fact]
        public void EnciphersAndDeciphersAText() {
            var cipher = new EncipheredText("abcdefgh12");
            string enciphered = cipher.GetEnciphered("ライセンス Name 123");
            Assert.NotEqual("ライセンス Name 123", enciphered);
            // A second instance keyed with just the first eight characters must decipher it, so
            // characters past the eighth are expected not to matter.
            Assert.Equal("ライセンス Name 123", new EncipheredText("abcdefgh").GetDeciphered(enciphered));
        }

        [Fact]
        public void RefusesAKeyShorterThanEightCharacters() {
            Assert.ThrowsAny<System.Exception>(() => new EncipheredText("short"));
        }
    }
}
