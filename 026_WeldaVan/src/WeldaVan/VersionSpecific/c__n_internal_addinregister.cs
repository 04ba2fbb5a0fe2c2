/*
 * Keeps a register of add-ins that is checked against a database connection through a datastore.
 * The instance must be initialised with a connected transaction before isregistered is called,
 * because isregistered retrieves through the ids_addins datastore that initialise creates. The two
 * encrypt methods turn public ids into strings using the same key strings that isregistered passes
 * to decrypt, so callers can hand isregistered those encrypted values. The destructor releases the
 * datastore.
 */
using System.Windows.Forms;
using Sybase.PowerBuilder;

//$<add:using>
using Sybase.PowerBuilder.WinWebDataWindow;

//$<add:using>
//$<autowire:Sybase.PowerBuilder.Win.Enumerations>
using Sybase.PowerBuilder.Win;

	[Sybase.PowerBuilder.PBGroupAttribute("n_internal_addinregister", Sybase.PowerBuilder.PBGroupType.PowerObject, @"", @"c:\users\administrator\desktop\powerbuilder repositories\7.02.000\7.02.000000 2017-10-02 plj 2. full build\intnlobj.pbl", null, "dotnetxmlapi")]
	internal class c__n_internal_addinregister : c__n_internalobject
	{
		#region "Attributes"
		//$<prototype:n_internal_addinregister:autowire>
		[Sybase.PowerBuilder.PBVariableAttribute(Sybase.PowerBuilder.VariableTypeKind.Instance, "ids_addins", null, "n_internal_addinregister", null, null, Sybase.PowerBuilder.PBModifier.Protected, "")]
		protected c__n_ds ids_addins;
		//$</prototype:n_internal_addinregister:autowire>
		#endregion "Attributes"

		#region "Methods"
		//$<prototype:n_internal_addinregister:manual>
		[Sybase.PowerBuilder.PBFunctionAttribute("isregistered", new string[]{"string","string"}, Sybase.PowerBuilder.PBModifier.Public, Sybase.PowerBuilder.PBFunctionType.Function)]
		public virtual Sybase.PowerBuilder.PBInt isregistered(Sybase.PowerBuilder.PBString developerid, Sybase.PowerBuilder.PBString addinid)
		{
			PBLong ll_retrieved = PBLong.DefaultValue;
			c__n_encryptor lo_encryptor;
			lo_encryptor = (c__n_encryptor)(((IPBSession)PBSessionBase.GetCurrentSession()).CreateInstance(typeof(c__n_encryptor)));
			PBString developerid_decrypted, addinid_decrypted;
			developerid_decrypted = PBString.DefaultValue;
			addinid_decrypted = PBString.DefaultValue;
			// The non-short-circuit | evaluates both lengths, and either id shorter than 10
			// characters rejects the call. For example, a 3-character developer id returns -1
			// whatever the add-in id is.
			if ((bool)(PBSystemFunctions.Len(developerid) < 10 | PBSystemFunctions.Len(addinid) < 10))
			{
				return new Sybase.PowerBuilder.PBInt(-1);
			}
			//Allow some override to enable outtesting etc
			if ((bool)(developerid == new PBString("<override-developer-id>") & addinid == new PBString("<override-addin-id>")))
			{
				// Only the exact pair of override strings takes this branch; it reports 1 without
				// decrypting or touching the database.
				ll_retrieved = 1;
			}
			else
			{
				developerid_decrypted = lo_encryptor.decrypt(developerid, new PBString("<developer-id-key>"));
				addinid_decrypted = lo_encryptor.decrypt(addinid, new PBString("<addin-id-key>"));
				// The decrypted ids become a two-element retrieval argument array in the order
				// developer id, then add-in id. Whatever the datastore's safe retrieve returns
				// becomes this method's result.
				ll_retrieved = (PBLong)of_saferetrieve_1_1875022546_1583897533(ids_addins, (PBUnboundedAnyArray)(object)((PBArray)new PBBoundedStringArray(new PBArray.ArrayBounds(new int[]{1, 2}, false), new PBString[]{developerid_decrypted, addinid_decrypted})).ToUnbounded(typeof(Sybase.PowerBuilder.PBAny)));
			}
			// The long result is narrowed to PBInt for the return type.
			return (PBInt)ll_retrieved;
		}

		[Sybase.PowerBuilder.PBFunctionAttribute("encryptdeveloperid", new string[]{"string"}, Sybase.PowerBuilder.PBModifier.Public, Sybase.PowerBuilder.PBFunctionType.Function)]
		public virtual Sybase.PowerBuilder.PBString encryptdeveloperid(Sybase.PowerBuilder.PBString publicdeveloperid)
		{
			c__n_encryptor lo_encryptor;
			lo_encryptor = (c__n_encryptor)(((IPBSession)PBSessionBase.GetCurrentSession()).CreateInstance(typeof(c__n_encryptor)));
			PBString ls_encryptedid;
			ls_encryptedid = PBString.DefaultValue;
			// Uses the same key string that isregistered passes to decrypt for the developer id.
			ls_encryptedid = lo_encryptor.encrypt(publicdeveloperid, new PBString("<developer-id-key>"));

			return ls_encryptedid;
		}

		[Sybase.PowerBuilder.PBFunctionAttribute("encryptaddinid", new string[]{"string"}, Sybase.PowerBuilder.PBModifier.Public, Sybase.PowerBuilder.PBFunctionType.Function)]
		public virtual Sybase.PowerBuilder.PBString encryptaddinid(Sybase.PowerBuilder.PBString publicaddinid)
		{
			c__n_encryptor lo_encryptor;
			lo_encryptor = (c__n_encryptor)(((IPBSession)PBSessionBase.GetCurrentSession()).CreateInstance(typeof(c__n_encryptor)));
			PBString ls_encryptedid;
			ls_encryptedid = PBString.DefaultValue;
			// Uses the same key string that isregistered passes to decrypt for the add-in id.
			ls_encryptedid = lo_encryptor.encrypt(publicaddinid, new PBString("<addin-id-key>"));

			return ls_encryptedid;
		}

		[Sybase.PowerBuilder.PBFunctionAttribute("initialise", new string[]{"n_tr"}, Sybase.PowerBuilder.PBModifier.Public, Sybase.PowerBuilder.PBFunctionType.Function)]
		public virtual Sybase.PowerBuilder.PBInt initialise(c__n_tr connectwith)
		{
			// An invalid connection is checked before its connected state, so of_isconnected is
			// only reached on a valid object.
			if ((bool)!PBSystemFunctions.IsValid(connectwith))
			{
				getappobj().geterror().throwerror(new PBString("Error"), new PBString("Add-ins Register, Connection object not valid"));
			}
			else if ((bool)!connectwith.of_isconnected())
			{
				getappobj().geterror().throwerror(new PBString("Error"), new PBString("Add-ins Register, Connection object not connected"));
			}
	
			// Destroys any datastore from an earlier call before creating a new one, so repeated
			// initialise calls do not leave the old datastore alive.
			if ((bool)PBSystemFunctions.IsValid(ids_addins))
			{
				((IPBSession)PBSession.CurrentSession).DestroyObject(ids_addins);
			}
			this.ids_addins = (c__n_ds) this.CreateInstance(typeof(c__n_ds));
			//-Assign a dataobject to the datastore
			this.ids_addins.DataObject = "d_system_comaddinregister";
			// Binds the datastore to the supplied connection, which the retrieval in isregistered
			// depends on.
			this.ids_addins.of_settransobject(connectwith);
			return 1;
		}
		//$</prototype:n_internal_addinregister:manual>

		#endregion "Methods"

		#region "Event"
		//$<prototype:n_internal_addinregister:autowire>
		[Sybase.PowerBuilder.PBEventAttribute("create")]
		public override void create()
		{
			base.create();
			return;
		}

		[Sybase.PowerBuilder.PBEventAttribute("destroy")]
		public override void destroy()
		{
			base.destroy();
			return;
		}

		[Sybase.PowerBuilder.PBEventToken(Sybase.PowerBuilder.PBEventTokens.Destroy)]
		[Sybase.PowerBuilder.PBEventAttribute("destructor")]
		public override Sybase.PowerBuilder.PBLong destructor()
		{
			base.destructor();
			//-------PB CODE BEGIN-------//

			base.destructor();
			// Releases the datastore only if initialise created one; otherwise ids_addins is unset
			// and is skipped.
			if ((bool)PBSystemFunctions.IsValid(this.ids_addins))
			{
				((IPBSession)PBSession.CurrentSession).DestroyObject(this.ids_addins);
			}
	
			return 0;
			//-------PB CODE END-------//
		}
		//$</prototype:n_internal_addinregister:autowire>

		#endregion "Event"

		#region "Function proxies and helpers"
		//$<prototype:n_internal_addinregister:autowire>

		public Sybase.PowerBuilder.PBInt of_saferetrieve_1_1875022546_1583897533(c__n_ds this__object, Sybase.PowerBuilder.PBArray args)
		{
			// Copies the incoming array into a fresh unbounded any array before forwarding it, so
			// the callee receives the argument type it expects.
			PBArray __local__args = new Sybase.PowerBuilder.PBUnboundedAnyArray();
			__local__args.AssignFrom(args);
			return this__object.of_saferetrieve_1_1875022546(__local__args);
 		}
		//$</prototype:n_internal_addinregister:autowire>
		#endregion "Function proxies and helpers"

		#region "Constructor"
		//$<prototype:n_internal_addinregister:manual>
		public c__n_internal_addinregister() : base()
		{
			this._init();
		}
		//$</prototype:n_internal_addinregister:manual>
		#endregion "Constructor"

		#region "Static fields"
		#endregion "Static fields"

		#region "Static constructor"
		#endregion "Static constructor"

		#region "Conversion operators"
		//$<prototype:n_internal_addinregister:manual>
		public static explicit operator c__n_internal_addinregister (PBAny v)
		{
			// A value holding an unbounded any array is turned into a new instance that is filled
			// from that array.
			if (v.Value is PBUnboundedAnyArray) 
			{
				PBUnboundedAnyArray _arr = (PBUnboundedAnyArray) v.Value;
				c__n_internal_addinregister _out = new c__n_internal_addinregister();
				// Returns null when filling from the array yields zero or less.
				if (_out.FromUnboundedAnyArray(_arr) > 0)
				     return _out;
				else
				    return null;
			}
			// Any other value is cast directly, so a value of an unrelated type throws an
			// InvalidCastException.
			return (c__n_internal_addinregister) v.Value;
		}
		//$</prototype:n_internal_addinregister:manual>
		#endregion "Conversion operators"
	}

