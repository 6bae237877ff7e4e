/*
 * Line sink that LanguageFileReader feeds until HaveAllTheInfo returns true.
 */
namespace Evmetix.LocalizationLibrary
{
    interface ILineAnalyser
    {
        bool ProcessLine(LanguageLine line);
        bool HaveAllTheInfo();
    }
}
