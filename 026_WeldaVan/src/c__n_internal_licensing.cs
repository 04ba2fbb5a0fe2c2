/*
 * Wraps the Windows CryptoAPI hashing calls and GetLastError as methods PowerBuilder code can
 * call. It also adds helpers that report licence expiry in days and build machine-identity strings
 * from the database host name, the disk serial number and network info. Each DLL wrapper converts
 * its PowerBuilder arguments to plain integers, strings or byte arrays, calls the matching
 * __PBExternal_ function, copies ref arguments back and turns a zero result into false. To make a
 * hash, call the wrappers in CryptoAPI order: acquire a context, create a hash, hash the data,
 * read the value, destroy the hash, then release the context.
 */
using System;
using Sybase.PowerBuilder;
using System.Runtime.InteropServices;
using System.Text;
using System.Windows.Forms;
using Sybase.PowerBuilder.DB;
using Sybase.PowerBuilder.Win;

[PBGroup("n_internal_licensing", PBGroupType.Class, "", @"c:\users\administrator\desktop\powerbuilder repositories\7.02.000\7.02.000000 2017-10-02 plj 2. full build\intnlobj.pbl", null, "dotnetxmlapi")]
internal partial class c__n_internal_licensing : c__n_internalobject
{
    /// <summary>
    /// Supplies the disk serial number and network info used by the identity methods at the end of
    /// the class.
    /// </summary>
    [PBVariable(VariableTypeKind.Instance, "in_sysinfo", null, "n_internal_licensing", null, null, PBModifier.Protected, "")]
    protected c__n_internal_sysinfo in_sysinfo;

    [PBVariable(VariableTypeKind.Instance, "in_baseconvert", null, "n_internal_licensing", null, null, PBModifier.Protected, "")]
    protected c__n_numberbaseconvert in_baseconvert;

    // The advapi32 CryptoAPI MD5 and kernel32 GetLastError externals are done through .NET here: see
    // gaps/c__n_internal_licensing.cryptoapi.cs (no Windows DLLs on Mono).

    [PBFunction("cryptacquirecontexta", new string[] {"ref ulong","ref string","ref string","ulong","ulong"}, PBModifier.Public, PBFunctionType.DLL, "advapi32.dll")]
        public virtual PBBoolean cryptacquirecontexta(ref PBULong hprov, ref PBString pszcontainer, ref PBString pszprovider, PBULong dwprovtype, PBULong dwflags)
        {
            // Only a missing DLL or a missing entry point is caught here, and each becomes a
            // PowerBuilder runtime error naming the DLL or the entry point; any other exception
            // passes through unchanged.
            try
            {
                uint l__hprov = (uint) hprov;
                // A null PowerBuilder string is passed as a null StringBuilder rather than as
                // empty text. A non-null one is copied into a buffer sized to its current length,
                // so the call can write back at most that many characters without growing it.
                StringBuilder l__pszcontainer = pszcontainer.Null ? null : new StringBuilder(pszcontainer.Length); if (l__pszcontainer != null && !pszcontainer.Null) l__pszcontainer.Append(pszcontainer.Value);
                StringBuilder l__pszprovider = pszprovider.Null ? null : new StringBuilder(pszprovider.Length); if (l__pszprovider != null && !pszprovider.Null) l__pszprovider.Append(pszprovider.Value);
                uint l__dwprovtype = (uint) dwprovtype;
                uint l__dwflags = (uint) dwflags;
                short l__PBExternal_cryptacquirecontexta_2 = c__n_internal_licensing.__PBExternal_cryptacquirecontexta(ref l__hprov, l__pszcontainer, l__pszprovider, l__dwprovtype, l__dwflags);
                // The handle the call writes into l__hprov is copied back to the caller's ref
                // argument, and the caller must keep it for cryptcreatehash and
                // cryptreleasecontext. The two strings are copied back only if they were non-null
                // on entry.
                hprov = (PBULong) l__hprov;
                if (l__pszcontainer != null) pszcontainer = (PBString) l__pszcontainer.ToString();
                if (l__pszprovider != null) pszprovider = (PBString) l__pszprovider.ToString();
                // Any nonzero result counts as success. For example, 1 gives True and 0 gives
                // False, and the reason for a False can then be read through getlasterror.
                return (l__PBExternal_cryptacquirecontexta_2 == 0) ? PBBoolean.False: PBBoolean.True;
            }
            catch (DllNotFoundException)
            {
                PBRuntimeError.Throw(RuntimeErrorCode.DllLoadError, new Object[] {"advapi32.dll"});
            }
            catch (EntryPointNotFoundException)
            {
                PBRuntimeError.Throw(RuntimeErrorCode.EntryPointNotFoundError, new Object[] {"CryptAcquireContextA;Ansi"});
            }
            // Reached only if PBRuntimeError.Throw returns instead of raising; the caller then
            // gets the default PBBoolean.
            return default(PBBoolean);
        }

