using System;
using System.Reflection;

namespace HMI.Utils.Common
{
    public class AssemblyInfo
    {
          Assembly assembly;
        public AssemblyInfo(Assembly assembly)
        {
              this.assembly = assembly;
        }
         public string Company
         {
             get {
                 return ((AssemblyCompanyAttribute)Attribute.GetCustomAttribute(assembly, typeof(AssemblyCompanyAttribute), false)).Company; 
             }
         }
         public string Title
         {
             get {
                 return ((AssemblyTitleAttribute)Attribute.GetCustomAttribute(assembly, typeof(AssemblyTitleAttribute), false)).Title; 
             }
         }
    }
}
