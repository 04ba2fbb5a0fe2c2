// Stand-in for the PowerBuilder .NET runtime: the PowerScript system functions that 026 calls
// (strings, numbers, dates, blobs, files, profile/registry, library lists and report libraries).
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Text;

namespace Sybase.PowerBuilder
{
    public static partial class PBSystemFunctions
    {
        /// <summary>
        /// Implements the PowerScript system functions on .NET. PowerScript values are unwrapped to
        /// plain objects through Raw. Most functions return a null value of their return type when
        /// any argument is null. Text and numbers convert with the invariant culture. File numbers
        /// map to open streams kept in one shared table, and libraries are folders of DataWindow
        /// source files.
        /// </summary>
        static readonly CultureInfo Inv = CultureInfo.InvariantCulture;

        internal static object Raw(object o)
        {
            if (o is PBAny) o = ((PBAny)o).Value;
            var pv = o as IPBValue;
            return pv != null ? (pv.IsNullValue ? null : pv.ObjectValue) : o;
        }
        static bool NullArg(params object[] args)
        {
            foreach (var a in args)
            {
                if (a is PBAny) { if (((PBAny)a).IsNullValue) return true; continue; }
                var pv = a as IPBValue; if (pv != null && pv.IsNullValue) return true;
            }
            return false;
        }

        internal static string ToText(object o)
        {
            o = Raw(o);
            if (o == null) return "";
            if (o is string) return (string)o;
            if (o is bool) return (bool)o ? "true" : "false";
            if (o is DateTime) { var d = (DateTime)o; return d.TimeOfDay == TimeSpan.Zero ? d.ToString("yyyy-MM-dd", Inv) : d.ToString("yyyy-MM-dd HH:mm:ss", Inv); }
            if (o is TimeSpan) return new DateTime(1900, 1, 1).Add((TimeSpan)o).ToString("HH:mm:ss", Inv);
            if (o is char) return o.ToString();
            if (o is decimal) return ((decimal)o).ToString(Inv);
            if (o is double) return ((double)o).ToString("R", Inv);
            if (o is IConvertible) return Convert.ToString(o, Inv);
            return o.ToString();
        }

        internal static DateTime ToDateTime(object o)
        {
            o = Raw(o);
            if (o is DateTime) return (DateTime)o;
            if (o is TimeSpan) return new DateTime(1900, 1, 1).Add((TimeSpan)o);
            var s = o as string;
            System.DateTime d;
            if (s != null && System.DateTime.TryParse(s.Trim(), Inv, DateTimeStyles.None, out d)) return d;
            if (s != null && System.DateTime.TryParse(s.Trim(), CultureInfo.CurrentCulture, DateTimeStyles.None, out d)) return d;
            return new DateTime(1900, 1, 1);
        }

        static bool TryNumber(object o, out decimal d)
        {
            o = Raw(o);
            d = 0;
            if (o == null) return false;
            if (o is string) return decimal.TryParse(((string)o).Trim(), NumberStyles.Float, Inv, out d);
            if (o is bool || o is DateTime || o is TimeSpan) return false;
            try { d = Convert.ToDecimal(o, Inv); return true; } catch (Exception) { return false; }
        }
        static decimal Num(object o) { decimal d; TryNumber(o, out d); return d; }

        // ---- null / validity
        public static PBBoolean IsNull(object o)
        {
            if (o == null) return new PBBoolean(true);
            if (o is PBAny) return new PBBoolean(((PBAny)o).IsNullValue);
            var pv = o as IPBValue;
            return new PBBoolean(pv != null && pv.IsNullValue);
        }
        public static PBBoolean IsValid(object o) { if (o is PBAny) o = ((PBAny)o).Value; return new PBBoolean(PBSessionBase.IsLive(o)); }
        public static object PBCheckNull(object o) { return o; }
        public static object PBClone(object o) { var c = o as ICloneable; return c != null ? c.Clone() : o; }
        public static PBLong UpperBound(object a) { if (a is PBAny) a = ((PBAny)a).Value; var arr = a as PBArray; return new PBLong(arr == null ? -1 : arr.UpperBoundValue); }
        public static PBLong LowerBound(object a) { if (a is PBAny) a = ((PBAny)a).Value; var arr = a as PBArray; return new PBLong(arr == null ? -1 : arr.LowerBound); }

