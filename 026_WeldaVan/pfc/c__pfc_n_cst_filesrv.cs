// PFC service pfc_n_cst_filesrv (compfc.pbl, not part of this source): the members 026 calls, written from its callers.
using Sybase.PowerBuilder;

[PBGroup("pfc_n_cst_filesrv", PBGroupType.NonVisual, "", "compfc.pbl", null, "dotnetxmlapi")]
internal partial class c__pfc_n_cst_filesrv : PBNonVisualObject
{
    /// <summary>
    /// When the platform's directory separator is '/', backslashes become forward slashes so
    /// Windows-style specs still resolve, and a null path becomes ""; on Windows the path is
    /// returned as it came in, null included.
    /// </summary>
    static string Native(string p) { return System.IO.Path.DirectorySeparatorChar == '/' ? (p ?? "").Replace('\\', '/') : p; }

    /// <summary>Splits a file specification into drive, directory (ending in a backslash) and file name.</summary>
    public virtual PBInt of_parsepath(PBString as_filespec, ref PBString as_drive, ref PBString as_directory, ref PBString as_file)
    {
        // A null spec returns -1 and leaves all three ref arguments unchanged.
        if ((bool)PBSystemFunctions.IsNull(as_filespec)) return new PBInt(-1);
        string s = as_filespec;
        int colon = s.IndexOf(':');
        // The drive is everything up to and including the first colon. For example,
        // "C:\data\file.txt" gives drive "C:", directory "\data\" and file "file.txt", while
        // "report.txt" gives an empty drive and directory.
        as_drive = new PBString(colon >= 0 ? s.Substring(0, colon + 1) : "");
        string rest = colon >= 0 ? s.Substring(colon + 1) : s;
        // Only backslashes split directory from file here, so a path written with forward slashes
        // stays whole in the file part.
        int slash = rest.LastIndexOf('\\');
        as_directory = new PBString(slash >= 0 ? rest.Substring(0, slash + 1) : "");
        as_file = new PBString(slash >= 0 ? rest.Substring(slash + 1) : rest);
        return new PBInt(1);
    }

    /// <summary>Lists the entries matching as_filespec (subfolders as "[name]", parent as "[..]") into anv_dirlist.</summary>
    public virtual PBInt of_dirlist_3_377211515(PBString as_filespec, PBLong al_filetype, ref PBArray anv_dirlist)
    {
        // The list is emptied before the null check, so callers get an empty array on every -1
        // return as well.
        anv_dirlist.AssignFrom(new PBUnboundedArray(typeof(c__n_cst_dirattrib)));
        if ((bool)PBSystemFunctions.IsNull(as_filespec)) return new PBInt(-1);
        string spec = Native(as_filespec);
        string dir = System.IO.Path.GetDirectoryName(spec), pattern = System.IO.Path.GetFileName(spec);
        // A spec such as "*.txt" has no folder part, so the current directory is searched.
        if (string.IsNullOrEmpty(dir)) dir = ".";
        // A spec ending in a separator has no file part, so every entry of that folder matches.
        if (string.IsNullOrEmpty(pattern)) pattern = "*";
        if (!System.IO.Directory.Exists(dir)) return new PBInt(-1);
        var numerical = (c__n_cst_numerical)CreateInstance(typeof(c__n_cst_numerical));
        // Bit 5 (value 16) of al_filetype asks for folders: "[..]" and the bracketed subfolders
        // are added only when it is set, while files are passed to Add either way.
        bool dirs = (bool)numerical.of_getbit(al_filetype, new PBUInt(5));
        if (dirs) Add(ref anv_dirlist, "[..]", true, null, al_filetype);
        if (dirs) foreach (var d in System.IO.Directory.GetDirectories(dir, pattern)) Add(ref anv_dirlist, "[" + System.IO.Path.GetFileName(d) + "]", true, d, al_filetype);
        foreach (var f in System.IO.Directory.GetFiles(dir, pattern)) Add(ref anv_dirlist, System.IO.Path.GetFileName(f), false, f, al_filetype);
        return new PBInt(1);
    }

