/*
 * List of table entries whose Reset simply empties the list.
 */
namespace ConversionPlugin.Business
{
   using System.Collections.Generic;

   public class TableEntries : List<ITableEntry>
   {
      public void Reset()
      {
         this.Clear();
      }
   }
}
