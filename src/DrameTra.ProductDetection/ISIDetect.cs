namespace DrameTra.ProductDetection
{
    /// <summary>
    /// What every product detector offers to the report distributor.
    /// </summary>
    public interface ISIDetect
    {
        string ProductName { get; }
        bool Detected { get; }
        string RepositoryFolder { get; }
        int ProductId { get; }
        bool RequiresManualRepositoryIdentification { get; }
        string Code { get; }
        void RunDetection();
        void SetRepositoryManually(string Folder);
    }
}
