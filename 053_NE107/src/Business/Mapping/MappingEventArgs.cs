/*
 * Carries the MappingState that MappingConfig.OnMappingUpdated passes to MappingUpdated
 * subscribers.
 */
using System;

namespace NE107.Business.Mapping
{
    public class MappingEventArgs : EventArgs
    {
        public MappingEventArgs(MappingState state)
        {
            this.State = state;
        }

        public MappingState State { get; private set; }
    }
}
