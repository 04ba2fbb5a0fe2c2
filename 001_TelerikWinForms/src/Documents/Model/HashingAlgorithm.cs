namespace Telerik.WinForms.Documents.Model
{
    /// <summary>
    /// The hash of a protected document's password; the values are the cryptAlgorithmSid numbers the document
    /// formats store.
    /// </summary>
    public enum HashingAlgorithm
    {
        MD2 = 1,
        MD4 = 2,
        MD5 = 3,
        SHA1 = 4,
        MAC = 5,
        RIPEMD = 6,
        RIPEMD160 = 7,
        HMAC = 9,
        SHA256 = 12,
        SHA384 = 13,
        SHA512 = 14,
    }
}
