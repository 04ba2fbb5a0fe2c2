// Gap: the licence code's Windows calls (advapi32 CryptoAPI MD5, kernel32 GetLastError) done through .NET, with the
// same signatures and results (a provider handle, a hash handle, 16 digest bytes), so the check really runs here.
using System.Collections.Generic;
using System.Security.Cryptography;
using System.Text;

internal partial class c__n_internal_licensing
{
    /// <summary>
    /// Failing calls store these error codes in lastError.
    /// </summary>
    const uint CALG_MD5 = 32771, HP_HASHVAL = 2, NTE_BAD_ALGID = 0x80090008, NTE_BAD_HASH = 0x80090002;
    /// <summary>
    /// Maps each open hash handle to the bytes fed into it so far. The MD5 is computed only when
    /// the value is read. Locking on this dictionary also guards nextHandle.
    /// </summary>
    static readonly Dictionary<uint, List<byte>> hashes = new Dictionary<uint, List<byte>>();
    /// <summary>
    /// Provider and hash handles share one counter that starts at 1, so 0 is never issued.
    /// lastError keeps the code of the latest failure and is not cleared when a later call
    /// succeeds.
    /// </summary>
    static uint nextHandle = 1, lastError;

    /// <summary>
    /// Every call hands out a fresh handle and succeeds; the container, provider, type and flags
    /// are not looked at.
    /// </summary>
    public static short __PBExternal_cryptacquirecontexta(ref uint hprov, StringBuilder pszcontainer, StringBuilder pszprovider, uint dwprovtype, uint dwflags)
    {
        lock (hashes) hprov = nextHandle++;
        return 1;
    }

    public static short __PBExternal_cryptreleasecontext(uint hprov, uint dwflags) { return 1; }

    /// <summary>
    /// Only MD5 is accepted; any other algorithm returns 0. The provider handle is not checked.
    /// </summary>
    public static short __PBExternal_cryptcreatehash(uint hprov, ushort algid, uint hkey, uint dwflags, ref uint phhash)
    {
        if (algid != CALG_MD5) { lastError = NTE_BAD_ALGID; return 0; }
        lock (hashes) { phhash = nextHandle++; hashes[phhash] = new List<byte>(); }
        return 1;
    }

    /// <summary>
    /// Appends the smaller of dwdatalen and the array's length, so dwdatalen 10 with a 4-byte array
    /// adds 4 bytes.
    /// </summary>
    public static short __PBExternal_crypthashdata(uint hhash, byte[] pbdata, uint dwdatalen, uint dwflags)
    {
        lock (hashes)
        {
            List<byte> data;
            if (!hashes.TryGetValue(hhash, out data)) { lastError = NTE_BAD_HASH; return 0; }
            for (int i = 0; i < dwdatalen && i < pbdata.Length; i++) data.Add(pbdata[i]);
        }
        return 1;
    }

    /// <summary>
    /// Returns 1 when the handle was open and 0 otherwise, without setting lastError.
    /// </summary>
    public static short __PBExternal_cryptdestroyhash(uint hhash) { lock (hashes) return (short)(hashes.Remove(hhash) ? 1 : 0); }

    /// <summary>
    /// The hash stays open, so reading it again gives the digest of all bytes appended up to then.
    /// </summary>
    public static short __PBExternal_cryptgethashparam(uint hhash, uint dwparam, byte[] pbdata, ref uint pdwdatalen, uint dwflags)
    {
        List<byte> data;
        lock (hashes) if (!hashes.TryGetValue(hhash, out data) || dwparam != HP_HASHVAL) { lastError = NTE_BAD_HASH; return 0; }
        byte[] digest;
        using (var md5 = MD5.Create()) digest = md5.ComputeHash(data.ToArray());
        // A missing or short buffer returns 0 and sets pdwdatalen to the digest length (16), which
        // lets the caller size its buffer.
        if (pbdata == null || pbdata.Length < digest.Length || pdwdatalen < digest.Length) { pdwdatalen = (uint)digest.Length; return 0; }
        System.Array.Copy(digest, pbdata, digest.Length);
        pdwdatalen = (uint)digest.Length;
        return 1;
    }

    public static uint __PBExternal_getlasterror() { return lastError; }
}
