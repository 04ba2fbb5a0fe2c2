// PFC service pfc_n_cst_dirattrib (compfc.pbl, not part of this source): the members 026 calls, written from its callers.
using Sybase.PowerBuilder;

[PBGroup("pfc_n_cst_dirattrib", PBGroupType.NonVisual, "", "compfc.pbl", null, "dotnetxmlapi")]
internal partial class c__pfc_n_cst_dirattrib : PBNonVisualObject
{
    /// <summary>
    /// Each field is a public instance variable registered under its PowerScript name, with
    /// pfc_n_cst_dirattrib as owner, and it starts at its type's DefaultValue.
    /// </summary>
    [PBVariable(VariableTypeKind.Instance, "is_filename", null, "pfc_n_cst_dirattrib", null, null, PBModifier.Public, "")]
    public PBString is_filename = PBString.DefaultValue;
    /// <summary>
    /// ib_readonly through ib_drive are separate PBBoolean flags, one per attribute, and each
    /// starts at PBBoolean.DefaultValue.
    /// </summary>
    [PBVariable(VariableTypeKind.Instance, "ib_readonly", null, "pfc_n_cst_dirattrib", null, null, PBModifier.Public, "")]
    public PBBoolean ib_readonly = PBBoolean.DefaultValue;
    [PBVariable(VariableTypeKind.Instance, "ib_hidden", null, "pfc_n_cst_dirattrib", null, null, PBModifier.Public, "")]
    public PBBoolean ib_hidden = PBBoolean.DefaultValue;
    [PBVariable(VariableTypeKind.Instance, "ib_system", null, "pfc_n_cst_dirattrib", null, null, PBModifier.Public, "")]
    public PBBoolean ib_system = PBBoolean.DefaultValue;
    [PBVariable(VariableTypeKind.Instance, "ib_subdirectory", null, "pfc_n_cst_dirattrib", null, null, PBModifier.Public, "")]
    public PBBoolean ib_subdirectory = PBBoolean.DefaultValue;
    [PBVariable(VariableTypeKind.Instance, "ib_archive", null, "pfc_n_cst_dirattrib", null, null, PBModifier.Public, "")]
    public PBBoolean ib_archive = PBBoolean.DefaultValue;
    [PBVariable(VariableTypeKind.Instance, "ib_drive", null, "pfc_n_cst_dirattrib", null, null, PBModifier.Public, "")]
    public PBBoolean ib_drive = PBBoolean.DefaultValue;
    /// <summary>
    /// The last-write moment is kept in two fields, a PBDate here and a PBTime below, each with its
    /// own default.
    /// </summary>
    [PBVariable(VariableTypeKind.Instance, "id_lastwritedate", null, "pfc_n_cst_dirattrib", null, null, PBModifier.Public, "")]
    public PBDate id_lastwritedate = PBDate.DefaultValue;
    [PBVariable(VariableTypeKind.Instance, "it_lastwritetime", null, "pfc_n_cst_dirattrib", null, null, PBModifier.Public, "")]
    public PBTime it_lastwritetime = PBTime.DefaultValue;
    /// <summary>
    /// The size is a PBDouble rather than an integer type, so it starts at PBDouble.DefaultValue.
    /// </summary>
    [PBVariable(VariableTypeKind.Instance, "idb_filesize", null, "pfc_n_cst_dirattrib", null, null, PBModifier.Public, "")]
    public PBDouble idb_filesize = PBDouble.DefaultValue;
}
