namespace HMI.Core.Infrastructure.Interfaces.StateMachine
{
    /// <summary>
    /// Marks the group of arguments that a state reads or writes.
    /// </summary>
    public interface IArgumentGroups
    {
    }
}
