/*
 * Holds a deleted path without reading the disk; printData prints the full path and then its last
 * segment.
 */
using System;
using System.IO;

namespace AldeRo
{
    class FSOPDeleteVO
    {
        public string  path;
        public FSOPDeleteVO(string path)
        {
            this.path = path;

        }

        public void printData()
        {
            Console.WriteLine("**********************Delete****************************************\n");
            Console.WriteLine("Delete Path: " + this.path);
            // A path ending in a separator yields an empty name.
            string name = Path.GetFileName(path);
            Console.WriteLine("Delete Name: " + name);

        }
    }
}
