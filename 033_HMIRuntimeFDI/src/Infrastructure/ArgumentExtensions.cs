/*
 * Converts between host arguments and FDI nodes. Going out, it unwraps the node inside each
 * Argument; coming in, it wraps a node in a new Argument with a fresh Id.
 */
using HMI.Core.Infrastructure.Interfaces;

namespace HMI.Runtime.FDI.Infrastructure
{
    public static class ArgumentExtensions
    {
        public static IFdiNode AsFdiArgument(this IArgument arg)
        {
            // Every IArgument passed here must be an Argument, or the cast throws
            // InvalidCastException.
            Argument argument = (Argument)arg;
            return argument.Encapsulated;
        }

        public static IFdiNode[] AsFdiArguments(this IArgument[] args)
        {
            // The output keeps the input order, with one node per argument.
            IFdiNode[] arrayToRet = new IFdiNode[args.Length];
            for (int i = 0; i < args.Length; i++)
            {
                Argument argument = (Argument)args[i];
                arrayToRet[i] = argument.Encapsulated;
            }

            return arrayToRet;
        }

        public static IArgument ToArgument(this IFdiNode fdiArg)
        {
            return new Argument(fdiArg);
        }
    }
}
