/*
 * Forwards calls from .NET to a wrapped PowerBuilder nonvisual object held in __nvo__. Each method
 * switches to that object's session, converts strings and byte arrays to PowerBuilder types, calls
 * through, copies ref results back and restores the previous session.
 */
using System;
using Sybase.PowerBuilder;
using Sybase.PowerBuilder.Win;

namespace WeldaVan.VersionSpecific
{
	[System.Diagnostics.DebuggerStepThrough]
	public class nv_compression : IDisposable
	{
		internal c__nv_compression __nvo__;
		private bool  ____disposed____;

		public void Dispose()
		{
			// The flag keeps a second Dispose from destroying the object again.
			if (____disposed____) return;
			____disposed____ = true;
			c__dotnetxmlapi.InitSession(__nvo__.Session);
			PBSession.CurrentSession.DestroyObject(__nvo__);
			c__dotnetxmlapi.RestoreOldSession();
		}

		public  nv_compression()
		{
			c__dotnetxmlapi.InitAssembly();
			// The second argument is true only when the runtime type is exactly nv_compression,
			// not a subclass.
			__nvo__ = (c__nv_compression)PBSession.CurrentSession.CreateInstance(typeof(c__nv_compression), "nv_compression" == GetType().Name);
			c__dotnetxmlapi.RestoreOldSession();
		}

		/// <summary>
		/// Wraps an existing object without creating a new instance.
		/// </summary>
		internal nv_compression( c__nv_compression nvo)
		{
			__nvo__ = nvo;
		}

		// Methods
		public virtual short  of_compress(string as_indicator, ref byte[] abl_data, ref byte[] abl_res)
		{
			c__dotnetxmlapi.InitSession(__nvo__.Session);
			short  __pbreturnval;
			{
				PBString tmp_2 = new PBString(as_indicator);
				PBBlob tmp_3 = (PBBlob)abl_data;
				PBBlob tmp_4 = (PBBlob)abl_res;
				__pbreturnval = (short)__nvo__.of_compress(tmp_2, ref tmp_3, ref tmp_4);
				// Copied back because the wrapped call may replace the blobs.
				abl_data = (byte[])tmp_3;
				abl_res = (byte[])tmp_4;
			c__dotnetxmlapi.RestoreOldSession();
				return __pbreturnval;
			}

		}

		public virtual short  of_uncompress(ref string as_indicator, ref byte[] abl_data, ref byte[] abl_res)
		{
			c__dotnetxmlapi.InitSession(__nvo__.Session);
			short  __pbreturnval;
			{
				// as_indicator is ref here, so any new value reaches the caller.
				PBString tmp_1 = (PBString)as_indicator;
				PBBlob tmp_2 = (PBBlob)abl_data;
				PBBlob tmp_3 = (PBBlob)abl_res;
				__pbreturnval = (short)__nvo__.of_uncompress(ref tmp_1, ref tmp_2, ref tmp_3);
				as_indicator = (string)tmp_1;
				abl_data = (byte[])tmp_2;
				abl_res = (byte[])tmp_3;
			c__dotnetxmlapi.RestoreOldSession();
				return __pbreturnval;
			}

		}



	}
}
