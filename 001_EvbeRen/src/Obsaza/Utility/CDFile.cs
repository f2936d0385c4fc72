/*
 * Creates, deletes and tests for named empty marker files in a subfolder of the per-user
 * application data folder. Each of the three methods builds the same path from the given name.
 * CFile creates the file only when it is absent, and DFile deletes it only when it is present.
 * CHFile reports whether the file is present and falls back to false.
 */
using System;
using System.IO;

namespace Obsaza.Utility
{
    /// <summary>
    /// Marker files sit in the BRIVERIA WebStorage folder under the user's application data. Every
    /// error is swallowed.
    /// </summary>
    class CDFile
    {
        public static void CFile(String file)
        {
            //建立檔名

            try
            {
                // The subfolder is not created here, so if it is missing, CreateText throws and
                // the catch leaves nothing behind.
                string filename = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), @"BRIVERIA WebStorage\" + file);

                //判斷檔案是否存在
                bool isExists = System.IO.File.Exists(filename);

                if (!isExists)
                {
                    // Close releases the new file's handle at once, so a later DFile delete is not
                    // blocked by an open writer.
                    System.IO.File.CreateText(filename).Close();
                }
            }
            catch
            {
            }
        }

        public static void DFile(String file)
        {
            try
            {
                string filename = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), @"BRIVERIA WebStorage\" + file);
                //判斷檔案是否存在
                bool isExists = System.IO.File.Exists(filename);

                if (isExists)
                {
                    System.IO.File.Delete(filename);
                }
            }
            catch
            {
            }
        }

        public static bool CHFile(String file)
        {
            try
            {
                string filename = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), @"BRIVERIA WebStorage\" + file);
                //判斷檔案是否存在
                bool isExists = System.IO.File.Exists(filename);

                if (isExists)
                {
                    return true;
                }
            }
            catch
            {
            }
            return false;
        }
    }
}
