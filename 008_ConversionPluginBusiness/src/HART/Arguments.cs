/*
 * Wraps the HART contract as the state machine's argument group, so states can cast their
 * Arguments back to this type to reach the contract.
 */
namespace ConversionPlugin.Business.HART
{
   using HMI.Core.Infrastructure.Interfaces.StateMachine;
   using Contract.HART;

   internal class Arguments : IArgumentGroups
   {
      public Arguments(IHartHmiContract contract)
      {
         this.Contract = contract;
      }

      public IHartHmiContract Contract { get; private set; }
   }
}