    void Add(ref PBArray list, string name, bool subdir, string path, PBLong filetype)
    {
        // "[..]" comes in with a null path and is given only the Directory attribute, so its mask
        // is 16 and it gets no date or size.
        var attrs = path == null ? System.IO.FileAttributes.Directory : System.IO.File.GetAttributes(path);
        // Mask bits are read-only 1, hidden 2, system 4, subdirectory 16 and archive 32; a hidden
        // read-only file with no other attributes gives 3.
        ulong mask = (ulong)((attrs & System.IO.FileAttributes.ReadOnly) != 0 ? 1 : 0) | (ulong)((attrs & System.IO.FileAttributes.Hidden) != 0 ? 2 : 0)
                   | (ulong)((attrs & System.IO.FileAttributes.System) != 0 ? 4 : 0) | (ulong)(subdir ? 16 : 0) | (ulong)((attrs & System.IO.FileAttributes.Archive) != 0 ? 32 : 0);
        // In this class of_includefile returns true for every entry, so nothing is filtered out
        // unless a descendant overrides it.
        if (!(bool)of_includefile(new PBString(name), filetype, new PBULong((uint)mask))) return;
        var a = (c__n_cst_dirattrib)CreateInstance(typeof(c__n_cst_dirattrib));
        a.is_filename = new PBString(name);
        a.ib_subdirectory = new PBBoolean(subdir);
        a.ib_readonly = new PBBoolean((mask & 1) != 0); a.ib_hidden = new PBBoolean((mask & 2) != 0); a.ib_system = new PBBoolean((mask & 4) != 0); a.ib_archive = new PBBoolean((mask & 32) != 0);
        if (path != null)
        {
            var t = System.IO.File.GetLastWriteTime(path);
            a.id_lastwritedate = new PBDate(t); a.it_lastwritetime = new PBTime(t);
            // Folders report size 0; only plain files are measured.
            a.idb_filesize = new PBDouble(subdir ? 0 : (double)new System.IO.FileInfo(path).Length);
        }
        list.Add(a);
    }

    /// <summary>The last write date and time of a file; 1, or -1 when it does not exist.</summary>
    public virtual PBInt of_getlastwritedatetime(PBString as_filename, ref PBDate ad_date, ref PBTime at_time)
    {
        string f = Native(as_filename);
        // Only files count here: a directory path returns -1.
        if (!System.IO.File.Exists(f)) return new PBInt(-1);
        var t = System.IO.File.GetLastWriteTime(f);
        ad_date = new PBDate(t); at_time = new PBTime(t);
        return new PBInt(1);
    }
    /// <summary>Copies a file; with ab_append the source is appended to the target.</summary>
    public virtual PBInt of_filecopy(PBString as_sourcefile, PBString as_targetfile, PBBoolean ab_append)
    {
        try
        {
            if (!System.IO.File.Exists(as_sourcefile)) return new PBInt(-1);
            // Append mode creates the target when it is missing and reads the whole source into
            // memory first; copy mode overwrites an existing target.
            if ((bool)ab_append)
                using (var o = new System.IO.FileStream(as_targetfile, System.IO.FileMode.Append)) { var b = System.IO.File.ReadAllBytes(as_sourcefile); o.Write(b, 0, b.Length); }
            else System.IO.File.Copy(as_sourcefile, as_targetfile, true);
            return new PBInt(1);
        }
        catch (System.Exception) { return new PBInt(-1); }
    }

    /// <summary>Whether a directory entry is listed for the attribute mask.</summary>
    public virtual PBBoolean of_includefile(PBString as_filename, PBLong al_attribmask, PBULong aul_fileattrib) { return new PBBoolean(true); }

    /// <summary>Reads a text file into an array of lines; returns the number of lines or -1.</summary>
    public virtual PBLong of_fileread_2_345252223(PBString as_filename, ref PBArray as_text)
    {
        try
        {
            // The array is reset before the read, so a failed read returns -1 with an empty array,
            // and an empty file returns 0.
            as_text.AssignFrom(new PBUnboundedStringArray());
            var lines = System.IO.File.ReadAllLines(as_filename);
            foreach (var l in lines) as_text.Add(new PBString(l));
            return new PBLong(lines.Length);
        }
        catch (System.Exception) { return new PBLong(-1); }
    }
}
