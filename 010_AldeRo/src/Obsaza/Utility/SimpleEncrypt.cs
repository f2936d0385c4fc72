namespace Obsaza.Utility
{
    /// <summary>
    /// The engine's SimpleEncrypt is used as an instance, StringEncrypt/StringDecrypt(text[, key]),
    /// on the same registry values that the client writes through WeldeBex.CRijndael, so it is
    /// that class under the engine's name.
    /// </summary>
    internal class SimpleEncrypt : WeldeBex.CRijndael
    {
    }
}
