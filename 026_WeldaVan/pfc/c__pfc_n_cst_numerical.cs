// PFC service pfc_n_cst_numerical (compfc.pbl, not part of this source): the members 026 calls, written from its callers.
using Sybase.PowerBuilder;

[PBGroup("pfc_n_cst_numerical", PBGroupType.NonVisual, "", "compfc.pbl", null, "dotnetxmlapi")]
internal partial class c__pfc_n_cst_numerical : PBNonVisualObject
{
    /// <summary>Whether bit ai_bit (1 = lowest) of al_value is set.</summary>
    public virtual PBBoolean of_getbit(PBLong al_value, PBUInt ai_bit)
    {
        if ((bool)PBSystemFunctions.IsNull(al_value) || (bool)PBSystemFunctions.IsNull(ai_bit)) return new PBBoolean();
        int bit = (int)(ushort)ai_bit;
        return new PBBoolean(bit >= 1 && bit <= 32 && (((int)al_value >> (bit - 1)) & 1) == 1);
    }
    public virtual PBLong of_bitwiseand(PBLong al_value1, PBLong al_value2)
    {
        if ((bool)PBSystemFunctions.IsNull(al_value1) || (bool)PBSystemFunctions.IsNull(al_value2)) return new PBLong();
        return new PBLong((int)al_value1 & (int)al_value2);
    }
}

[PBGroup("n_cst_numerical", PBGroupType.NonVisual, "", "compfc.pbl", null, "dotnetxmlapi")]
internal partial class c__n_cst_numerical : c__pfc_n_cst_numerical
{
}
