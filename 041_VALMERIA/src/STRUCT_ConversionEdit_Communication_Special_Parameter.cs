/*
 * Names a two-slot block of the argument list: COM_SPECIAL_START at Offset and the validity-flag
 * argument at Offset + 1. Both are read from Arguments on each access.
 */
using System;
using HMI.Core.Infrastructure.Interfaces;
using HMI.Core.Infrastructure.ContractGeneration;

namespace VALMERIA { 
  public class STRUCT_ConversionEdit_Communication_Special_Parameter : ContractBase {
    
    public STRUCT_ConversionEdit_Communication_Special_Parameter(IArgument[] arguments, IEnvironment environment, Int32 offset) : base(arguments, environment) {
      this.Offset = offset;
    } 
    
    
    public Int32 Offset { get; }
    public IArgument COM_SPECIAL_START => this.Arguments[this.Offset];
    public IArgument ConversionTableInformation_HMI_FlagConversionTableValid => this.Arguments[this.Offset + 1];
  }
}