        // ---- strings
        public static PBString String(object o)
        {
            if (NullArg(o)) return new PBString();
            return new PBString(ToText(o));
        }
        public static PBString String(object o, PBString format)
        {
            if (NullArg(o, format)) return new PBString();
            var r = Raw(o); string f = format;
            // "" and [General] are the general format: the value as String(value) gives it.
            if (f.Trim().Length == 0 || f.Trim().Equals("[general]", StringComparison.OrdinalIgnoreCase)) return String(o);
            if (r is DateTime) return new PBString(((DateTime)r).ToString(PbDateFormat(f), Inv));
            if (r is TimeSpan) return new PBString(new DateTime(1900, 1, 1).Add((TimeSpan)r).ToString(PbDateFormat(f), Inv));
            decimal d;
            if (TryNumber(r, out d) && !(r is string)) return new PBString(d.ToString(f.Replace(";", "\\;"), Inv));
            return new PBString(ToText(r));
        }
        static string PbDateFormat(string f)
        {
            return f.Replace("mm/dd", "MM/dd").Replace("dd/mm", "dd/MM").Replace("yyyy-mm", "yyyy-MM").Replace("mm-dd", "MM-dd")
                    .Replace("hh:mm", "HH:mm").Replace("mmm", "MMM").Replace("am/pm", "tt");
        }
        public static PBLong Len(object s) { if (NullArg(s)) return new PBLong(); var r = Raw(s); return new PBLong(r is byte[] ? ((byte[])r).Length : ToText(r).Length); }
        public static PBString Left(PBString s, PBLong n) { if (NullArg(s, n)) return new PBString(); int k = Math.Max(0, Math.Min((int)n, s.v.Length)); return new PBString(s.v.Substring(0, k)); }
        public static PBString Right(PBString s, PBLong n) { if (NullArg(s, n)) return new PBString(); int k = Math.Max(0, Math.Min((int)n, s.v.Length)); return new PBString(s.v.Substring(s.v.Length - k)); }
        public static PBString Mid(PBString s, PBLong start) { return Mid(s, start, new PBLong(int.MaxValue)); }
        public static PBString Mid(PBString s, PBLong start, PBLong length)
        {
            if (NullArg(s, start, length)) return new PBString();
            int st = (int)start, ln = (int)length;
            if (st < 1 || st > s.v.Length || ln <= 0) return new PBString("");
            return new PBString(s.v.Substring(st - 1, Math.Min(ln, s.v.Length - st + 1)));
        }
        public static PBLong Pos(PBString s, PBString find) { return Pos(s, find, new PBLong(1)); }
        public static PBLong Pos(PBString s, PBString find, PBLong start)
        {
            if (NullArg(s, find, start)) return new PBLong();
            int st = (int)start;
            if (st < 1 || st > s.v.Length + 1) return new PBLong(0);
            return new PBLong(s.v.IndexOf(find.v, st - 1, StringComparison.Ordinal) + 1);
        }
        public static PBLong LastPos(PBString s, PBString find) { if (NullArg(s, find)) return new PBLong(); return new PBLong(s.v.LastIndexOf(find.v, StringComparison.Ordinal) + 1); }
        public static PBString Trim(PBString s) { return NullArg(s) ? new PBString() : new PBString(s.v.Trim(' ')); }
        public static PBString Trim(PBString s, PBBoolean all) { return NullArg(s) ? new PBString() : new PBString((bool)all ? s.v.Trim() : s.v.Trim(' ')); }
        public static PBString LeftTrim(PBString s) { return NullArg(s) ? new PBString() : new PBString(s.v.TrimStart(' ')); }
        public static PBString RightTrim(PBString s) { return NullArg(s) ? new PBString() : new PBString(s.v.TrimEnd(' ')); }
        public static PBString Lower(PBString s) { return NullArg(s) ? new PBString() : new PBString(s.v.ToLowerInvariant()); }
        public static PBString Upper(PBString s) { return NullArg(s) ? new PBString() : new PBString(s.v.ToUpperInvariant()); }
        public static PBString Space(PBLong n) { return NullArg(n) ? new PBString() : new PBString(new string(' ', Math.Max(0, (int)n))); }
        public static PBString Fill(PBString s, PBLong n)
        {
            if (NullArg(s, n) || s.v.Length == 0) return new PBString("");
            var sb = new StringBuilder(); while (sb.Length < (int)n) sb.Append(s.v); return new PBString(sb.ToString(0, (int)n));
        }
        public static PBString Replace(PBString s, PBLong start, PBLong n, PBString with)
        {
            if (NullArg(s, start, n, with)) return new PBString();
            int st = Math.Max(1, (int)start) - 1;
            if (st > s.v.Length) return new PBString(s.v + with.v);
            int k = Math.Max(0, Math.Min((int)n, s.v.Length - st));
            return new PBString(s.v.Substring(0, st) + with.v + s.v.Substring(st + k));
        }
        public static PBInt Asc(PBString s) { if (NullArg(s)) return new PBInt(); return new PBInt((short)(s.v.Length == 0 ? 0 : s.v[0])); }
        public static PBUInt AscA(PBString s) { if (NullArg(s)) return new PBUInt(); return new PBUInt((ushort)(s.v.Length == 0 ? 0 : s.v[0])); }
        public static PBChar Char(object o)
        {
            if (NullArg(o)) return new PBChar();
            var r = Raw(o);
            if (r is string) return new PBChar(((string)r).Length > 0 ? ((string)r)[0] : '\0');
            if (r is char) return new PBChar((char)r);
            return new PBChar((char)(int)Num(r));
        }
        /// <summary>
        /// The pattern goes straight to .NET Regex, so the full .NET regular expression syntax
        /// applies, which is wider than the metacharacters PowerScript Match accepts.
        /// </summary>
        public static PBBoolean Match(PBString s, PBString pattern) { if (NullArg(s, pattern)) return new PBBoolean(); return new PBBoolean(System.Text.RegularExpressions.Regex.IsMatch(s.v, pattern.v)); }
        public static PBString Reverse(PBString s) { if (NullArg(s)) return new PBString(); var a = s.v.ToCharArray(); Array.Reverse(a); return new PBString(new string(a)); }

