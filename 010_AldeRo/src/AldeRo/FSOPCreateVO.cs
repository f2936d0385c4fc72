/*
 * Records a created path and classifies it as a file or a dir at the moment the path is assigned,
 * by probing the disk. printData writes the type and the path to the console.
 */
using System;
using System.IO;

namespace AldeRo
{
    class FSOPCreateVO
    {
        public string type;
        private string _path;
        
        public FSOPCreateVO( string path){
            this.path = path;
        }



        public string path { get
            {
                return this._path;
            }
            set {
                // The disk checks come first. A missing path counts as a file only with a .tmp or
                // .TMP extension; otherwise type keeps its earlier value, which is null when the
                // path comes from the constructor.
                if (System.IO.File.Exists( value))
                {
                    this.type = "file";
                }
                else if (System.IO.Directory.Exists( value))
                {
                    this.type = "dir";
                }
                else if (Path.GetExtension( value) == ".tmp" || Path.GetExtension( value) == ".TMP")
                {
                    this.type = "file";
                }
                this._path = value;

            } }

        public void printData()
        {
            Console.WriteLine("******************************Create*********************************\n");
            Console.WriteLine("Type: " + this.type + "\n Path: " + this.path);
        }

    }
}
