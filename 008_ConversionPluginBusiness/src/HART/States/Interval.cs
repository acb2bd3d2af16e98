/*
 * Holds the exclusive upper bound that MovingRange walks toward.
 */
namespace ConversionPlugin.Business.HART.States
{
   internal class Interval
   {
      public Interval(int max)
      {
         this.Max = max;
      }

      public int Max { get; private set; }
   }
}
