/*
 * Language contract: InitializeLanguage hands over the text table that TextTable then returns, and
 * OnLanguageChanged asks the implementer to reload its texts.
 */
using HMI.Core.Infrastructure.Interfaces;

namespace HMI.Controls.WPF.Containers
{
    public interface IContainer
    {
        ITextTable TextTable { get; }
        void InitializeLanguage(ITextTable txtTable);
        void OnLanguageChanged();
    }
}
