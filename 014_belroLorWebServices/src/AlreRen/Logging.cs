using System;
using System.IO;
using Microsoft.VisualBasic;

namespace belroLorWebServices.AlreRen
{
    public class Logging
    {
        public Logging()
        {
        }

        /// <summary>
        /// Rotates the log once it reaches intMaxFileSize kilobytes. Returns false if any step
        /// throws.
        /// </summary>
        public static bool Check_LogFile(string strFilename, int intMaxFileSize)
        {
            bool bRetVal = true;
            try
            {
                if (File.Exists(strFilename))
                {
                    int intFileSize;
                    FileStream fs = new FileStream(strFilename, FileMode.Open, FileAccess.Read);
                    // Throws for files over int.MaxValue bytes (about 2 GB), and the catch turns
                    // that into false.
                    intFileSize = checked((int)fs.Length);
                    fs.Close();
                    fs = null;
                    // For example, 512000 bytes is 500 Kb, which rotates the log at a limit of
                    // 500.
                    if ((intFileSize / 1024d) >= intMaxFileSize) // Convert bytes to Kb (i.e., 1024 bytes = 1 Kb)
                    {
                        // The backup name drops the last four characters and adds ".bak", so
                        // "app.log" becomes "app.bak". Any old backup is deleted first because
                        // File.Move will not overwrite.
                        if (File.Exists(Strings.Left(strFilename, (Strings.Len(strFilename) - 4)) + ".bak")) File.Delete(Strings.Left(strFilename, (Strings.Len(strFilename) - 4)) + ".bak");
                        File.Move(strFilename, (Strings.Left(strFilename, (Strings.Len(strFilename) - 4)) + ".bak"));
                        CreateLogFile(strFilename);
                    }
                }
            }
            catch (Exception)
            {
                bRetVal = false;
            }
            return bRetVal;
        }

        /// <summary>
        /// Truncates any existing file to empty.
        /// </summary>
        public static bool CreateLogFile(string strFilename)
        {
            bool bRetVal = true;
            try
            {
                StreamWriter sw = File.CreateText(strFilename);
                sw.Close();
            }
            catch (Exception)
            {
                bRetVal = false;
            }
            return bRetVal;
        }

        public static bool WriteToLogFile(string strFilename, string strLogText)
        {
            bool bRetVal = true;
            if (!string.IsNullOrEmpty(strFilename))
            {
                try
                {
                    // Nothing is written when the file does not exist, and the method still
                    // returns true.
                    if (File.Exists(strFilename))
                    {
                        StreamWriter sw = new StreamWriter(strFilename, true);
                        sw.WriteLine(strLogText);
                        sw.Close();
                        sw = null;
                    }
                }
                catch (Exception)
                {
                    bRetVal = false;
                }
            }
            return bRetVal;
        }
    }
}