        // ---- numbers
        public static PBBoolean IsNumber(object o) { if (NullArg(o)) return new PBBoolean(); decimal d; var r = Raw(o); return new PBBoolean(r is string ? decimal.TryParse(((string)r).Trim(), NumberStyles.Float, Inv, out d) && ((string)r).Trim().Length > 0 : TryNumber(r, out d)); }
        public static PBBoolean IsDate(object o) { if (NullArg(o)) return new PBBoolean(); System.DateTime d; return new PBBoolean(System.DateTime.TryParse(ToText(o), Inv, DateTimeStyles.None, out d)); }
        public static PBLong Long(object o) { if (NullArg(o)) return new PBLong(); try { return new PBLong((int)Math.Truncate(Num(o))); } catch (OverflowException) { return new PBLong(0); } }
        public static PBLong Long(PBInt low, PBInt high) { return new PBLong(((int)(ushort)(short)high << 16) | (ushort)(short)low); }
        public static PBLongLong LongLong(object o) { if (NullArg(o)) return new PBLongLong(); try { return new PBLongLong((long)Math.Truncate(Num(o))); } catch (OverflowException) { return new PBLongLong(0); } }
        public static PBInt Integer(object o) { if (NullArg(o)) return new PBInt(); try { return new PBInt((short)Math.Truncate(Num(o))); } catch (OverflowException) { return new PBInt(0); } }
        public static PBDecimal Dec(object o) { if (NullArg(o)) return new PBDecimal(); return new PBDecimal(Num(o)); }
        public static PBDouble Double(object o) { if (NullArg(o)) return new PBDouble(); return new PBDouble((double)Num(o)); }
        public static PBReal Real(object o) { if (NullArg(o)) return new PBReal(); return new PBReal((float)Num(o)); }
        public static PBDecimal Round(PBDecimal x, PBInt n) { if (NullArg(x, n)) return new PBDecimal(); return new PBDecimal(Math.Round(x.v, Math.Max(0, Math.Min(28, (int)n)), MidpointRounding.AwayFromZero)); }
        public static PBDecimal Truncate(PBDecimal x, PBInt n) { if (NullArg(x, n)) return new PBDecimal(); var f = (decimal)Math.Pow(10, (int)n); return new PBDecimal(Math.Truncate(x.v * f) / f); }
        public static PBDouble Pow(PBDouble x, PBDouble y) { if (NullArg(x, y)) return new PBDouble(); return new PBDouble(Math.Pow(x.v, y.v)); }
        public static PBDouble Log(PBDouble x) { if (NullArg(x)) return new PBDouble(); return new PBDouble(Math.Log(x.v)); }
        public static PBDouble Sqrt(PBDouble x) { if (NullArg(x)) return new PBDouble(); return new PBDouble(Math.Sqrt(x.v)); }
        public static PBLong Mod(PBLong x, PBLong y) { if (NullArg(x, y)) return new PBLong(); return new PBLong(x.v % y.v); }
        public static PBDouble Mod(PBDouble x, PBDouble y) { if (NullArg(x, y)) return new PBDouble(); return new PBDouble(x.v % y.v); }
        public static PBDecimal Mod(PBDecimal x, PBDecimal y) { if (NullArg(x, y)) return new PBDecimal(); return new PBDecimal(x.v % y.v); }
        public static PBLong Abs(PBLong x) { return NullArg(x) ? new PBLong() : new PBLong(Math.Abs(x.v)); }
        public static PBDecimal Abs(PBDecimal x) { return NullArg(x) ? new PBDecimal() : new PBDecimal(Math.Abs(x.v)); }
        public static PBLong Max(PBLong a, PBLong b) { return NullArg(a, b) ? new PBLong() : new PBLong(Math.Max(a.v, b.v)); }
        public static PBLong Min(PBLong a, PBLong b) { return NullArg(a, b) ? new PBLong() : new PBLong(Math.Min(a.v, b.v)); }
        public static PBDecimal Max(PBDecimal a, PBDecimal b) { return NullArg(a, b) ? new PBDecimal() : new PBDecimal(Math.Max(a.v, b.v)); }
        public static PBDecimal Min(PBDecimal a, PBDecimal b) { return NullArg(a, b) ? new PBDecimal() : new PBDecimal(Math.Min(a.v, b.v)); }

