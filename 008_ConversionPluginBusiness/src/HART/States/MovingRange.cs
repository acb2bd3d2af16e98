/*
 * Walks an interval in chunks of at most maxCount. With Max 10 and maxCount 4, the chunks are 0+4,
 * 4+4 and 8+2. CanMoveNext turns false at the last chunk, because 10-8-2 reaches 0.
 */
namespace ConversionPlugin.Business.HART.States
{
   using System;

   internal class MovingRange
   {
      private int maxCount;
      private Interval interval;

      public MovingRange(int startIndex, int maxCount, Interval interval)
      {
         this.StartIndex = startIndex;
         this.maxCount = maxCount;
         this.interval = interval;
      }

      public int StartIndex { get; private set; }

      public int GetCount()
      {
         return Math.Min(this.maxCount, this.interval.Max - this.StartIndex);
      }

      public void MoveNext()
      {
         this.StartIndex += this.GetCount();
      }

      public bool CanMoveNext()
      {
         return this.interval.Max - this.StartIndex - this.GetCount() > 0;
      }
   }
}
