/*
 * Declares Execute, the single entry point BaseCommand and its derived device commands expose.
 */
namespace ConversionPlugin.Business
{
    internal interface ICommand
    {
        void Execute();
    }
}
