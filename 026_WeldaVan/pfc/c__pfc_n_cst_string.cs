// PFC service pfc_n_cst_string (compfc.pbl, not part of this source): the members 026 calls, written from its callers.
using Sybase.PowerBuilder;

[PBGroup("pfc_n_cst_string", PBGroupType.NonVisual, "", "compfc.pbl", null, "dotnetxmlapi")]
internal partial class c__pfc_n_cst_string : PBNonVisualObject
{
    /// <summary>Replaces every occurrence of as_old in as_source by as_new (case-sensitive unless ab_ignorecase).</summary>
    public virtual PBString of_globalreplace(PBString as_source, PBString as_old, PBString as_new) { return of_globalreplace(as_source, as_old, as_new, new PBBoolean(false)); }
    public virtual PBString of_globalreplace(PBString as_source, PBString as_old, PBString as_new, PBBoolean ab_ignorecase)
    {
        // A null argument of any kind gives a null string.
        if ((bool)PBSystemFunctions.IsNull(as_source) || (bool)PBSystemFunctions.IsNull(as_old) || (bool)PBSystemFunctions.IsNull(as_new) || (bool)PBSystemFunctions.IsNull(ab_ignorecase)) return new PBString();
        string src = as_source, old = as_old, rep = as_new;
        // An empty search string returns the source unchanged, which also keeps the loop below
        // from never ending.
        if (old.Length == 0) return as_source;
        var cmp = (bool)ab_ignorecase ? System.StringComparison.OrdinalIgnoreCase : System.StringComparison.Ordinal;
        var sb = new System.Text.StringBuilder();
        int pos = 0, hit;
        // Matches do not overlap, and scanning resumes after each match, so inserted text is never
        // searched again: "aaaa" with "aa" replaced by "b" gives "bb", and "a" replaced by "aa" in
        // "aaa" gives "aaaaaa".
        while ((hit = src.IndexOf(old, pos, cmp)) >= 0) { sb.Append(src, pos, hit - pos).Append(rep); pos = hit + old.Length; }
        sb.Append(src, pos, src.Length - pos);
        return new PBString(sb.ToString());
    }

    /// <summary>Position of the last occurrence of as_target in as_source (0 when absent).</summary>
    public virtual PBLong of_lastpos(PBString as_source, PBString as_target) { return of_lastpos(as_source, as_target, PBSystemFunctions.Len(as_source)); }
    public virtual PBLong of_lastpos(PBString as_source, PBString as_target, PBLong al_start)
    {
        if ((bool)PBSystemFunctions.IsNull(as_source) || (bool)PBSystemFunctions.IsNull(as_target) || (bool)PBSystemFunctions.IsNull(al_start)) return new PBLong();
        // Positions are 1-based; the start is clamped to the length and the search runs backward
        // from index start-1.
        string s = as_source; int start = System.Math.Min((int)al_start, s.Length);
        if (start <= 0 || ((string)as_target).Length == 0) return new PBLong(0);
        // For "abcabc" and "bc", the 0-based hit is 4, so 5 is returned; a miss gives -1+1 = 0.
        return new PBLong(s.LastIndexOf((string)as_target, start - 1, System.StringComparison.Ordinal) + 1);
    }

    /// <summary>Splits as_source at as_delimiter into as_array; returns the number of elements.</summary>
    public virtual PBLong of_parsetoarray_3_345252223(PBString as_source, PBString as_delimiter, ref PBArray as_array) { return of_parsetoarray_4_345252223(as_source, as_delimiter, ref as_array, new PBBoolean(true)); }
    public virtual PBLong of_parsetoarray_4_345252223(PBString as_source, PBString as_delimiter, ref PBArray as_array, PBBoolean ab_casesensitive)
    {
        // On null input the array is not reset and keeps its previous contents.
        if ((bool)PBSystemFunctions.IsNull(as_source) || (bool)PBSystemFunctions.IsNull(as_delimiter)) return new PBLong(-1);
        as_array.AssignFrom(new PBUnboundedStringArray());
        string s = as_source, d = as_delimiter;
        // An empty source gives 0 elements, while an empty delimiter returns the whole source as
        // one element.
        if (s.Length == 0) return new PBLong(0);
        if (d.Length == 0) { as_array.Add(new PBString(s)); return new PBLong(1); }
        // The three-argument overload passes true, so matching is case-sensitive by default.
        var cmp = (bool)ab_casesensitive ? System.StringComparison.Ordinal : System.StringComparison.OrdinalIgnoreCase;
        int pos = 0, hit;
        while ((hit = s.IndexOf(d, pos, cmp)) >= 0) { as_array.Add(new PBString(s.Substring(pos, hit - pos))); pos = hit + d.Length; }
        // Adjacent and trailing delimiters produce empty elements: "a,,b," split on "," gives "a",
        // "", "b", "" and returns 4.
        as_array.Add(new PBString(s.Substring(pos)));
        return new PBLong(as_array.Count);
    }

    /// <summary>Joins the elements of as_source with as_delimiter into as_ref_string; returns 1, or -1 for null arguments.</summary>
    public virtual PBLong of_arraytostring_3_345252223(PBArray as_source, PBString as_delimiter, ref PBString as_ref_string)
    {
        if ((bool)PBSystemFunctions.IsNull(as_delimiter) || as_source == null) return new PBLong(-1);
        var parts = new System.Collections.Generic.List<string>();
        // Each element is converted with String(), and a null result becomes "", so an empty array
        // yields "".
        foreach (var e in as_source) parts.Add((string)PBSystemFunctions.String(e) ?? "");
        as_ref_string = new PBString(string.Join((string)as_delimiter, parts));
        return new PBLong(1);
    }
}

[PBGroup("n_cst_string", PBGroupType.NonVisual, "", "compfc.pbl", null, "dotnetxmlapi")]
internal partial class c__n_cst_string : c__pfc_n_cst_string
{
}
