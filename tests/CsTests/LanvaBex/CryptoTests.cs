/*
 * Tests the library's internal crypto helpers by reflection. The assembly is found through a
 * public type, then each helper is reached by name. The main test parses the authorize header,
 * rebuilds the signed string from the header's own timestamp and nonce, and recomputes the HMAC
 * with the private key field. It checks that the result matches and that a changed key does not.
 */
using System;
using System.Reflection;
using System.Text.RegularExpressions;
using Xunit;

namespace CsTests.LanvaBex
{
    // LanvaBex's helpers are internal: the tests reach them by reflection.
    public class CryptoTests
    {
        static readonly Assembly Lib = typeof(global::LanvaBex.RemoteWakeInfo).Assembly;
        static readonly Type Crypto = Lib.GetType("LanvaBex.Crypto");

        /// <summary>
        /// Only public static methods are found. A missing name leaves GetMethod null, so the
        /// Invoke call throws instead of returning.
        /// </summary>
        static string Call(Type t, string name, params object[] args) =>
            (string)t.GetMethod(name, BindingFlags.Public | BindingFlags.Static).Invoke(null, args);

        [Fact]
        public void AuthorizeHeaderCarriesASignatureTheServerCanRecompute()
        {
            string header = Call(Crypto, "MakeAuthorizeData");
            // The fields must come in exactly this order and quoting, with an 18-digit timestamp
            // and nonce.
            var m = Regex.Match(header, "^signature_method=\"HMAC-SHA1\",timestamp=\"(\\d{18})\",nonce=\"(\\d{18})\",signature=\"([^\"]+)\"$");
            Assert.True(m.Success, header);
            // The header is expected to use the same value for timestamp and nonce.
            Assert.Equal(m.Groups[1].Value, m.Groups[2].Value);
            string key = (string)Crypto.GetField("PROGKEY", BindingFlags.NonPublic | BindingFlags.Static).GetValue(null);
            // The parameters are rebuilt in alphabetical key order (nonce, signature_method,
            // timestamp) and URL-encoded before being signed.
            string signed = Call(Crypto, "UrlEncodeUpperCase", "nonce=" + m.Groups[2].Value + "&signature_method=HMAC-SHA1&timestamp=" + m.Groups[1].Value);
            Assert.Equal(Call(Crypto, "doHMacSH1", signed, key), m.Groups[3].Value);
            // Signing with a changed key must give a different signature, so the match shows the
            // key was used.
            Assert.NotEqual(Call(Crypto, "doHMacSH1", signed, key + "x"), m.Groups[3].Value);
        }

        [Fact]
        public void UrlEncodeUpperCasesOnlyTheEscapes()
        {
            // Letters pass through unchanged, and "+", "=" and "/" become %2B, %3D and %2F with
            // upper-case hex digits.
            Assert.Equal("a%2Bb%3D%2Fc", Call(Crypto, "UrlEncodeUpperCase", "a+b=/c"));
        }

        [Fact]
        public void DllHelperWithoutPathGivesNothing()
        {
            object helper = Activator.CreateInstance(Lib.GetType("LanvaBex.DllImportHelper"));
            var getClass = helper.GetType().GetMethod("GetClassObject", new[] { typeof(string) });
            // A helper made by its parameterless constructor returns null here rather than
            // throwing.
            Assert.Null(getClass.Invoke(helper, new object[] { "Any.Class" }));
        }
    }
}
