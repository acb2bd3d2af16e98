/*
 * Chooses the business implementation by the type of the context's HMI contract. A HART contract
 * yields a HartBusiness, and any other type throws NotImplementedException naming
 * BusinessFactory.CreateBusiness and that type.
 */
namespace ConversionPlugin.Business
{
   using System;
   using HMI.Core.Infrastructure.Interfaces;
   using ConversionPlugin.Contract.HART;
   using ConversionPlugin.Business.HART;

   public class BusinessFactory
   {
      public static IBusiness CreateBusiness(IContext context)
      {
         if (context.HmiContract is IHartHmiContract)
         {
            return new HartBusiness(context, (IHartHmiContract)context.HmiContract);
         }
         else
         {
            throw new NotImplementedException(string.Format("{0}.{1}({2})", typeof(BusinessFactory).Name, "CreateBusiness", context.HmiContract.GetType()));
         }
      }
   }
}