        // ---- dates and times
        public static PBDate Today() { return new PBDate(System.DateTime.Today); }
        public static PBTime Now() { return new PBTime(System.DateTime.Now.TimeOfDay); }
        public static PBDate Date(object o) { if (NullArg(o)) return new PBDate(); return new PBDate(ToDateTime(o)); }
        public static PBDate Date(PBLong y, PBLong m, PBLong d) { if (NullArg(y, m, d)) return new PBDate(); try { return new PBDate(new System.DateTime((int)y, (int)m, (int)d)); } catch (ArgumentException) { return new PBDate(new System.DateTime(1900, 1, 1)); } }
        public static PBTime Time(object o) { if (NullArg(o)) return new PBTime(); var r = Raw(o); return r is TimeSpan ? new PBTime((TimeSpan)r) : new PBTime(ToDateTime(r).TimeOfDay); }
        public static PBTime Time(PBLong h, PBLong m, PBLong s) { if (NullArg(h, m, s)) return new PBTime(); return new PBTime(new TimeSpan((int)h, (int)m, (int)s)); }
        public static PBDateTime DateTime(object o) { if (NullArg(o)) return new PBDateTime(); return new PBDateTime(ToDateTime(o)); }
        public static PBDateTime DateTime(PBDate d, PBTime t) { return new PBDateTime(d, t); }
        public static PBLong DaysAfter(PBDate a, PBDate b) { if (NullArg(a, b)) return new PBLong(); return new PBLong((int)(b.v.Date - a.v.Date).TotalDays); }
        public static PBLong SecondsAfter(PBTime a, PBTime b) { if (NullArg(a, b)) return new PBLong(); return new PBLong((int)(b.v - a.v).TotalSeconds); }
        public static PBDate RelativeDate(PBDate d, PBLong n) { if (NullArg(d, n)) return new PBDate(); return new PBDate(d.v.AddDays((int)n)); }
        public static PBTime RelativeTime(PBTime t, PBLong n) { if (NullArg(t, n)) return new PBTime(); return new PBTime(TimeSpan.FromSeconds(Math.Max(0, Math.Min(86399, t.v.TotalSeconds + (int)n)))); }
        public static PBInt Year(PBDate d) { return NullArg(d) ? new PBInt() : new PBInt((short)d.v.Year); }
        public static PBInt Month(PBDate d) { return NullArg(d) ? new PBInt() : new PBInt((short)d.v.Month); }
        public static PBInt Day(PBDate d) { return NullArg(d) ? new PBInt() : new PBInt((short)d.v.Day); }
        public static PBInt DayNumber(PBDate d) { return NullArg(d) ? new PBInt() : new PBInt((short)((int)d.v.DayOfWeek + 1)); }
        public static PBInt Hour(PBTime t) { return NullArg(t) ? new PBInt() : new PBInt((short)t.v.Hours); }
        public static PBInt Minute(PBTime t) { return NullArg(t) ? new PBInt() : new PBInt((short)t.v.Minutes); }
        public static PBInt Second(PBTime t) { return NullArg(t) ? new PBInt() : new PBInt((short)t.v.Seconds); }