    [PBFunction("cryptreleasecontext", new string[] {"ulong","ulong"}, PBModifier.Public, PBFunctionType.DLL, "advapi32.dll")]
        public virtual PBBoolean cryptreleasecontext(PBULong hprov, PBULong dwflags)
        {
            try
            {
                uint l__hprov = (uint) hprov;
                uint l__dwflags = (uint) dwflags;
                // Ends use of a provider handle from cryptacquirecontexta; release it only after
                // every hash made from it has gone through cryptdestroyhash.
                short l__PBExternal_cryptreleasecontext_3 = c__n_internal_licensing.__PBExternal_cryptreleasecontext(l__hprov, l__dwflags);
                return (l__PBExternal_cryptreleasecontext_3 == 0) ? PBBoolean.False: PBBoolean.True;
            }
            catch (DllNotFoundException)
            {
                PBRuntimeError.Throw(RuntimeErrorCode.DllLoadError, new Object[] {"advapi32.dll"});
            }
            catch (EntryPointNotFoundException)
            {
                PBRuntimeError.Throw(RuntimeErrorCode.EntryPointNotFoundError, new Object[] {"CryptReleaseContext"});
            }
            return default(PBBoolean);
        }

    [PBFunction("cryptcreatehash", new string[] {"ulong","uint","ulong","ulong","ref ulong"}, PBModifier.Public, PBFunctionType.DLL, "advapi32.dll")]
        public virtual PBBoolean cryptcreatehash(PBULong hprov, PBUInt algid, PBULong hkey, PBULong dwflags, ref PBULong phhash)
        {
            try
            {
                uint l__hprov = (uint) hprov;
                // The algorithm id is narrowed to 16 bits, so a PBUInt above 65535 would lose its
                // high bits before the call.
                ushort l__algid = (ushort) algid;
                uint l__hkey = (uint) hkey;
                uint l__dwflags = (uint) dwflags;
                // phhash goes in by reference. The new hash handle comes back through it and is
                // passed to crypthashdata, cryptgethashparam and cryptdestroyhash.
                uint l__phhash = (uint) phhash;
                short l__PBExternal_cryptcreatehash_4 = c__n_internal_licensing.__PBExternal_cryptcreatehash(l__hprov, l__algid, l__hkey, l__dwflags, ref l__phhash);
                phhash = (PBULong) l__phhash;
                return (l__PBExternal_cryptcreatehash_4 == 0) ? PBBoolean.False: PBBoolean.True;
            }
            catch (DllNotFoundException)
            {
                PBRuntimeError.Throw(RuntimeErrorCode.DllLoadError, new Object[] {"advapi32.dll"});
            }
            catch (EntryPointNotFoundException)
            {
                PBRuntimeError.Throw(RuntimeErrorCode.EntryPointNotFoundError, new Object[] {"CryptCreateHash"});
            }
            return default(PBBoolean);
        }

    [PBFunction("crypthashdata", new string[] {"ulong","ref blob","ulong","ulong"}, PBModifier.Public, PBFunctionType.DLL, "advapi32.dll")]
        public virtual PBBoolean crypthashdata(PBULong hhash, ref PBBlob pbdata, PBULong dwdatalen, PBULong dwflags)
        {
            try
            {
                uint l__hhash = (uint) hhash;
                // dwdatalen, not the array length, tells the call how many bytes to hash, so it
                // should not exceed the blob's size.
                byte[] l__pbdata = (byte[]) pbdata;
                uint l__dwdatalen = (uint) dwdatalen;
                uint l__dwflags = (uint) dwflags;
                short l__PBExternal_crypthashdata_5 = c__n_internal_licensing.__PBExternal_crypthashdata(l__hhash, l__pbdata, l__dwdatalen, l__dwflags);
                pbdata = (PBBlob) l__pbdata;
                return (l__PBExternal_crypthashdata_5 == 0) ? PBBoolean.False: PBBoolean.True;
            }
            catch (DllNotFoundException)
            {
                PBRuntimeError.Throw(RuntimeErrorCode.DllLoadError, new Object[] {"advapi32.dll"});
            }
            catch (EntryPointNotFoundException)
            {
                PBRuntimeError.Throw(RuntimeErrorCode.EntryPointNotFoundError, new Object[] {"CryptHashData;Ansi"});
            }
            return default(PBBoolean);
        }

