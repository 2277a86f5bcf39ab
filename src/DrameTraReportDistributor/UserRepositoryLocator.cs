using System.Windows.Forms;

namespace DrameTra.ReportDistributor
{
    /// <summary>
    /// Lets the user browse to the repository folder of a product that can't be found by itself.
    /// </summary>
    public class UserRepositoryLocator
    {
        public bool Cancelled { get; private set; }

        public string Locate()
        {
            using (var dialog = new FolderBrowserDialog { Description = "Select the SI Repository folder (containing the file named evdavia.svd)." })
            {
                Cancelled = dialog.ShowDialog() != DialogResult.OK;
                return Cancelled ? null : dialog.SelectedPath;
            }
        }
    }
}