        // ---- blobs
        public static PBBlob Blob(object o) { return Blob(o, new PBEncodingValue(PBEncoding.UTF16LE)); }
        public static PBBlob Blob(object o, PBEncodingValue enc)
        {
            if (NullArg(o)) return new PBBlob();
            var r = Raw(o);
            if (r is byte[]) return new PBBlob((byte[])r);
            return new PBBlob(EncodingOf(enc).GetBytes(ToText(r)));
        }
        internal static Encoding EncodingOf(PBEncodingValue enc)
        {
            switch ((PBEncoding)enc)
            {
                // ANSI is fixed to code page 1252 here, rather than the system's ANSI code page.
                case PBEncoding.EncodingANSI: return Encoding.GetEncoding(1252);
                case PBEncoding.UTF8: return new UTF8Encoding(false);
                case PBEncoding.UTF16BE: return Encoding.BigEndianUnicode;
                default: return Encoding.Unicode;
            }
        }
        public static PBString String(PBBlob b, PBEncodingValue enc) { if (NullArg(b)) return new PBString(); return new PBString(EncodingOf(enc).GetString(b.v).TrimEnd('\0')); }
        public static PBBlob BlobMid(PBBlob b, PBULong start) { return BlobMid(b, start, new PBULong(uint.MaxValue)); }
        public static PBBlob BlobMid(PBBlob b, PBULong start, PBULong length)
        {
            if (NullArg(b, start, length)) return new PBBlob();
            long st = (long)(uint)start - 1, ln = (uint)length;
            if (st < 0 || st >= b.v.Length) return new PBBlob(new byte[0]);
            ln = Math.Min(ln, b.v.Length - st);
            var r = new byte[ln]; Buffer.BlockCopy(b.v, (int)st, r, 0, (int)ln); return new PBBlob(r);
        }
        /// <summary>Writes the value's bytes into the blob at pos (1-based); returns the next position, or null when it does not fit.</summary>
        public static PBULong BlobEdit(ref PBBlob b, PBULong pos, object value)
        {
            if (NullArg(b, pos)) return new PBULong();
            var r = Raw(value);
            byte[] data = r is byte[] ? (byte[])r : r is string ? Encoding.Unicode.GetBytes((string)r)
                : value is PBInt ? BitConverter.GetBytes(((PBInt)value).v) : value is PBByte ? new[] { ((PBByte)value).v }
                : value is PBLong ? BitConverter.GetBytes(((PBLong)value).v) : value is PBULong ? BitConverter.GetBytes(((PBULong)value).v)
                : value is PBDouble ? BitConverter.GetBytes(((PBDouble)value).v) : BitConverter.GetBytes((int)Num(r));
            long p = (long)(uint)pos - 1;
            if (p < 0 || p + data.Length > b.v.Length) return new PBULong();
            Buffer.BlockCopy(data, 0, b.v, (int)p, data.Length);
            return new PBULong((uint)(p + data.Length + 1));
        }
        public static PBInt GetByte(PBBlob b, PBULong pos, ref PBByte value)
        {
            if (NullArg(b, pos)) return new PBInt();
            long p = (long)(uint)pos - 1;
            if (p < 0 || p >= b.v.Length) return new PBInt(-1);
            value = new PBByte(b.v[p]); return new PBInt(1);
        }
        public static PBInt SetByte(ref PBBlob b, PBULong pos, PBByte value)
        {
            long p = (long)(uint)pos - 1;
            if (NullArg(b, pos, value) || p < 0 || p >= b.v.Length) return new PBInt(-1);
            b.v[p] = value.v; return new PBInt(1);
        }

        // ---- files (PowerScript file numbers)
        sealed class OpenFile { public FileStream Stream; public bool Line; public Encoding Enc; }
        static readonly Dictionary<int, OpenFile> files = new Dictionary<int, OpenFile>();
        static int nextFile = 1;
        static string Native(string path) { return Path.DirectorySeparatorChar == '/' ? (path ?? "").Replace('\\', '/') : path; }

