/*
 * One start-screen link: a label, an image and a function id, each held as an IArgument.
 */
using HMI.Core.Infrastructure.Interfaces;

namespace StartPlugin.Contract {
    public class StartLink {
        public IArgument Label { get; set; }
        public IArgument Image { get; set; }

        public IArgument FunctionId { get; set; }
    }
}