    [PBFunction("cryptdestroyhash", new string[] {"ulong"}, PBModifier.Public, PBFunctionType.DLL, "advapi32.dll")]
        public virtual PBBoolean cryptdestroyhash(PBULong hhash)
        {
            try
            {
                uint l__hhash = (uint) hhash;
                short l__PBExternal_cryptdestroyhash_6 = c__n_internal_licensing.__PBExternal_cryptdestroyhash(l__hhash);
                return (l__PBExternal_cryptdestroyhash_6 == 0) ? PBBoolean.False: PBBoolean.True;
            }
            catch (DllNotFoundException)
            {
                PBRuntimeError.Throw(RuntimeErrorCode.DllLoadError, new Object[] {"advapi32.dll"});
            }
            catch (EntryPointNotFoundException)
            {
                PBRuntimeError.Throw(RuntimeErrorCode.EntryPointNotFoundError, new Object[] {"CryptDestroyHash"});
            }
            return default(PBBoolean);
        }

    [PBFunction("cryptgethashparam", new string[] {"ulong","ulong","ref blob","ref ulong","ulong"}, PBModifier.Public, PBFunctionType.DLL, "advapi32.dll")]
        public virtual PBBoolean cryptgethashparam(PBULong hhash, PBULong dwparam, ref PBBlob pbdata, ref PBULong pdwdatalen, PBULong dwflags)
        {
            try
            {
                uint l__hhash = (uint) hhash;
                uint l__dwparam = (uint) dwparam;
                byte[] l__pbdata = (byte[]) pbdata;
                // In CryptGetHashParam, this value is the buffer size on entry and the number of
                // bytes written on return. The pbdata blob must already be large enough for the
                // requested parameter.
                uint l__pdwdatalen = (uint) pdwdatalen;
                uint l__dwflags = (uint) dwflags;
                short l__PBExternal_cryptgethashparam_7 = c__n_internal_licensing.__PBExternal_cryptgethashparam(l__hhash, l__dwparam, l__pbdata, ref l__pdwdatalen, l__dwflags);
                // The blob is copied back so the caller sees the bytes the call wrote into the
                // array.
                pbdata = (PBBlob) l__pbdata;
                pdwdatalen = (PBULong) l__pdwdatalen;
                return (l__PBExternal_cryptgethashparam_7 == 0) ? PBBoolean.False: PBBoolean.True;
            }
            catch (DllNotFoundException)
            {
                PBRuntimeError.Throw(RuntimeErrorCode.DllLoadError, new Object[] {"advapi32.dll"});
            }
            catch (EntryPointNotFoundException)
            {
                PBRuntimeError.Throw(RuntimeErrorCode.EntryPointNotFoundError, new Object[] {"CryptGetHashParam;Ansi"});
            }
            return default(PBBoolean);
        }

    [PBFunction("getlasterror", new string[] {}, PBModifier.Public, PBFunctionType.DLL, "kernel32.dll")]
        public virtual PBULong getlasterror()
        {
            try
            {
                // Returns the error code recorded by the most recent failing call. Read it
                // directly after a wrapper returns False, before any other call can overwrite it.
                uint l__PBExternal_getlasterror_8 = c__n_internal_licensing.__PBExternal_getlasterror();
                return (PBULong) l__PBExternal_getlasterror_8;
            }
            catch (DllNotFoundException)
            {
                PBRuntimeError.Throw(RuntimeErrorCode.DllLoadError, new Object[] {"kernel32.dll"});
            }
            catch (EntryPointNotFoundException)
            {
                PBRuntimeError.Throw(RuntimeErrorCode.EntryPointNotFoundError, new Object[] {"GetLastError"});
            }
            return default(PBULong);
        }

    [PBFunction("of_convertbinarydigittoboolean", new string[] {"string"}, PBModifier.Public, PBFunctionType.Event)]
        public virtual PBBoolean of_convertbinarydigittoboolean(PBString as_binarydigit)
        {
            // Only the exact text "1" gives true; "0", an empty string, or "1" with spaces all
            // give false.
            if ((bool) (as_binarydigit == new PBString("1")))
            {
                return new PBBoolean(true);
            }
            return new PBBoolean(false);
        }

    [PBFunction("of_convertbooleantovbstring", new string[] {"boolean"}, PBModifier.Protected, PBFunctionType.Event)]
        public virtual PBString of_convertbooleantovbstring(PBBoolean ab_value)
        {
            if ((bool) ab_value)
            {
                // Gives capitalised "True" or "False" text rather than PowerBuilder's own boolean
                // rendering.
                return new PBString("True");
            }
            return new PBString("False");
        }

    [PBFunction("of_formatdatetimeasstring", new string[] {"datetime"}, PBModifier.Protected, PBFunctionType.Event)]
        public virtual PBString of_formatdatetimeasstring(PBDateTime adt_datetime)
        {
            // Uses fixed-width, zero-padded fields from year to seconds, so strings made this way
            // sort in time order when compared as text.
            return PBSystemFunctions.String(adt_datetime, new PBString("yyyy-mm-dd hh:mm:ss"));
        }

