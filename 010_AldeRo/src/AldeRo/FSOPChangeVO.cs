/*
 * Carries one path string, set by the constructor and writable afterwards.
 */
namespace AldeRo
{
    class FSOPChangeVO
    {
        public string path;
        public FSOPChangeVO(string path){
            this.path = path;
        }
    }
}
