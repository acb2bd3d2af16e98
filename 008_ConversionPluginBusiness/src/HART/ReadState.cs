/*
 * Base for HART read states that either read their arguments from the device or reuse the values
 * the arguments already hold. The choice is made once, at construction.
 */
namespace ConversionPlugin.Business.HART
{
   using HMI.Core.Components.Business.StateMachine;
   using HMI.Core.Infrastructure.Interfaces.DeviceAccess;
   using HMI.Core.Infrastructure.Interfaces;
   using HMI.Core.Infrastructure.Interfaces.StateMachine;

   public abstract class ReadState : State
   {
      /// <summary>
      /// Protected so that derived states can pass the same choice on to the states they create
      /// next.
      /// </summary>
      protected bool readCachedArguments;

      public ReadState(IArgumentGroups arguments, IDeviceAccess deviceAccess, IStateMachine parentStateMachine, bool readCachedArguments)
          : base(arguments, deviceAccess, parentStateMachine)
      {
         this.readCachedArguments = readCachedArguments;
      }

      protected void Read(IArgument[] incomingArgs, int maxAge)
      {
         if (this.readCachedArguments)
         {
            // The cached path skips the device call and ignores maxAge. It goes straight to the
            // success handler, which reads the argument values as they stand.
            this.ReadCached();
         }
         else
         {
            this.ReadOnline(incomingArgs, maxAge);
         }
      }

      private void ReadCached()
      {
         this.OnOnlineReadSucceeded();
      }
   }
}
