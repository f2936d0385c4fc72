/*
 * Holds the old and new paths of a rename and types the entry by probing only the new path when it
 * is assigned. printData prints the type and both paths.
 */
using System;
using System.IO;

namespace AldeRo
{
    class FSOPRenameVO
    {
        public string type;
        public string oldPath;
        private string _newPath;

        public FSOPRenameVO(string oldPath, String newPath)
        {
            // Assigning newPath goes through the property, which reads the disk, so type is fixed
            // here, before oldPath is stored.
            this.newPath = newPath;
            this.oldPath = oldPath;
        }



        public string newPath
        {
            get
            {
                return this._newPath;
            }
            set
            {
                // Unlike FSOPCreateVO, anything that is not an existing file is typed dir,
                // including a path that does not exist.
                if (System.IO.File.Exists(value))
                {
                    this.type = "file";
                }
                else
                {
                    this.type = "dir";
                }
                this._newPath = value;

            }
        }

        public void printData()
        {
             Console.WriteLine("***************************Rename**************************************\n");
             Console.WriteLine("Type: " + this.type + "\n Old Path: " + this.oldPath + "\n New Path: " + this.newPath);
        }
    }
}