        public static PBInt FileOpen(PBString name) { return FileOpen(name, new PBFileModeValue(PBFileMode.LineMode), new PBFileAccessValue(PBFileAccess.Read)); }
        public static PBInt FileOpen(PBString name, PBFileMode mode) { return FileOpen(name, new PBFileModeValue(mode), new PBFileAccessValue(PBFileAccess.Read)); }
        public static PBInt FileOpen(PBString name, PBFileModeValue mode) { return FileOpen(name, mode, new PBFileAccessValue(PBFileAccess.Read)); }
        public static PBInt FileOpen(PBString name, PBFileModeValue mode, PBFileAccessValue access) { return FileOpen(name, mode, access, new PBFileLockValue(PBFileLock.LockReadWrite), new PBWriteModeValue(PBWriteMode.Replace)); }
        public static PBInt FileOpen(PBString name, PBFileModeValue mode, PBFileAccessValue access, PBFileLockValue lck) { return FileOpen(name, mode, access, lck, new PBWriteModeValue(PBWriteMode.Replace)); }
        public static PBInt FileOpen(PBString name, PBFileModeValue mode, PBFileAccessValue access, PBFileLockValue lck, PBWriteModeValue write) { return FileOpen(name, mode, access, lck, write, new PBEncodingValue(PBEncoding.EncodingANSI)); }
        public static PBInt FileOpen(PBString name, PBFileModeValue mode, PBFileAccessValue access, PBFileLockValue lck, PBWriteModeValue write, PBEncodingValue enc)
        {
            if (NullArg(name)) return new PBInt();
            try
            {
                bool w = (PBFileAccess)access == PBFileAccess.Write;
                // The lock argument is not used: every file opens with FileShare.ReadWrite, so
                // other readers and writers are never locked out the way PowerScript's lock
                // options would do.
                var fs = w ? new FileStream(Native(name), (PBWriteMode)write == PBWriteMode.Append ? FileMode.Append : FileMode.Create, FileAccess.Write, FileShare.ReadWrite)
                           : new FileStream(Native(name), FileMode.Open, FileAccess.Read, FileShare.ReadWrite);
                lock (files) { int n = nextFile++; files[n] = new OpenFile { Stream = fs, Line = (PBFileMode)mode == PBFileMode.LineMode, Enc = EncodingOf(enc) }; return new PBInt((short)n); }
            }
            catch (Exception) { return new PBInt(-1); }
        }
        static OpenFile FileOf(object n) { lock (files) { OpenFile f; return files.TryGetValue((int)Num(n), out f) ? f : null; } }
        public static PBInt FileClose(object n)
        {
            var f = FileOf(n); if (f == null) return new PBInt(-1);
            f.Stream.Dispose(); lock (files) files.Remove((int)Num(n)); return new PBInt(1);
        }
        /// <summary>Writes text (a line in line mode) or a blob; returns the bytes written.</summary>
        public static PBLong FileWrite(object n, object data)
        {
            var f = FileOf(n); if (f == null || NullArg(data)) return new PBLong(-1);
            var raw = Raw(data);
            byte[] b = raw is byte[] ? (byte[])raw : f.Enc.GetBytes(ToText(raw) + (f.Line ? "\r\n" : ""));
            f.Stream.Write(b, 0, b.Length); f.Stream.Flush();
            return new PBLong(b.Length);
        }
        public static PBLong FileRead(object n, ref PBBlob data)
        {
            var f = FileOf(n); if (f == null) return new PBLong(-1);
            var buf = new byte[32765]; int k = f.Stream.Read(buf, 0, buf.Length);
            if (k <= 0) return new PBLong(-100);
            Array.Resize(ref buf, k); data = new PBBlob(buf); return new PBLong(k);
        }
        public static PBLong FileRead(object n, ref PBString data)
        {
            var f = FileOf(n); if (f == null) return new PBLong(-1);
            var sb = new List<byte>(); int c;
            while ((c = f.Stream.ReadByte()) >= 0) { if (f.Line && c == '\n') break; if (!(f.Line && c == '\r')) sb.Add((byte)c); if (!f.Line && sb.Count >= 32765) break; }
            if (c < 0 && sb.Count == 0) return new PBLong(-100);
            data = new PBString(f.Enc.GetString(sb.ToArray())); return new PBLong(sb.Count);
        }
        public static PBLong FileReadEx(object n, ref PBBlob data)
        {
            var f = FileOf(n); if (f == null) return new PBLong(-1);
            var ms = new MemoryStream(); f.Stream.CopyTo(ms);
            if (ms.Length == 0) return new PBLong(-100);
            data = new PBBlob(ms.ToArray()); return new PBLong((int)ms.Length);
        }
        public static PBLong FileReadEx(object n, ref PBString data)
        {
            var f = FileOf(n); if (f == null) return new PBLong(-1);
            var ms = new MemoryStream(); f.Stream.CopyTo(ms);
            if (ms.Length == 0) return new PBLong(-100);
            data = new PBString(f.Enc.GetString(ms.ToArray())); return new PBLong((int)ms.Length);
        }
        public static PBLong FileLength(PBString name) { try { return new PBLong((int)new FileInfo(Native(name)).Length); } catch (Exception) { return new PBLong(-1); } }
        public static PBBoolean FileExists(PBString name) { return new PBBoolean(!NullArg(name) && File.Exists(Native(name))); }
        public static PBBoolean FileDelete(PBString name) { try { File.Delete(Native(name)); return new PBBoolean(true); } catch (Exception) { return new PBBoolean(false); } }
        public static PBInt FileCopy(PBString source, PBString target, PBBoolean replace)
        {
            try { if (!File.Exists(Native(source))) return new PBInt(-1); if (!(bool)replace && File.Exists(Native(target))) return new PBInt(-2); File.Copy(Native(source), Native(target), true); return new PBInt(1); }
            catch (Exception) { return new PBInt(-1); }
        }
        public static PBBoolean DirectoryExists(PBString name) { return new PBBoolean(!NullArg(name) && Directory.Exists(Native(name))); }
        public static PBInt CreateDirectory(PBString name) { try { Directory.CreateDirectory(Native(name)); return new PBInt(1); } catch (Exception) { return new PBInt(-1); } }