    [PBFunction("of_getdaystolicenseexpiry", new string[] {}, PBModifier.Public, PBFunctionType.Event)]
        public virtual PBLong of_getdaystolicenseexpiry()
        {
            PBDate ld_today = PBDate.DefaultValue;
            PBLong ll_dayspassed = PBLong.DefaultValue;
            ld_today = PBSystemFunctions.Today();
            // DaysAfter counts from today forward to id_expirydate, so it is negative once the
            // expiry date has passed.
            ll_dayspassed = PBSystemFunctions.DaysAfter(ld_today, id_expirydate);
            // Adding one makes the expiry day itself count. An expiry of tomorrow gives 1 + 1 = 2,
            // today gives 0 + 1 = 1, and yesterday gives -1 + 1 = 0.
            ll_dayspassed = ll_dayspassed + new PBLong(1);
            return ll_dayspassed;
        }

    [PBFunction("of_getdaystotemplicenseexpiry", new string[] {}, PBModifier.Public, PBFunctionType.Event)]
        public virtual PBLong of_getdaystotemplicenseexpiry()
        {
            PBDate ld_temporaryexpirydate = PBDate.DefaultValue;
            PBDate ld_today = PBDate.DefaultValue;
            PBLong ll_dayspassed = PBLong.DefaultValue;
            ld_temporaryexpirydate = PBSystemFunctions.Date(new PBString("1900-01-01"));
            // The fixed date built above is a marker value. When id_tempexpirydate equals it, no
            // day count is computed.
            if ((bool) (id_tempexpirydate == ld_temporaryexpirydate))
            {
                // Returns this large negative number instead of a day count, so callers can tell
                // it apart from a real count, which is 0 or less only for a date already passed.
                return new PBLong(-999999999);
            }
            ld_today = PBSystemFunctions.Today();
            ll_dayspassed = PBSystemFunctions.DaysAfter(ld_today, id_tempexpirydate);
            ll_dayspassed = ll_dayspassed + new PBLong(1);
            // Uses the same plus-one rule as of_getdaystolicenseexpiry, so a temporary expiry of
            // today gives 1.
            return ll_dayspassed;
        }

    [PBFunction("of_getdbhostname", new string[] {}, PBModifier.Public, PBFunctionType.Event)]
        public virtual PBString of_getdbhostname()
        {
            c__n_tr ln_sqlca = null;
            PBString ls_hostname = PBString.DefaultValue;
            ln_sqlca = this.getappobj().getconnectionmanager().getsystemconnection();
            // Runs the host-name query on the application's system connection and repeats it until
            // f_validateconnection reports the connection valid. The value from the last pass is
            // returned, and each call of this method queries the database again.
            do
            {
                IPBValue[] lv_outputs = new IPBValue[] {ls_hostname};
                DBStatement ln_statement = new DBStatement(new string[] {"select property ('machinename') from sys.dummy "}, (IPBValue[]) null);
                // The single string column selected from sys.dummy is written into lv_outputs[0],
                // which is then read back into ls_hostname.
                PBSQL.Select(((PBSessionBase) PBSession.CurrentSession).RTThis, new DBStatement(ln_statement, new DBOutputVarInfo[] {new DBOutputVarInfo(false)}), null, lv_outputs, new PBDataType[] {PBDataType.String}, ln_sqlca);
                ls_hostname = (PBString) lv_outputs[0];
            }while ((bool) !c__f_validateconnection.f_validateconnection(ln_sqlca));
            return ls_hostname;
        }

    [PBFunction("of_getencrypteddbhostname", new string[] {}, PBModifier.Protected, PBFunctionType.Event)]
        public virtual PBString of_getencrypteddbhostname()
        {
            // Fetches the host name afresh through of_getdbhostname, then encrypts it with
            // in_encryptor under the fixed key text given here.
            return this.in_encryptor.encrypt(this.of_getdbhostname(), new PBString("<DB_HOSTNAME_ENCRYPTION_KEY>"));
        }

    [PBFunction("of_getencrypteddiskserialno", new string[] {}, PBModifier.Protected, PBFunctionType.Event)]
        public virtual PBString of_getencrypteddiskserialno()
        {
            // Encrypts the disk serial number from in_sysinfo with in_encryptor under its own
            // fixed key text, separate from the host-name key.
            return this.in_encryptor.encrypt(this.in_sysinfo.of_getdiskserialno(), new PBString("<DISK_SERIAL_ENCRYPTION_KEY>"));
        }

    [PBFunction("of_getencryptednetworkinfo", new string[] {}, PBModifier.Protected, PBFunctionType.Event)]
        public virtual PBString of_getencryptednetworkinfo()
        {
            // Returns whatever in_sysinfo.of_getnetworkinfo produces, passing it to the caller as
            // is.
            return this.in_sysinfo.of_getnetworkinfo();
        }
}
