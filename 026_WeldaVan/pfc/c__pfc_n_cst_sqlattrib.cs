// PFC service pfc_n_cst_sqlattrib (compfc.pbl, not part of this source): the members 026 calls, written from its callers.
using Sybase.PowerBuilder;

[PBGroup("pfc_n_cst_sqlattrib", PBGroupType.NonVisual, "", "compfc.pbl", null, "dotnetxmlapi")]
internal partial class c__pfc_n_cst_sqlattrib : PBNonVisualObject
{
    /// <summary>
    /// of_parse sets this to "SELECT" when a top-level SELECT is found, and otherwise to the first
    /// word upper-cased.
    /// </summary>
    [PBVariable(VariableTypeKind.Instance, "s_verb", null, "pfc_n_cst_sqlattrib", null, null, PBModifier.Public, "")]
    public PBString s_verb = PBString.DefaultValue;
    /// <summary>
    /// This is the trimmed text between the keyword and the next top-level clause keyword; it is
    /// empty when the clause is absent.
    /// </summary>
    [PBVariable(VariableTypeKind.Instance, "s_columns", null, "pfc_n_cst_sqlattrib", null, null, PBModifier.Public, "")]
    public PBString s_columns = PBString.DefaultValue;
    /// <summary>
    /// Tables are stored as raw FROM text, with any join syntax kept as written.
    /// </summary>
    [PBVariable(VariableTypeKind.Instance, "s_tables", null, "pfc_n_cst_sqlattrib", null, null, PBModifier.Public, "")]
    public PBString s_tables = PBString.DefaultValue;
    [PBVariable(VariableTypeKind.Instance, "s_values", null, "pfc_n_cst_sqlattrib", null, null, PBModifier.Public, "")]
    public PBString s_values = PBString.DefaultValue;
    /// <summary>
    /// The WHERE keyword itself is excluded; of_assemble adds it back only when this text is not
    /// blank.
    /// </summary>
    [PBVariable(VariableTypeKind.Instance, "s_where", null, "pfc_n_cst_sqlattrib", null, null, PBModifier.Public, "")]
    public PBString s_where = PBString.DefaultValue;
    [PBVariable(VariableTypeKind.Instance, "s_order", null, "pfc_n_cst_sqlattrib", null, null, PBModifier.Public, "")]
    public PBString s_order = PBString.DefaultValue;
    [PBVariable(VariableTypeKind.Instance, "s_group", null, "pfc_n_cst_sqlattrib", null, null, PBModifier.Public, "")]
    public PBString s_group = PBString.DefaultValue;
    [PBVariable(VariableTypeKind.Instance, "s_having", null, "pfc_n_cst_sqlattrib", null, null, PBModifier.Public, "")]
    public PBString s_having = PBString.DefaultValue;
}