        // ---- profile (.ini) files
        public static PBString ProfileString(PBString file, PBString section, PBString key, PBString def)
        {
            if (NullArg(file, section, key)) return new PBString();
            try
            {
                string cur = null;
                foreach (var raw in File.ReadAllLines(Native(file)))
                {
                    var l = raw.Trim();
                    if (l.StartsWith("[") && l.EndsWith("]")) { cur = l.Substring(1, l.Length - 2).Trim(); continue; }
                    int eq = l.IndexOf('=');
                    if (eq > 0 && string.Equals(cur, section, StringComparison.OrdinalIgnoreCase) && string.Equals(l.Substring(0, eq).Trim(), key, StringComparison.OrdinalIgnoreCase))
                        return new PBString(l.Substring(eq + 1).Trim());
                }
            }
            catch (Exception) { }
            return def;
        }
        public static PBInt SetProfileString(PBString file, PBString section, PBString key, PBString value)
        {
            if (NullArg(file, section, key, value)) return new PBInt(-1);
            try
            {
                var path = Native(file);
                var lines = File.Exists(path) ? File.ReadAllLines(path).ToList() : new List<string>();
                string cur = null; int sectionEnd = -1;
                for (int i = 0; i < lines.Count; i++)
                {
                    var l = lines[i].Trim();
                    if (l.StartsWith("[") && l.EndsWith("]")) { if (sectionEnd >= 0 && !string.Equals(cur, section, StringComparison.OrdinalIgnoreCase)) { } cur = l.Substring(1, l.Length - 2).Trim(); if (string.Equals(cur, section, StringComparison.OrdinalIgnoreCase)) sectionEnd = i + 1; continue; }
                    if (!string.Equals(cur, section, StringComparison.OrdinalIgnoreCase)) continue;
                    sectionEnd = i + 1;
                    int eq = l.IndexOf('=');
                    if (eq > 0 && string.Equals(l.Substring(0, eq).Trim(), key, StringComparison.OrdinalIgnoreCase)) { lines[i] = (string)key + "=" + (string)value; File.WriteAllLines(path, lines); return new PBInt(1); }
                }
                if (sectionEnd < 0) { lines.Add("[" + (string)section + "]"); sectionEnd = lines.Count; }
                lines.Insert(sectionEnd, (string)key + "=" + (string)value);
                File.WriteAllLines(path, lines);
                return new PBInt(1);
            }
            catch (Exception) { return new PBInt(-1); }
        }

        // ---- registry (Mono keeps it in files)
        static Microsoft.Win32.RegistryKey OpenKey(string path, bool write)
        {
            int i = path.IndexOf('\\');
            string hive = i < 0 ? path : path.Substring(0, i), sub = i < 0 ? "" : path.Substring(i + 1);
            Microsoft.Win32.RegistryKey root;
            switch (hive.ToUpperInvariant())
            {
                case "HKEY_LOCAL_MACHINE": case "HKLM": root = Microsoft.Win32.Registry.LocalMachine; break;
                case "HKEY_CURRENT_USER": case "HKCU": root = Microsoft.Win32.Registry.CurrentUser; break;
                case "HKEY_CLASSES_ROOT": root = Microsoft.Win32.Registry.ClassesRoot; break;
                case "HKEY_USERS": root = Microsoft.Win32.Registry.Users; break;
                default: return null;
            }
            return write ? root.CreateSubKey(sub) : root.OpenSubKey(sub);
        }
        public static PBInt RegistryGet(PBString key, PBString name, PBRegistryValueTypeValue type, ref PBString value)
        {
            // The requested value type is not used; whatever value is stored is read back in its
            // text form.
            try { using (var k = OpenKey(key, false)) { var v = k == null ? null : k.GetValue(name); if (v == null) return new PBInt(-1); value = new PBString(ToText(v)); return new PBInt(1); } }
            catch (Exception) { return new PBInt(-1); }
        }
        public static PBInt RegistryGet(PBString key, PBString name, ref PBString value) { return RegistryGet(key, name, new PBRegistryValueTypeValue(PBRegistryValueType.RegString), ref value); }
        public static PBInt RegistryGet(PBString key, PBString name, PBRegistryValueTypeValue type, ref PBLong value)
        {
            PBString s = new PBString(); var r = RegistryGet(key, name, type, ref s); if ((short)r == 1) value = new PBLong(s); return r;
        }
        /// <summary>
        /// The value type argument is ignored and the value is always stored as a string, where
        /// PowerScript writes it as the registry type given.
        /// </summary>
        public static PBInt RegistrySet(PBString key, PBString name, PBRegistryValueTypeValue type, object value)
        {
            try { using (var k = OpenKey(key, true)) { if (k == null) return new PBInt(-1); k.SetValue(name, ToText(value)); return new PBInt(1); } }
            catch (Exception) { return new PBInt(-1); }
        }

