/*
 * Every call loads the whole file as UTF-8 lines, uses FindSection to find the span of lines that
 * belong to a section, and scans only that span for the key. Writes change the line list in memory
 * and then write the whole file back. Nothing is cached between calls, so each call sees the file
 * as it is on disk right then.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Text;

namespace Obsaza.Utility
{
    /// <summary>
    /// A private-profile INI file: "[section]" lines and "key=value" lines. Section and key names
    /// compare without case; a missing file, section or key reads as "". Writing creates the file,
    /// the section or the key as needed.
    /// </summary>
    public class IniFile
    {
        private readonly string path;

        public IniFile(string INIPath)
        {
            path = INIPath;
        }

        private List<string> ReadLines()
        {
            return File.Exists(path) ? new List<string>(File.ReadAllLines(path, Encoding.UTF8)) : new List<string>();
        }

        private static bool IsSection(string line, string section)
        {
            string t = line.Trim();
            return t.StartsWith("[") && t.EndsWith("]") && string.Equals(t.Substring(1, t.Length - 2).Trim(), section, StringComparison.OrdinalIgnoreCase);
        }

        /// <summary>Index of the section header, and the end (exclusive) of its lines.</summary>
        private static int FindSection(List<string> lines, string section, out int end)
        {
            int start = lines.FindIndex(l => IsSection(l, section));
            end = start;
            if (start >= 0)
            {
                end = start + 1;
                // A section ends at the next line that starts with '[' once leading spaces are
                // trimmed, whether or not that line is a valid header. Example: a header at index
                // 2 and the next '[' at index 5 give end 5, so indexes 3 and 4 belong to the
                // section.
                while (end < lines.Count && !lines[end].TrimStart().StartsWith("["))
                {
                    end++;
                }
            }
            return start;
        }

        private static string KeyOf(string line)
        {
            int eq = line.IndexOf('=');
            // A line with no '=' gives null, which matches no key, so blank lines and other text
            // inside a section are skipped.
            return eq < 0 ? null : line.Substring(0, eq).Trim();
        }

        public string IniReadValue(string Section, string Key)
        {
            List<string> lines = ReadLines();
            int end;
            int start = FindSection(lines, Section, out end);
            // Because start >= 0 is part of the loop condition, a missing section ends the loop at
            // once and "" is returned.
            for (int i = start + 1; start >= 0 && i < end; i++)
            {
                if (string.Equals(KeyOf(lines[i]), Key, StringComparison.OrdinalIgnoreCase))
                {
                    // The value is everything after the first '=', trimmed, so a value may itself
                    // contain '='.
                    return lines[i].Substring(lines[i].IndexOf('=') + 1).Trim();
                }
            }
            return "";
        }

        public void IniWriteValue(string Section, string Key, string Value)
        {
            List<string> lines = ReadLines();
            int end;
            int start = FindSection(lines, Section, out end);
            string entry = Key + "=" + Value;
            if (start < 0)
            {
                // A missing section is added at the end of the file, after all other lines.
                lines.Add("[" + Section + "]");
                lines.Add(entry);
            }
            else
            {
                int found = -1;
                // The scan stops at the first matching key, so only that line is replaced and any
                // later duplicates stay as they are.
                for (int i = start + 1; i < end && found < 0; i++)
                {
                    if (string.Equals(KeyOf(lines[i]), Key, StringComparison.OrdinalIgnoreCase))
                    {
                        found = i;
                    }
                }
                if (found >= 0)
                {
                    lines[found] = entry;
                }
                else
                {
                    // A new key goes at index end, which is just before the next section header,
                    // or at the end of the file for the last section.
                    lines.Insert(end, entry);
                }
            }
            File.WriteAllLines(path, lines.ToArray(), Encoding.UTF8);
        }

        public List<string> IniGetKeys(string Section)
        {
            List<string> keys = new List<string>();
            List<string> lines = ReadLines();
            int end;
            int start = FindSection(lines, Section, out end);
            for (int i = start + 1; start >= 0 && i < end; i++)
            {
                string key = KeyOf(lines[i]);
                // A line with an empty name, such as "=x", is not returned as a key.
                if (!string.IsNullOrEmpty(key))
                {
                    keys.Add(key);
                }
            }
            return keys;
        }
    }
}
