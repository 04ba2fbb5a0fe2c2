/*
 * Compresses and restores whole files with zlib's compress and uncompress, which are called
 * through DllImport and wrapped as PowerBuilder external functions. of_compressfile asks the user
 * for a file, reads all of it with of_readfile, and has of_compress put a 268-byte header in front
 * of the compressed bytes. It then writes the result beside the input, with the path's last three
 * characters replaced by zli. of_uncompressfile reverses this: of_uncompress reads the original
 * length from the header, sizes the output with of_alloc, and inflates everything after the
 * header. ib_win32, set by the constructor event, chooses how of_alloc builds its buffers.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using Sybase.PowerBuilder;
using Sybase.PowerBuilder.WinWebDataWindowCommon;
using PBWinFunctions = Sybase.PowerBuilder.PBSystemFunctions;

	[PBGroup("nv_compression", PBGroupType.UserObject, "", "c:\\users\\administrator\\desktop\\powerbuilder repositories\\7.02.000\\7.02.000000 2017-10-02 dev 2. full build\\combase.pbl", null, "dotnetxmlapi")]
	internal class c__nv_compression : PBNonVisualObject
	{
		/// <summary>
		/// Raw zlib entry points: destlen goes in as the capacity of dest and comes back as the
		/// number of bytes actually produced, and the short result is the zlib status, where 0
		/// means success.
		/// </summary>
		[DllImport("zlibwapi.dll", EntryPoint = "compress", CharSet = CharSet.Unicode)]
		public static extern short __PBExternal_compress([In] [Out] byte[] dest, ref uint destlen, [In] [Out] byte[] src, uint srclen);

		[DllImport("zlibwapi.dll", EntryPoint = "uncompress", CharSet = CharSet.Unicode)]
		public static extern short __PBExternal_uncompress([In] [Out] byte[] dest, ref uint destlen, [In] [Out] byte[] src, uint srclen);

		[PBFunction("compress", new string[] { "ref blob", "ref ulong", "ref blob", "ulong"}, PBModifier.None, PBFunctionType.ExternalFunction, "zlibwapi.dll")]
		public virtual PBInt compress(ref PBBlob dest, ref PBULong destlen, ref PBBlob src, PBULong srclen)
		{
			try
			{
				// The PowerBuilder blobs and unsigned longs are converted to plain arrays and
				// uints for the native call. dest, destlen and src are assigned back afterwards so
				// that the caller's ref arguments see what the native code wrote.
				byte[] dest2 = dest;
				uint destlen2 = (uint)destlen;
				byte[] src2 = src;
				uint srclen2 = (uint)srclen;
				short popRetValue = __PBExternal_compress(dest2, ref destlen2, src2, srclen2);
				dest = dest2;
				destlen = destlen2;
				src = src2;
				return popRetValue;
			}
			catch (System.DllNotFoundException)
			{
				// A missing DLL or entry point becomes a PowerBuilder runtime error naming the DLL
				// or function. The final return is reached only if PBRuntimeError.Throw returns.
				PBRuntimeError.Throw(RuntimeErrorCode.ExternalDLLNotFound, "zlibwapi.dll");
			}
			catch (System.EntryPointNotFoundException)
			{
				PBRuntimeError.Throw(RuntimeErrorCode.ExternalFunctionNotFound, "compress");
			}
			return PBInt.DefaultValue;
		}

		/// <summary>
		/// Same marshalling as compress. Here dest must already be at least as large as the
		/// original data, which of_uncompress takes from the header.
		/// </summary>
		[PBFunction("uncompress", new string[] { "ref blob", "ref ulong", "ref blob", "ulong"}, PBModifier.None, PBFunctionType.ExternalFunction, "zlibwapi.dll")]
		public virtual PBInt uncompress(ref PBBlob dest, ref PBULong destlen, ref PBBlob src, PBULong srclen)
		{
			try
			{
				byte[] dest2 = dest;
				uint destlen2 = (uint)destlen;
				byte[] src2 = src;
				uint srclen2 = (uint)srclen;
				short popRetValue = __PBExternal_uncompress(dest2, ref destlen2, src2, srclen2);
				dest = dest2;
				destlen = destlen2;
				src = src2;
				return popRetValue;
			}
			catch (System.DllNotFoundException)
			{
				PBRuntimeError.Throw(RuntimeErrorCode.ExternalDLLNotFound, "zlibwapi.dll");
			}
			catch (System.EntryPointNotFoundException)
			{
				PBRuntimeError.Throw(RuntimeErrorCode.ExternalFunctionNotFound, "uncompress");
			}
			return PBInt.DefaultValue;
		}

		[PBVariable(VariableTypeKind.Instance, "ib_win32", null, "nv_compression", null, null, PBModifier.None, "")]
		public PBBoolean ib_win32 = PBBoolean.DefaultValue;

		[PBFunction("of_selectfile", new string[] { "ref string"}, PBModifier.None, PBFunctionType.PublicFunction)]
		public virtual PBInt of_selectfile(ref PBString as_filename)
		{
			PBString fullname = PBString.DefaultValue;
			PBString pathname = PBString.DefaultValue;
			PBInt ll_rtn = PBInt.DefaultValue;
			// fullname receives the chosen path. A result of zero or below is passed on as -1, and
			// as_filename is left unchanged.
			ll_rtn = PBWinFunctions.GetFileOpenName(new PBString("Select File"), ref fullname, ref pathname);
			if ((PBLong)ll_rtn <= new PBInt(0))
			{
				return new PBInt(-1);
			}
			as_filename = fullname;
			return new PBInt(1);
		}

		[PBFunction("of_compressfile", new string[] {  }, PBModifier.None, PBFunctionType.PublicFunction)]
		public virtual PBInt of_compressfile()
		{
			PBString pathname = PBString.DefaultValue;
			PBBlob blob_data = PBBlob.DefaultValue;
			PBBlob blob_res = PBBlob.DefaultValue;
			if ((PBLong)of_selectfile(ref pathname) > new PBInt(0))
			{
				if ((PBLong)of_readfile(pathname, ref blob_data) < new PBInt(0))
				{
					return new PBInt(-1);
				}
				if ((PBLong)of_compress(pathname, ref blob_data, ref blob_res) < new PBInt(0))
				{
					return new PBInt(-1);
				}
				// The new name is the selected path minus its last three characters, plus zli. For
				// example, C:\a\data.txt (13 characters) keeps its first 10 characters,
				// C:\a\data., and becomes C:\a\data.zli.
				if ((PBLong)of_writefile(PBSystemFunctions.Mid(pathname, new PBInt(1), PBSystemFunctions.Len(pathname) - new PBInt(3)) + new PBString("zli"), ref blob_res) < new PBInt(0))
				{
					return new PBInt(-1);
				}
				return new PBInt(1);
			}
			return new PBInt(0);
		}

		[PBFunction("of_uncompressfile", new string[] {  }, PBModifier.None, PBFunctionType.PublicFunction)]
		public virtual PBInt of_uncompressfile()
		{
			PBString pathname = PBString.DefaultValue;
			PBString ls_folder = PBString.DefaultValue;
			PBBlob blob_data = PBBlob.DefaultValue;
			PBBlob blob_res = PBBlob.DefaultValue;
			if ((PBLong)of_selectfile(ref pathname) > new PBInt(0))
			{
				// The selected file's folder, up to and including its last separator.
				ls_folder = ((string)pathname).Substring(0, ((string)pathname).LastIndexOfAny(new char[] { '\\', '/' }) + 1);
				if ((PBLong)of_readfile(pathname, ref blob_data) < new PBInt(0))
				{
					return new PBInt(-1);
				}
				if ((PBLong)of_uncompress(ref pathname, ref blob_data, ref blob_res) < new PBInt(0))
				{
					return new PBInt(-1);
				}
				// Only the file name of the path stored in the header is used, so the output is
				// written beside the selected file and never to another folder.
				if ((PBLong)of_writefile(ls_folder + ((string)pathname).Substring(((string)pathname).LastIndexOfAny(new char[] { '\\', '/' }) + 1), ref blob_res) < new PBInt(0))
				{
					return new PBInt(-1);
				}
				return new PBInt(1);
			}
			return new PBInt(0);
		}

		[PBFunction("of_alloc", new string[] { "long", "ref blob"}, PBModifier.None, PBFunctionType.PublicFunction)]
		public virtual PBInt of_alloc(PBLong al_len, ref PBBlob abl_data)
		{
			// This is a 65535-byte chunk, used only in the non-win32 path to grow buffers larger
			// than 60000 bytes.
			PBBlob busy_blick = new PBBlob(65535);
			if (ib_win32)
			{
				// Space(al_len) encoded as ANSI gives al_len bytes, so the buffer is replaced by
				// exactly al_len space bytes.
				abl_data.AssignFrom(PBSystemFunctions.Blob(PBSystemFunctions.Space(al_len), new PBEncodingValue(PBEncoding.EncodingANSI)));
				return new PBInt(1);
			}
			if (al_len > new PBLong(60000))
			{
				do
				{
					// Chunks are appended to whatever abl_data already holds, and the result is
					// then cut to its first al_len bytes. For example, an empty blob with al_len
					// 100000 grows to 131070 bytes and is trimmed to 100000.
					abl_data.AssignFrom(abl_data + busy_blick);
				}
				while (((PBLong)PBSystemFunctions.Len(abl_data.ToPBBlob()) < al_len));
				abl_data.AssignFrom(PBSystemFunctions.BlobMid(abl_data.ToPBBlob(), new PBULong(1), new PBULong(al_len)));
				return new PBInt(1);
			}
			abl_data.AssignFrom(PBSystemFunctions.Blob(PBSystemFunctions.Space(al_len), new PBEncodingValue(PBEncoding.EncodingANSI)));
			return new PBInt(1);
		}

		[PBFunction("of_readfile", new string[] { "string", "ref blob"}, PBModifier.None, PBFunctionType.PublicFunction)]
		public virtual PBInt of_readfile(PBString as_filename, ref PBBlob abl_data)
		{
			PBBlob blob_tmp = PBBlob.DefaultValue;
			PBLong ll_hd = PBLong.DefaultValue;
			// The file is opened in stream mode with the default access. A handle of zero or below
			// means the open failed, and the method returns -1.
			ll_hd = PBWinFunctions.FileOpen(as_filename, PBFileMode.StreamMode);
			if (ll_hd <= new PBInt(0))
			{
				return new PBInt(-1);
			}
			// Each chunk read is appended to abl_data, so any existing contents stay at the front.
			// The loop stops as soon as FileRead returns zero or a negative value, and the method
			// still returns 1.
			while ((PBLong)PBWinFunctions.FileRead(ll_hd, ref blob_tmp) > new PBInt(0))
			{
				abl_data.AssignFrom(abl_data + blob_tmp);
			}
			PBWinFunctions.FileClose(ll_hd);
			return new PBInt(1);
		}

		[PBFunction("of_compress", new string[] { "string", "ref blob", "ref blob"}, PBModifier.None, PBFunctionType.PublicFunction)]
		public virtual PBInt of_compress(PBString as_indicator, ref PBBlob abl_data, ref PBBlob abl_res)
		{
			PBLong ll_len = PBLong.DefaultValue;
			PBBlob abl_dst = PBBlob.DefaultValue;
			PBULong dest_len = PBULong.DefaultValue;
			PBULong data_len = PBULong.DefaultValue;
			PBInt li_rt = PBInt.DefaultValue;
			ll_len = PBSystemFunctions.Len(abl_data.ToPBBlob());
			data_len = (PBULong)ll_len;
			// Sizes the output buffer as the input plus 1% plus 12 bytes, to cover incompressible
			// data. For example, 2000 input bytes give a 2032-byte buffer.
			dest_len = (PBULong)((PBDecimal)data_len + (PBDecimal)data_len * new PBDecimal(0.01M) + new PBDecimal(12M));
			of_alloc((PBLong)dest_len, ref abl_dst);
			// On success dest_len is overwritten with the real compressed size. Any non-zero zlib
			// status ends the call with -1.
			li_rt = compress(ref abl_dst, ref dest_len, ref abl_data, data_len);
			if (li_rt != new PBInt(0))
			{
				return new PBInt(-1);
			}
			// Builds the 268-byte header. Bytes 1–256 hold as_indicator (the caller passes the
			// file path), byte 257 holds the integer 1, byte 261 holds the original length, and
			// byte 265 holds the compressed length.
			of_alloc(new PBLong(256) + new PBLong(12), ref abl_res);
			PBSystemFunctions.BlobEdit(ref abl_res, new PBULong(1), as_indicator);
			PBSystemFunctions.BlobEdit(ref abl_res, new PBULong((PBLong)new PBInt(256) + 1), new PBInt(1));
			PBSystemFunctions.BlobEdit(ref abl_res, new PBULong((PBLong)new PBInt(256) + 5), ll_len);
			PBSystemFunctions.BlobEdit(ref abl_res, new PBULong((PBLong)new PBInt(256) + 9), dest_len);
			// Only the first dest_len bytes of the over-sized buffer are appended, so the
			// compressed data begins at byte 269.
			abl_res.AssignFrom(abl_res + PBSystemFunctions.BlobMid(abl_dst.ToPBBlob(), new PBULong(1), dest_len));
			return new PBInt(1);
		}

		[PBFunction("of_uncompress", new string[] { "ref string", "ref blob", "ref blob"}, PBModifier.None, PBFunctionType.PublicFunction)]
		public virtual PBInt of_uncompress(ref PBString as_indicator, ref PBBlob abl_data, ref PBBlob abl_res)
		{
			PBInt li_rt = PBInt.DefaultValue;
			PBULong dest_len = PBULong.DefaultValue;
			PBULong data_len = PBULong.DefaultValue;
			PBBlob blob_tmp = PBBlob.DefaultValue;
			// The first 256 header bytes hold the path that was stored when compressing;
			// of_uncompressfile writes the output under its file name, beside the compressed file.
			as_indicator = PBSystemFunctions.String(PBSystemFunctions.BlobMid(abl_data.ToPBBlob(), new PBULong(1), new PBULong(256)));
			// Reads the four bytes at 261, the original length that of_compress stored. This value
			// becomes the size of the output buffer.
			dest_len = (PBULong)PBSystemFunctions.Long(PBSystemFunctions.BlobMid(abl_data.ToPBBlob(), new PBULong((PBLong)new PBInt(256) + 5), new PBULong(4)));
			// A header with no usable length yields 0 rather than -1, and zlib is not called.
			if ((PBSystemFunctions.IsNull(dest_len) | (dest_len < new PBInt(1))))
			{
				return new PBInt(0);
			}
			of_alloc((PBLong)dest_len, ref abl_res);
			// Starting at byte 269 skips the compressed-length field at 265, so everything to the
			// end of the blob is passed to zlib as input.
			blob_tmp.AssignFrom(PBSystemFunctions.BlobMid(abl_data.ToPBBlob(), new PBULong((PBLong)new PBInt(256) + 13)));
			data_len = (PBULong)PBSystemFunctions.Len(blob_tmp.ToPBBlob());
			// abl_res keeps the size that was allocated from the header. The updated dest_len that
			// zlib returns is not read afterwards.
			li_rt = uncompress(ref abl_res, ref dest_len, ref blob_tmp, data_len);
			if (li_rt != new PBInt(0))
			{
				return new PBInt(-1);
			}
			return new PBInt(1);
		}

		[PBFunction("of_writefile", new string[] { "string", "ref blob"}, PBModifier.None, PBFunctionType.PublicFunction)]
		public virtual PBLong of_writefile(PBString as_filename, ref PBBlob abl_data)
		{
			PBLong ll_hd = PBLong.DefaultValue;
			PBLong ll_offset = PBLong.DefaultValue;
			PBLong ll_len = PBLong.DefaultValue;
			PBLong ll_rt = PBLong.DefaultValue;
			// The file is opened for writing in replace mode with a write lock, so an existing
			// file is overwritten.
			ll_hd = PBWinFunctions.FileOpen(as_filename, PBFileMode.StreamMode, PBFileAccess.Write, PBFileLock.LockWrite, PBWriteMode.Replace);
			if (ll_hd <= new PBInt(0))
			{
				return new PBInt(-1);
			}
			ll_len = PBSystemFunctions.Len(abl_data.ToPBBlob());
			do
			{
				// Each call writes everything from the current offset to the end of the blob. The
				// returned count advances the offset until all ll_len bytes are written, a write
				// returns zero, or a write fails.
				ll_rt = PBWinFunctions.FileWrite(ll_hd, PBSystemFunctions.BlobMid(abl_data.ToPBBlob(), new PBULong(ll_offset + new PBInt(1))).ToPBBlob());
				if (ll_rt < new PBInt(0))
				{
					PBWinFunctions.FileClose(ll_hd);
					return new PBInt(-1);
				}
				if (ll_rt == new PBInt(0))
				{
					break;
				}
				ll_offset += ll_rt;
				if (ll_offset >= ll_len)
				{
					break;
				}
			}
			while (true);
			PBWinFunctions.FileClose(ll_hd);
			// Returns the number of bytes written, or -1 if the open or any write failed (after
			// closing the handle).
			return ll_offset;
		}

		[PBEvent("create")]
		public override void create()
		{
			// The base object is created before the constructor event fires, which sets ib_win32
			// before any method uses it.
			base.create();
			TriggerEvent("constructor");
		}

		[PBEvent("destroy")]
		public override void destroy()
		{
			// The destructor event runs while the base object still exists.
			TriggerEvent("destructor");
			base.destroy();
		}

		[PBEvent("constructor")]
		[PBEventToken(PBEventTokens.C_SYSTEM_CONSTRUCTOR)]
		public override PBLong constructor()
		{
			// ib_win32 is true whenever the environment does not report Win16. This sends of_alloc
			// down its single Space-based path.
			PBEnvironment al_env = ((IPBSession)PBSessionBase.GetCurrentSession()).CreateInstance(typeof(PBEnvironment)) as PBEnvironment;
			PBWinFunctions.GetEnvironment(ref al_env);
			ib_win32 = !al_env.Win16;
			return new PBInt(0);
		}

		public c__nv_compression() 
		{
			_init();
		}

		/// <summary>
		/// An unbounded any array is unpacked into a new instance, and null is returned if
		/// FromUnboundedAnyArray reports nothing greater than zero. Any other value is cast
		/// directly.
		/// </summary>
		public static explicit operator c__nv_compression(PBAny v)
		{
			if (v.Value is PBUnboundedAnyArray)
			{
				PBUnboundedAnyArray arr = (PBUnboundedAnyArray)v.Value;
				c__nv_compression result = new c__nv_compression();
				if (result.FromUnboundedAnyArray(arr) > 0)
				{
					return result;
				}
				return null;
			}
			return (c__nv_compression)v.Value;
		}

	}

