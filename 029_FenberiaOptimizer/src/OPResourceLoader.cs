/*
 * Static helpers that read strings, colours, bitmaps and raw streams embedded in this assembly.
 * String lookups go through one lazily created ResourceManager shared by all callers, and stream
 * lookups prefix names with the namespace constant. GetColor and the string helpers build on
 * LoadString, and the bitmap overloads build on GetStream. Most lookups fall back to a placeholder
 * result or null, and SaveResource returns false, instead of throwing.
 */
using System;   
using System.Drawing;
using Microsoft.VisualBasic;

namespace Fenberia.Optimizer
{
/// <summary>
/// Reads resources embedded in this assembly under the "Fenberia.Optimizer" prefix.
/// </summary>
public class OPResourceLoader
{
    /// <summary>
    /// Prefix joined to resource names with a dot to form the manifest resource name.
    /// </summary>
    private const string _NameSpace = "Fenberia.Optimizer";
    private static System.Resources.ResourceManager _ResourceManager;

    public static System.Drawing.Color GetColor(string sName)
    {
        string sResource = null;
        sResource = LoadString("color_" + sName);
        if (!sResource.StartsWith("&H"))
        {
            return System.Drawing.Color.Pink;
        }
        // Val reads the "&H" hex form. A length of 8 means six hex digits with no alpha, so adding
        // -16777216 sets alpha to 255. For example, "&H00FF00" gives 65280, which becomes
        // -16711936, an opaque green.
        int i = Convert.ToInt32(Conversion.Val(sResource));
        if (sResource.Length == 8)
            i += -16777216;
        return System.Drawing.Color.FromArgb(i);
    }

    public static System.Drawing.Bitmap LoadBitmap(string sName)
    {
        System.IO.Stream oResourceStream = GetStream(sName);
        if (oResourceStream == null)
        {
            // Missing images fall back to "redx.bmp", and to null if that is also absent.
            oResourceStream = GetStream("redx.bmp");
            if (oResourceStream == null)
            {
                return null;
            }
        }
        return new System.Drawing.Bitmap(oResourceStream);
    }

    public static Bitmap LoadBitmap(string sName, System.Drawing.Point TransparentPixel)
    {
        System.Drawing.Bitmap oBitmap = LoadBitmap(sName);
        if (oBitmap == null)
        {
            return null;
        }
        // The colour found at the given pixel becomes transparent throughout the bitmap.
        oBitmap.MakeTransparent(oBitmap.GetPixel(TransparentPixel.X, TransparentPixel.Y));
        return oBitmap;
    }

    public static string LoadString(string sName)
    {
        string LoadString = null;
        // Created on first use and again after the finalizer clears it.
        if (_ResourceManager == null)
        {
            _ResourceManager = new System.Resources.ResourceManager("Fenberia.Optimizer.strings", System.Reflection.Assembly.GetExecutingAssembly());
        }
        try
        {
            LoadString = _ResourceManager.GetString(sName);
            // GetString returns null for an unknown name, so Replace throws and the catch returns
            // "ERROR: " plus the name.
            LoadString = LoadString.Replace("<newline>", Environment.NewLine);
        }
        catch (Exception)
        {
            return "ERROR: " + sName;
        }
        return LoadString;
    }

    public static string LoadString(string sName, bool bCapitalize)
    {
        string sString = LoadString(sName);
        if (bCapitalize)
        {
            // Changes only the first character; an empty string makes Substring throw.
            sString = sString.Substring(0, 1).ToUpper() + sString.Substring(1);
        }
        else
        {
            sString = sString.Substring(0, 1).ToLower() + sString.Substring(1);
        }
        return sString;
    }

    public static string CreateString(string sName, params string[] sParams)
    {
        string CreateString = LoadString(sName);
        string sCode = null;
        int i = 0;
        i = 1;
        // Placeholders are numbered from 1. "Found <1> of <2>" with "3" and "10" gives "Found 3 of
        // 10".
        foreach (string sParam in sParams)
        {
            sCode = "<" + i.ToString() + ">";
            CreateString = CreateString.Replace(sCode, sParam);
            i++;
        }
        return CreateString;
    }

    public static System.IO.Stream GetStream(string sName)
    {
        try
        {
            return System.Reflection.Assembly.GetExecutingAssembly().GetManifestResourceStream(_NameSpace + "." + sName);
        }
        catch (Exception)
        {
            return null;
        }
    }

    public static bool SaveResource(string sName, string sFileName)
    {
        System.IO.FileStream oFileStream = null;
        try
        {
            System.IO.Stream oResourceStream = System.Reflection.Assembly.GetExecutingAssembly().GetManifestResourceStream(_NameSpace + "." + sName);
            byte[] oBytes = new byte[Convert.ToInt32(oResourceStream.Length)];
            oResourceStream.Read(oBytes, 0, oBytes.Length);
            // FileMode.Create overwrites any existing file.
            oFileStream = new System.IO.FileStream(sFileName, System.IO.FileMode.Create);
            oFileStream.Write(oBytes, 0, oBytes.Length);
            oResourceStream.Close();
            oFileStream.Close();
        }
        catch (Exception)
        {
            // A failure after the file was opened closes it and deletes the partial copy. A
            // missing resource fails earlier, on a null stream, and leaves no file.
            if (oFileStream != null)
            {
                oFileStream.Close();
                System.IO.File.Delete(sFileName);
            }
            return false;
        }
        return true;
    }

    /// <summary>
    /// Finalizing any instance clears the shared static manager, and the next LoadString call
    /// recreates it.
    /// </summary>
    ~OPResourceLoader()
    {
        Dispose();
    }

    private void Dispose()
    {
        _ResourceManager = null;
    }
}

}
