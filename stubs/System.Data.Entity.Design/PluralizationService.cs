// Stand-in for System.Data.Entity.Design's PluralizationService (not in Mono): the members 008 calls. The words are
// made plural by Entity Framework's English pluralization service, whatever the culture asked for.
using System.Data.Entity.Infrastructure.Pluralization;
using System.Globalization;

namespace System.Data.Entity.Design.PluralizationServices
{
    public abstract class PluralizationService
    {
        public CultureInfo Culture { get; protected set; }

        public abstract string Pluralize(string word);

        public static PluralizationService CreateService(CultureInfo culture)
        {
            return new EnglishService { Culture = culture };
        }

        private sealed class EnglishService : PluralizationService
        {
            private readonly IPluralizationService english = new EnglishPluralizationService();

            public override string Pluralize(string word)
            {
                return english.Pluralize(word);
            }
        }
    }
}
