/*
 * Reports a characteristic name that appears twice in one language.
 */
namespace AlleVia.Common.Streams
{
    public class DuplicateCharNameException : FilterLangException
    {
        public DuplicateCharNameException(string name, Language lang) : base(name, lang)
        {
        }
    }
}
