using System.IO;

namespace DrameTra.Data
{
    /// <summary>
    /// Self destructing Filestream class which deletes the underlying file when it gets disposed
    /// </summary>
    public class SelfDisposingFileStream : FileStream
    {
        string _fileName = "";

        /// <summary>
        /// Constructor trying to open the filestream in Read only mode
        /// </summary>
        public SelfDisposingFileStream(string FilePath)
            : base(FilePath, FileMode.Open, FileAccess.Read)
        {
            // Only reached if the base constructor opened the file, so the path always names a
            // file that existed.
            _fileName = FilePath;
        }

        /// <summary>
        /// This method gets automatically called by the Dispose method to free up the resources
        /// It checks if the file exists and makes sure its removed 
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            // The base stream is closed first so its handle no longer holds the file open when the
            // delete runs.
            base.Dispose(disposing);
            // Dispose can run more than once; after the first call the file is gone, so later
            // calls skip the delete.
            if (File.Exists(_fileName))
            {
                File.Delete(_fileName);
            }
        }
    }
}
