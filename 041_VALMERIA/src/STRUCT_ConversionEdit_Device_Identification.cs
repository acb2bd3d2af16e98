/*
 * Names a two-slot block of the argument list: DEVICE_START at Offset and the tag argument at
 * Offset + 1, which HartHmiContract.DeviceTag returns.
 */
using System;
using HMI.Core.Infrastructure.Interfaces;
using HMI.Core.Infrastructure.ContractGeneration;

namespace VALMERIA { 
  public class STRUCT_ConversionEdit_Device_Identification : ContractBase {
    
    public STRUCT_ConversionEdit_Device_Identification(IArgument[] arguments, IEnvironment environment, Int32 offset) : base(arguments, environment) {
      this.Offset = offset;
    } 
    
    
    public Int32 Offset { get; }
    public IArgument DEVICE_START => this.Arguments[this.Offset];
    public IArgument PAR_lblstTag => this.Arguments[this.Offset + 1];
  }
}
