namespace DrameTra.ProductDetection.RalviZo
{
    public class Detect100Contractor
    {
        /// <summary>
        /// Returns TRUE if the Sage 100 Contractor repository folder exists
        /// </summary>
        public bool RepositoryExists()
        {
            bool exists = false;
            Repository repo = new Repository();

            // Path is computed on each read and throws Win32Exception when the configured folder
            // is missing, which counts as no repository, as a missing settings folder or
            // Config.ini (null) does.
            try
            {
                if (repo.Path != null)
                {
                    if (System.IO.Directory.Exists(repo.Path))
                    {
                        exists = true;
                    }
                }
            }
            catch (System.ComponentModel.Win32Exception)
            {
            }
            return exists;
        }

        /// <summary>
        /// Returns the repository folder path if it exists, otherwise null.
        /// </summary>
        public string RepositoryPath()
        {
            if (this.RepositoryExists())
            {
                // A fresh Repository re-reads Config.ini, so the path returned can differ if the
                // file changed since the existence check.
                Repository repo = new Repository();
                return repo.Path;
            }
            else
            {
                return null;
            }
           
        }
    }
 
}
