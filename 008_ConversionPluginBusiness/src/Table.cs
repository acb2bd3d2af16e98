/*
 * Holds a conversion table: units, entries, active and valid flags and the maximum entry count.
 * Reset clears only the units and entries. IsActive, which starts true, IsValid and MaxEntryCount
 * keep their values.
 */
namespace ConversionPlugin.Business
{
   public class Table : ITable
   {
      public Table()
      {
         this.Units = new TableUnits();
         this.Entries = new TableEntries();
      }

      public ITableUnits Units { get; private set; }

      public bool IsActive { get; set; } = true;

      public bool IsValid { get; set; }

      public int MaxEntryCount { get; set; }

      public TableEntries Entries { get; private set; }

      public void Reset()
      {
         this.Units.Reset();
         this.Entries.Reset();
      }
   }
}
