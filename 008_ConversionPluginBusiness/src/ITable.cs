/*
 * Table model whose Units, IsActive and Entries the write states send to the device.
 */
namespace ConversionPlugin.Business
{
    public interface ITable
    {
        ITableUnits Units { get; }
        bool IsValid { get; set; }
        bool IsActive { get; set; }
        int MaxEntryCount { get; set; }
        TableEntries Entries { get; }
        void Reset();
    }
}
