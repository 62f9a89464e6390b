/*
 * Splits Windows-style paths into directory, name and extension, builds a free destination path by
 * adding " (n)" before the extension, and copies, moves or deletes files, reporting failure as
 * false instead of throwing. CreateUnicueFileName combines the three split helpers with
 * File.Exists. MoveFile chains CopyFile and DeleteFile, so a move is a copy followed by removal of
 * the source.
 */
using System;
using System.Linq;

public class CFileTools
{
    /// <summary>
    /// ClearFileName replaces each of these with '_'. Both slash kinds are in the list, so a whole
    /// path collapses into a single name.
    /// </summary>
    char[] m_czReservedCharacters = new char[] {  '\\', '/', ':', '*', '?', '<', '>', '|', '"' };
    const int m_nMaxPathLen = 218;

    public string ClearFileName(string sSrcPath)
    {
        string sRetVal = sSrcPath;
        // Example: "a/b:c" becomes "a_b_c".
        foreach (char c in m_czReservedCharacters) sRetVal = sRetVal.Replace(c, '_');
        return sRetVal;
    }
    public string GetFileExt(string sSrcPath) {
        // A file name without a dot has no extension.
        string sName = GetFileNameExt(sSrcPath);
        // The extension keeps its dot and starts at the last one, so "C:\dir\a.tar.gz" gives
        // ".gz".
        return sName.Contains(".") ? sName.Substring(sName.LastIndexOf(".")) : "";
    }
    /// <summary>
    /// LastIndexOfAny returns -1 when there is no separator, so +1 gives index 0 and the whole
    /// string comes back.
    /// </summary>
    public string GetFileNameExt(string sSrcPath) { return sSrcPath.Substring(sSrcPath.LastIndexOfAny(new char[] { '\\', '/' }) + 1); }
    public string GetFileName(string sSrcPath) {
        string sRetVal = GetFileNameExt(sSrcPath);
        return sRetVal.Contains(".") ? sRetVal.Substring(0, sRetVal.LastIndexOf(".")) : sRetVal;
    }
    public string GetFileDirectory(string sSrcPath) {
        string sTmp = sSrcPath;
        if (sTmp.Length > "file:///".Length && sTmp.Substring(0, "file:///".Length).ToLower() == "file:///") {
            sTmp = sSrcPath.Substring("file:///".Length);
        }
        sTmp = sTmp.Replace("/", "\\");
        int n = sTmp.LastIndexOf("\\");
        // A bare name has no directory, and a name at the root keeps only the root.
        if (n <= 0)
          return sTmp.Substring(0, n + 1);
        else
          return sTmp.Substring(0, n);
    }
    public bool IsFileExists(string sSrcPath)
    {
        return System.IO.File.Exists(sSrcPath);
    }
    public string CreateUnicueFileName(string sSrcPath) {
        string sDir = GetFileDirectory(sSrcPath);
        string sExt = GetFileExt(sSrcPath);
        string sFileNameWoExt = GetFileName(sSrcPath);
        // This is the room left for the bare name after the directory, its separator and the
        // extension; with none left, "" is returned. Example: a 200-character directory and ".pdf"
        // leave 218 - 205 = 13 characters.
        int nMaxNameLen = m_nMaxPathLen - (sDir.Length + 1 + sExt.Length);
        if (nMaxNameLen < 1)
            return "";
        string sDstPath = System.IO.Path.Combine(sDir,
            sFileNameWoExt.Substring(0, System.Math.Min(sFileNameWoExt.Length, nMaxNameLen)) + sExt);
        int nCopy = 1;
        // Tries " (1)", " (2)" and so on until no file exists at the path, trimming the name
        // further so the suffix still fits within m_nMaxPathLen.
        while (IsFileExists(sDstPath)) {
            string sAddStr = " (" + nCopy.ToString() + ")";
            nMaxNameLen = m_nMaxPathLen - (sDir.Length + 1 + sAddStr.Length + sExt.Length);
            sDstPath = System.IO.Path.Combine(sDir,
                sFileNameWoExt.Substring(0, System.Math.Min(sFileNameWoExt.Length, nMaxNameLen)) + sAddStr + sExt);
            nCopy++;
        }
        return sDstPath;
    }
    public bool DeleteFile(string sPath) {
        // A missing file counts as deleted, which lets CopyFile clear any destination first.
        if (!IsFileExists(sPath)) return true;
        try {
            System.IO.File.Delete(sPath);
            return true;
        }
        catch { }
        return false;
        }
    public bool CopyFile(string sSrcPath, string sDstPath) {
        if (!IsFileExists(sSrcPath)) return false;
        // The destination is removed first because File.Copy without the overwrite flag fails on
        // an existing file.
        if (!DeleteFile(sDstPath)) return false;
        try {
            System.IO.File.Copy(sSrcPath, sDstPath);
            return true;
        }
        catch { }
        return false;
    }
    public bool MoveFile(string sSrcPath, string sDstPath)
    {
        // The source is deleted only after the copy succeeded. If that delete fails, the copy
        // remains and false is returned.
        return (CopyFile(sSrcPath, sDstPath) && DeleteFile(sSrcPath));
    }
}