        // ---- library list and report libraries (a library is a folder of DataWindow sources name.srd)
        public static PBString GetLibraryList() { var s = PBSessionBase.GetCurrentSession(); return new PBString(s == null ? "" : s.LibraryList); }
        public static PBInt SetLibraryList(PBString list) { var s = PBSessionBase.GetCurrentSession(); if (s == null || NullArg(list)) return new PBInt(-1); s.LibraryList = list; return new PBInt(1); }
        static string LibFolder(string lib) { return Path.ChangeExtension(Native(lib), null); }
        public static PBInt LibraryCreate(PBString lib) { return LibraryCreate(lib, new PBString("")); }
        /// <summary>
        /// Creates a folder named after the library without its extension, not a library file, and
        /// the comments are not kept.
        /// </summary>
        public static PBInt LibraryCreate(PBString lib, PBString comments)
        {
            if (NullArg(lib)) return new PBInt(-1);
            try { Directory.CreateDirectory(LibFolder(lib)); return new PBInt(1); } catch (Exception) { return new PBInt(-1); }
        }
        public static PBString LibraryExport(PBString lib, PBString name, PBLibExportTypeValue type)
        {
            if (NullArg(lib, name)) return new PBString();
            var f = Path.Combine(LibFolder(lib), (string)name + ".srd");
            try { return new PBString(File.Exists(f) ? File.ReadAllText(f) : ""); } catch (Exception) { return new PBString(""); }
        }
        public static PBInt LibraryImport(PBString lib, PBString name, PBLibImportTypeValue type, PBString syntax, ref PBString errors) { return LibraryImport(lib, name, type, syntax, ref errors, new PBString("")); }
        public static PBInt LibraryImport(PBString lib, PBString name, PBLibImportTypeValue type, PBString syntax, ref PBString errors, PBString comments)
        {
            errors = new PBString("");
            if (NullArg(lib, name, syntax)) return new PBInt(-1);
            try
            {
                if (!Directory.Exists(LibFolder(lib))) { errors = new PBString("Library not found"); return new PBInt(-1); }
                new Sybase.DataWindow.DataStore().Create(syntax);
                File.WriteAllText(Path.Combine(LibFolder(lib), (string)name + ".srd"), syntax);
                return new PBInt(1);
            }
            catch (Exception ex) { errors = new PBString(ex.Message); return new PBInt(-1); }
        }
        /// <summary>The DataWindows of a library: one line each, "name\tdate time\tcomment".</summary>
        public static PBString LibraryDirectoryEx(PBString lib, PBLibDirTypeValue type)
        {
            if (NullArg(lib)) return new PBString();
            var dir = LibFolder(lib);
            if (!Directory.Exists(dir)) return new PBString("");
            // The comment column is always empty, and only DataWindow sources are listed, whatever
            // the type argument asks for.
            return new PBString(string.Join("\n", Directory.GetFiles(dir, "*.srd").Select(f => Path.GetFileNameWithoutExtension(f) + "\t" + File.GetLastWriteTime(f).ToString("yyyy-MM-dd HH:mm:ss", Inv) + "\t")));
        }
        /// <summary>
        /// No dialog is shown and 0 is returned, the value PowerScript gives when the user cancels,
        /// so path and file stay as passed.
        /// </summary>
        public static PBInt GetFileOpenName(PBString title, ref PBString path, ref PBString file) { return new PBInt(0); }

        // ---- environment
        public static PBBoolean Yield() { return new PBBoolean(false); }
        /// <summary>
        /// No dialog appears: the title and text go to standard error and 1 comes back, as if the
        /// first button were chosen. The other overloads drop their icon and button arguments.
        /// </summary>
        public static PBInt MessageBox(PBString title, PBString text) { Console.Error.WriteLine(title + ": " + text); return new PBInt(1); }
        public static PBInt MessageBox(PBString title, PBString text, object icon) { return MessageBox(title, text); }
        public static PBInt MessageBox(PBString title, PBString text, object icon, object button) { return MessageBox(title, text); }
        public static PBInt GetEnvironment<T>(ref T env) where T : PBEnvironment, new() { env = new T(); return new PBInt(1); }
        public static PBInt GetEnvironment(ref PBEnvironment env) { env = new PBEnvironment(); return new PBInt(1); }
    }

    /// <summary>PowerScript Environment object: what the runtime reports about this machine.</summary>
    public class PBEnvironment : PBNonVisualObject
    {
        public PBInt OSMajorRevision = new PBInt((short)Environment.OSVersion.Version.Major);
        public PBInt OSMinorRevision = new PBInt((short)Environment.OSVersion.Version.Minor);
        /// <summary>
        /// The PowerBuilder version reported is always 16.0 with no fixes.
        /// </summary>
        public PBInt PBMajorRevision = new PBInt(16);
        public PBInt pbMajorRevision = new PBInt(16);
        public PBBoolean Win16 = new PBBoolean(false);
        public PBInt PBMinorRevision = new PBInt(0);
        public PBInt PBFixesRevision = new PBInt(0);
        public PBInt ProcessBitness = new PBInt((short)(IntPtr.Size * 8));
        public PBString MachineCode = new PBString(Environment.MachineName);
        /// <summary>
        /// The screen size and color count are fixed values here, not read from the display as in
        /// PowerScript.
        /// </summary>
        public PBLong ScreenWidth = new PBLong(1024);
        public PBLong ScreenHeight = new PBLong(768);
        public PBInt NumberOfColors = new PBInt(256);
    }
}
